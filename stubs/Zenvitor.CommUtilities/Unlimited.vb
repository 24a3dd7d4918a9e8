' Stand-in for the vendor's licence check against its server (Zenvitor.CommUtilities.Unlimited):
' it always refuses.
Namespace Unlimited
    Public Class Unlimited
        Public Shared ReadOnly Property Authorized As Boolean = False

        Public Shared Sub AuthorizeCheck(ByVal check As Boolean, ByVal args As String())
            Log.Comm.i(String.Format("Unlimited check ({0}, {1}): refused", check, If(args Is Nothing, "", String.Join(" ", args))))
        End Sub
    End Class
End Namespace

' Stand-in for the vendor's sign-in and licence service (Zenvitor.CommUtilities.Passport): never
' signed in, never activated. Its windows are only written to the library's log.
Namespace Passport
    Public Enum enumPassportTrialWindowAppearance
        Reminder = 5
    End Enum

    Public Class LicenseInfo
        Public Property activated_date As String
        Public Property expire_date As String
    End Class

    Public Class PassportInfo
        Public Property license_info As LicenseInfo
    End Class

    Public Class Passport
        Public Shared ReadOnly Property Instance As New Passport()

        Public Event OnPassportActivatedStatusChanged(ByVal sender As Passport, ByVal e As EventArgs)
        Public Event OnPassportModalWindowClosed(ByVal sender As Passport, ByVal e As EventArgs)

        Public ReadOnly Property IsLogged As Boolean = False
        Public ReadOnly Property IsActivated As Boolean = False
        Public ReadOnly Property IsExpired As Boolean = True
        Public ReadOnly Property UserEmail As String = String.Empty
        Public ReadOnly Property UserIdentityToken As String = String.Empty

        Public Function GetPassportInfo(ByVal refresh As Boolean) As PassportInfo
            Return New PassportInfo()
        End Function

        Public Sub DisplayPassportAccount()
            ShowModal("Account: not signed in")
        End Sub

        Public Sub DisplayPassportMessage()
            ShowModal("Messages: none")
        End Sub

        Public Sub DisplayPassportTrialReminder(ByVal tips As List(Of String), ByVal benefits As List(Of String), ByVal appearance As enumPassportTrialWindowAppearance, ByVal flag1 As Boolean, ByVal flag2 As Boolean)
            ShowModal(String.Format("Trial reminder ({0}): {1} | {2}", appearance, String.Join(" ", tips), String.Join(" ", benefits)))
        End Sub

        ''' <summary>
        ''' Writes what the window would show, then raises its closing as the window would.
        ''' </summary>
        Private Sub ShowModal(ByVal content As String)
            Log.Comm.i("Passport window: " & content)
            RaiseEvent OnPassportModalWindowClosed(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace

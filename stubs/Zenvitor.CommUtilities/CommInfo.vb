' Stand-in for the vendor library's CommInfo and CommProduct (Zenvitor.CommUtilities): the running
' application's identity, window and addresses, as the other parts of the library read them.
Public Class CommInfo
    Public Shared Property AppInfo As CommAppInfo
    Public Shared Property UrlInfo As CommUrlInfo

    Public Shared Sub Init(ByVal window As CommWindowInfo, ByVal app As CommAppInfo, ByVal url As CommUrlInfo)
        AppInfo = app
        UrlInfo = url
        Log.Comm.i(String.Format("CommInfo: window {0}, app {1} {2} ({3}), home {4}", window?.Handle, app?.Name, app?.Version, app?.LanguageCode, url?.Home))
    End Sub

    Public Shared Sub Dispose()
        AppInfo = Nothing
        UrlInfo = Nothing
    End Sub
End Class

Public Class CommWindowInfo
    Public Property Handle As Integer
    Public Property Icon As Icon
End Class

Public Enum enumAppActivateType
    online_based
End Enum

Public Class CommAppInfo
    Public Property AppType As String
    Public Property Version As String
    Public Property Language As String
    Public Property LicenseCompare As Object
    Public Property ActivateType As enumAppActivateType
    Public Property AppID As CommProduct.enumProductID

    Public ReadOnly Property Name As String
        Get
            Return AppID.ToString()
        End Get
    End Property

    ''' <summary>
    ''' The two-letter code of Language, e.g. "en" for English.
    ''' </summary>
    Public ReadOnly Property LanguageCode As String
        Get
            Return Globalization.CultureInfo.GetCultures(Globalization.CultureTypes.NeutralCultures).FirstOrDefault(Function(c) c.EnglishName = Language)?.TwoLetterISOLanguageName
        End Get
    End Property
End Class

Public Class CommUrlInfo
    Public Property Home As String
    Public Property Order As String
    Public Property Renew As String
    Public Property FAQ As String
    Public Property Forum As String
    Public Property Support As String
End Class

Public Class CommProduct
    Public Enum enumProductID
        DormeMexPDF5
    End Enum

    Public Class CommProductInfo
        Public Property ProductUrl As String
        Public Property StoreUrl As String
        Public Property FAQUrl As String
        Public Property ForumUrl As String
        Public Property SupportUrl As String
    End Class

    ''' <summary>
    ''' The product's addresses on the example domain, for its language and app type.
    ''' </summary>
    Public Shared Function GetProductInfo(ByVal id As enumProductID, ByVal lang As Integer, ByVal appType As String) As CommProductInfo
        Dim page = Function(name As String) String.Format("https://vendor.example/{0}/{1}?lang={2}&type={3}", id.ToString().ToLowerInvariant(), name, lang, Uri.EscapeDataString(If(appType, "")))
        Return New CommProductInfo() With {
            .ProductUrl = page("home"),
            .StoreUrl = page("store"),
            .FAQUrl = page("faq"),
            .ForumUrl = page("forum"),
            .SupportUrl = page("support")
        }
    End Function
End Class

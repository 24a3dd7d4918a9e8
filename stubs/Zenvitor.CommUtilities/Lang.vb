' Stand-in for the vendor library's Lang (Zenvitor.CommUtilities): the texts the program shows, in
' English only.
Public Class Lang
    Private Shared ReadOnly m_texts As New Dictionary(Of String, Dictionary(Of String, String)) From {
        {"English", New Dictionary(Of String, String) From {
            {"Progress", "Progress"},
            {"Cancel", "Cancel"},
            {"OK", "OK"},
            {"SubmitFailed", "Submit failed"},
            {"Limits2", "The trial version converts only the first 3 pages of each PDF."},
            {"Limits3", "Activate to convert every page of your files."},
            {"Benefits4", "All pages converted, with no limits."}
        }}
    }

    Public Shared Property CurrentLanguageName As String = "English"

    ''' <summary>
    ''' The stand-in holds no language folders or resources; a non-empty language is taken as the
    ''' current one.
    ''' </summary>
    Public Shared Sub Init(ByVal folder As String, ByVal reload As Boolean, ByVal resources As Object, ByVal language As String, ByVal changed As Object)
        If Not String.IsNullOrEmpty(language) Then CurrentLanguageName = language
    End Sub

    ''' <summary>
    ''' The parent's numeric language id to a language name: English (10) is the only language held,
    ''' so unknown ids fall back to it.
    ''' </summary>
    Public Shared Function GetLangName(ByVal id As Integer) As String
        Return "English"
    End Function

    Public Shared Function GetComm(ByVal key As String) As String
        Dim texts As Dictionary(Of String, String) = Nothing
        Dim text As String = Nothing
        If m_texts.TryGetValue(If(CurrentLanguageName, ""), texts) AndAlso texts.TryGetValue(key, text) Then Return text
        Return key
    End Function

    Public Shared Function [Get](ByVal key As String, ByVal flag1 As Boolean, ByVal flag2 As Boolean) As String
        Return GetComm(key)
    End Function
End Class

' Stand-in for the vendor library's Utils (Zenvitor.CommUtilities): small helpers written from their callers.
Imports System.Text.RegularExpressions

Public Class Utils
    Private Shared ReadOnly m_timers As New List(Of Timers.Timer)

    ''' <summary>
    ''' Pairs split on '&amp;', each at its first '=', values URL-decoded: "caller=arg=X" gives caller
    ''' → "arg=X".
    ''' </summary>
    Public Shared Function ParseQueryStringToDictionary(ByVal query As String) As Dictionary(Of Object, Object)
        Dim dict As New Dictionary(Of Object, Object)
        For Each pair In query.Split({"&"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim at = pair.IndexOf("="c)
            If at < 0 Then
                dict(pair) = String.Empty
            Else
                dict(pair.Substring(0, at)) = Uri.UnescapeDataString(pair.Substring(at + 1))
            End If
        Next
        Return dict
    End Function

    Public Shared Function GetValueFromDictionary(ByVal dict As IDictionary(Of Object, Object), ByVal key As Object, ByVal defaultValue As Object) As Object
        Dim value As Object = Nothing
        If dict IsNot Nothing AndAlso dict.TryGetValue(key, value) Then Return value
        Return defaultValue
    End Function

    Public Shared Sub KillProcess(ByVal pid As Integer)
        Try
            Process.GetProcessById(pid).Kill()
        Catch ex As Exception
            Log.Comm.w(String.Format("KillProcess {0}: {1}", pid, ex.Message))
        End Try
    End Sub

    Public Class INI
        ''' <summary>
        ''' The value of key in [section] of file; defaultValue when the file, section or key is absent.
        ''' </summary>
        Public Shared Function GetINI(ByVal section As String, ByVal key As String, ByVal defaultValue As String, ByVal file As String) As String
            If Not IO.File.Exists(file) Then Return defaultValue
            Dim current As String = Nothing
            For Each line In IO.File.ReadAllLines(file).Select(Function(l) l.Trim())
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    current = line.Substring(1, line.Length - 2).Trim()
                ElseIf String.Equals(current, section, StringComparison.OrdinalIgnoreCase) AndAlso line.Contains("=") Then
                    Dim at = line.IndexOf("="c)
                    If String.Equals(line.Substring(0, at).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return line.Substring(at + 1).Trim()
                End If
            Next
            Return defaultValue
        End Function
    End Class

    Public Shared Function RegexGet(ByVal text As String, ByVal pattern As String, ByVal ignoreCase As Boolean) As String
        Dim match = Regex.Match(text, pattern, If(ignoreCase, RegexOptions.IgnoreCase, RegexOptions.None))
        Return If(match.Success, match.Value, String.Empty)
    End Function

    ''' <summary>
    ''' Opens a file or address with the system's handler.
    ''' </summary>
    Public Shared Sub OpenFile(ByVal pathOrUrl As String)
        Log.Comm.i(String.Format("OpenFile: {0}", pathOrUrl))
        Try
            Process.Start(pathOrUrl)
        Catch ex As Exception
            Log.Comm.w(String.Format("OpenFile failed: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' The first length characters of the lowercase hex MD5 of the UTF-8 text.
    ''' </summary>
    Public Shared Function MD5(ByVal text As String, ByVal length As Integer) As String
        Using hasher = Security.Cryptography.MD5.Create()
            Dim hex = String.Concat(hasher.ComputeHash(System.Text.Encoding.UTF8.GetBytes(text)).Select(Function(b) b.ToString("x2")))
            Return hex.Substring(0, Math.Min(length, hex.Length))
        End Using
    End Function

    ''' <summary>
    ''' Calls back every interval with the milliseconds so far, until the callback returns True, or
    ''' once when repeat is False.
    ''' </summary>
    Public Shared Sub ScheduledTimerWithInterval(ByVal interval As Integer, ByVal repeat As Boolean, ByVal callback As Func(Of Long, Boolean))
        Dim total As Long = 0
        Dim timer As New Timers.Timer(interval) With {.AutoReset = repeat}
        AddHandler timer.Elapsed, Sub()
                                      total += interval
                                      If callback(total) OrElse Not repeat Then
                                          timer.Stop()
                                          SyncLock m_timers
                                              m_timers.Remove(timer)
                                          End SyncLock
                                      End If
                                  End Sub
        ' Held here so that a running timer is never collected.
        SyncLock m_timers
            m_timers.Add(timer)
        End SyncLock
        timer.Start()
    End Sub

    ''' <summary>
    ''' The stand-in's encoding of the online launcher's arguments is Base64 of UTF-8; text that
    ''' isn't such comes back unchanged.
    ''' </summary>
    Public Shared Function DecryptString(ByVal text As String, ByVal key As String) As String
        Try
            Return New System.Text.UTF8Encoding(False, True).GetString(Convert.FromBase64String(text))
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is ArgumentException
            Return text
        End Try
    End Function
End Class

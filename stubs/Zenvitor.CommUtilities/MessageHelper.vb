' Stand-in for the vendor library's MessageHelper (Zenvitor.CommUtilities): the messages between the
' program and its parent window.
Imports System.Runtime.InteropServices

Public Class MessageHelper
    Public Enum EncodeMethod
        Unicode = 0
        UTF8 = 1
    End Enum

    <StructLayout(LayoutKind.Sequential)>
    Private Structure COPYDATASTRUCT
        Public dwData As IntPtr
        Public cbData As Integer
        Public lpData As IntPtr
    End Structure

    ''' <summary>
    ''' The text that a WM_COPYDATA message carries in the COPYDATASTRUCT at its LParam.
    ''' </summary>
    Public Shared Function GetWindowMessage(ByVal m As Message, ByVal method As EncodeMethod) As String
        Dim data = CType(Marshal.PtrToStructure(m.LParam, GetType(COPYDATASTRUCT)), COPYDATASTRUCT)
        Dim bytes(data.cbData - 1) As Byte
        Marshal.Copy(data.lpData, bytes, 0, data.cbData)
        Dim encoding = If(method = EncodeMethod.UTF8, System.Text.Encoding.UTF8, System.Text.Encoding.Unicode)
        Return encoding.GetString(bytes).TrimEnd(ChrW(0))
    End Function

    ''' <summary>
    ''' On Windows a WM_COPYDATA to the parent's window. No window messages cross processes here, so
    ''' the line "&lt;handle&gt; &lt;text&gt;" is appended to the file "app" in the data folder, the
    ''' parent's side of the "client" file.
    ''' </summary>
    Public Shared Sub Send(ByVal handle As Integer, ByVal text As String)
        SyncLock GetType(MessageHelper)
            File.AppendAllText(Path.Combine(Config.UserAppDataPath, "app"), String.Format("{0} {1}{2}", handle, text, Environment.NewLine))
        End SyncLock
    End Sub
End Class

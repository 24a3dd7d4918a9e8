Imports System.Threading
Imports Zenvitor.CommUtilities
Imports Zenvitor.CommUtilities.Passport
Imports Newtonsoft.Json
Imports Zenvitor.CommUtilities.Unlimited
Imports ZenvitorPDFUtils.Processors

''' <summary>
''' Hidden form that acts as a background service for a parent application. It takes commands from
''' data-copy window messages or from a polled "client" file and reports the parent's activation
''' status back through prefixed messages and a "cache" file. It ends its own process when the
''' parent process goes away.
''' </summary>
Public Class MainWindow

    ''' <summary>
    ''' Set only when the caller value starts with "arg"; otherwise it stays Nothing and online
    ''' handling is skipped.
    ''' </summary>
    Private m_online_args As OnlineArgs = Nothing
    ''' <summary>
    ''' Becomes True only after the online arguments pass the parent-process check; it then changes
    ''' status reporting, the trial reminder and what action01 opens.
    ''' </summary>
    Private m_launched_by_online As Boolean = False
    ''' <summary>
    ''' Holds the whole caller value, prefix included, and is passed to the second authorization
    ''' check in the constructor.
    ''' </summary>
    Private m_unlimited_args As String = String.Empty
    ''' <summary>
    ''' Ids of messages already handled; nothing removes entries, so a repeated id is ignored for
    ''' the rest of the process's life.
    ''' </summary>
    Private m_message_ids As New List(Of String)
    Public Sub New()
        DpiHelper.SetDpiAware()

        InitializeComponent()

        ' Shrinks the form to a transparent 1x1 window outside the taskbar, so it only serves as a
        ' window handle for incoming messages.
        HideWindow()

        ' First authorization check with no arguments; a second check runs later with the caller's
        ' arguments when they were given.
        Unlimited.AuthorizeCheck(False, Nothing)

        ' The first element is the executable path, so only elements starting with "PDFArgs=" are
        ' used; if several match, later ones overwrite the Config values.
        Dim params As String() = Environment.GetCommandLineArgs()
        Try
            If params IsNot Nothing Then
                For Each param As String In params
                    If param.StartsWith("PDFArgs=") Then
                        ' The rest is parsed as key/value pairs, e.g. "plang=10&pptr=1234&pid=567"
                        ' gives language 10, window handle 1234 and process id 567.
                        param = param.Replace("PDFArgs=", "")
                        Logger.Log.i(String.Format("Args: {0}", param))
                        Dim dict = Utils.ParseQueryStringToDictionary(param)
                        If dict IsNot Nothing Then
                            ' Missing keys fall back to 10, 0 and 0; a handle or pid of 0 later
                            ' makes the constructor end the process.
                            Config.ParentLang = Utils.GetValueFromDictionary(dict, "plang", 10)
                            Config.ParentWindowHandle = Utils.GetValueFromDictionary(dict, "pptr", 0)
                            Config.ParentProcessID = Utils.GetValueFromDictionary(dict, "pid", 0)
                            If Config.ParentProcessID > 0 Then
                                Dim proc = GetProcess(Config.ParentProcessID)
                                If proc IsNot Nothing Then
                                    ' The path is rebuilt from this program's startup folder plus
                                    ' the process name, so the update and parent-watch code assume
                                    ' the parent's executable sits beside this one.
                                    Config.ParentProcessFileName = IO.Path.Combine(Application.StartupPath, proc.ProcessName & ".exe")
                                Else
                                    ' No process was found for the given pid, so the code tries to
                                    ' kill it and ends at once; nothing after this runs.
                                    Logger.Log.w(String.Format("Kill invalid process: {0}", Config.ParentProcessID))
                                    Utils.KillProcess(Config.ParentProcessID)
                                    End
                                End If
                            End If
                            Dim caller As String = Utils.GetValueFromDictionary(dict, "caller", "")
                            If Not String.IsNullOrEmpty(caller) Then
                                ' "arg=..." values are decrypted into OnlineArgs, while
                                ' "UmlimitedArgs..." values are kept whole for the authorization
                                ' check.
                                If caller.StartsWith("arg") Then
                                    m_online_args = OnlineArgs.Parse(caller.Replace("arg=", ""))
                                End If
                                If caller.StartsWith("UmlimitedArgs") Then
                                    m_unlimited_args = caller
                                End If
                            End If
                            Logger.Log.i(String.Format("ParentWindowHandle: {0}", Config.ParentWindowHandle))
                            Logger.Log.i(String.Format("ParentProcessID: {0}", Config.ParentProcessID))
                            Logger.Log.i(String.Format("ParentProcessFileName: {0}", Config.ParentProcessFileName))
                            Logger.Log.i(String.Format("AppVersion: {0}", Config.AppVersion))
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try

        'remain the default type in some cases
        Config.AppType = Utils.INI.GetINI("Main", "AppType", "", Config.ConfigFile)

        ''detect right module instance
        Try
            If m_online_args IsNot Nothing Then
                Logger.Log.i(String.Format("OnlineArgs: {0}", m_online_args.ToString()))
                ' A failed parent check kills the parent process and ends this one, so
                ' m_launched_by_online is only set for a verified launcher.
                If Not m_online_args.IsValidParentProcess() Then
                    Logger.Log.w("Invalid online args, exit")
                    Utils.KillProcess(Config.ParentProcessID)
                    End
                Else
                    'set app type
                    Config.AppType = m_online_args.Channel
                    m_launched_by_online = True
                End If
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try

        Try

            ' Runs after argument parsing, so a missing or zero handle or pid from the command
            ' line ends the process here.
            If Config.ParentWindowHandle <= 0 OrElse Config.ParentProcessID <= 0 Then
                Logger.Log.w("Invalid handle or pid, exit")
                End
            End If

            If Not String.IsNullOrEmpty(m_unlimited_args) Then
                Unlimited.AuthorizeCheck(True, New String() {m_unlimited_args})
            End If

            ' GetCommAppInfo returns Nothing if building the app info throws; the Lang call below
            ' then fails and is logged by this Catch.
            CommInfo.Init(GetCommWindowInfo(), GetCommAppInfo(), GetCommUrlInfo())

            'passport events
            AddHandler Passport.Instance.OnPassportActivatedStatusChanged, AddressOf SendActivateInfoToApp
            AddHandler Passport.Instance.OnPassportModalWindowClosed, AddressOf SendActivateInfoToApp

            Logger.Log.i(String.Format("Unlimited authorized: {0}", Unlimited.Authorized))
            'set the default language
            Lang.Init("", False, Nothing, "", Nothing)
            Lang.CurrentLanguageName = CommInfo.AppInfo.Language
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing unless the source file exists. If the output folder can't be created, the
    ''' desktop is used instead; if that also fails, it returns without showing anything.
    ''' </summary>
    Public Sub PdfToXXX(ByVal actionType As String, ByVal src As String, ByVal dst As String)
        If IO.File.Exists(src) Then
            Try
                ' CreateDirectory does not fail when the folder already exists, so only real
                ' creation errors reach the fallback.
                IO.Directory.CreateDirectory(dst)
            Catch ex As Exception
                dst = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
                Try
                    IO.Directory.CreateDirectory(dst)
                Catch
                    Exit Sub
                End Try
            End Try

            ShowTrial()
            Using form As New PdfToXXX
                form.Action = actionType
                form.Src = src
                form.Dst = dst
                ' The conversion dialog is owned by the parent's window handle, not by this hidden
                ' form.
                form.ShowDialog(New WindowWrapper(Config.ParentWindowHandle))
            End Using
        End If
    End Sub

    Private Function GetCommWindowInfo() As CommWindowInfo
        ' The Icon was set by HideWindow, which runs in the constructor before this is called.
        Return New CommWindowInfo() With {
            .Handle = Config.ParentWindowHandle,
            .Icon = Me.Icon
        }
    End Function

    ''' <summary>
    ''' The language comes from the parent's numeric language via GetLangName; on any exception the
    ''' error is logged and Nothing is returned.
    ''' </summary>
    Private Function GetCommAppInfo() As CommAppInfo
        Try
            Return New CommAppInfo() With {
                .AppType = Config.AppType,
                .Version = Config.AppVersion,
                .Language = Lang.GetLangName(Config.ParentLang),
                .LicenseCompare = Nothing,
                .ActivateType = enumAppActivateType.online_based,
                .AppID = CommProduct.enumProductID.DormeMexPDF5
            }
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
        Return Nothing
    End Function

    Private Function GetCommUrlInfo() As CommUrlInfo
        ' Uses Config.AppType, so it must run after the online channel has been applied; the Order
        ' and Renew links share the store URL.
        Dim prodInfo As CommProduct.CommProductInfo = CommProduct.GetProductInfo(CommProduct.enumProductID.DormeMexPDF5, Config.ParentLang, Config.AppType)
        Return New CommUrlInfo() With {
            .Home = prodInfo.ProductUrl,
            .Order = prodInfo.StoreUrl,
            .Renew = prodInfo.StoreUrl,
            .FAQ = prodInfo.FAQUrl,
            .Forum = prodInfo.ForumUrl,
            .Support = prodInfo.SupportUrl
        }
    End Function

    ''' <summary>
    ''' Only data-copy messages are decoded, as Unicode text; decoding errors are swallowed, and the
    ''' base handler always runs afterwards.
    ''' </summary>
    Protected Overrides Sub DefWndProc(ByRef m As System.Windows.Forms.Message)
        Try
            'WM_COPYDATA
            If m.Msg = 74 Then
                ReceivedWindowsMessageFromApp(MessageHelper.GetWindowMessage(m, MessageHelper.EncodeMethod.Unicode))
            End If
        Catch ex As Exception
        End Try
        MyBase.DefWndProc(m)
    End Sub

    ''' <summary>
    ''' Handing the text to a BackgroundWorker lets the window procedure return without waiting for
    ''' the command to be handled.
    ''' </summary>
    Public Sub ReceivedWindowsMessageFromApp(ByVal message As String)
        'process message with background worker
        Dim bgWorker As New System.ComponentModel.BackgroundWorker()
        AddHandler bgWorker.DoWork, AddressOf ProcessWindowsMessage
        bgWorker.RunWorkerAsync(message)
    End Sub

    Private Sub ProcessWindowsMessage(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        ' Invoke moves the work back to the UI thread and makes the worker thread wait until it
        ' finishes.
        Me.Invoke(Sub() ProcessWindowsMessageAsync(e.Argument.ToString()))
    End Sub

    ''' <summary>
    ''' Synchronized locks on the instance, so window messages and file-polled messages are handled
    ''' one at a time.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Private Sub ProcessWindowsMessageAsync(ByVal message As String)
        Try
            ' The command is the "action" plus digits token, and the payload is the widest
            ' brace-delimited span, e.g.
            ' action05{"id":"7","f":"docx","s":"C:\a.pdf","d":"C:\out"}.
            Dim validateMsg As String = Utils.RegexGet(message, "action\d+", True)
            Logger.Log.i(String.Format("ReceivedMessage: {0}, ValidMessage: {1}", message, validateMsg))
            Dim validateData As String = Utils.RegexGet(message, "\{.*\}", True)
            Logger.Log.i(String.Format("ValidData: {0}", validateData))
            Dim dict As IDictionary(Of String, String) = Nothing
            If Not String.IsNullOrWhiteSpace(validateData) Then
                ' Backslashes are doubled so raw Windows paths are valid JSON: C:\a.pdf becomes
                ' C:\\a.pdf and decodes back to C:\a.pdf. A payload that was already escaped ends
                ' up with doubled backslashes.
                dict = JsonConvert.DeserializeObject(Of IDictionary(Of String, String))(validateData.Replace("\", "\\"))

                ' The same command can arrive both as a window message and through the client
                ' file; its id makes the second copy exit here. Payloads without an id are always
                ' handled.
                If dict IsNot Nothing AndAlso dict.ContainsKey("id") Then
                    Dim id As String = dict("id")
                    If m_message_ids.Contains(id) Then
                        Exit Sub
                    Else
                        m_message_ids.Add(id)
                    End If
                End If
            End If
            ' Command strings not listed below are ignored without any log entry.
            Select Case validateMsg
                Case "action01"
                    'status
                    If Not m_launched_by_online Then
                        Passport.Instance.DisplayPassportAccount()
                    Else
                        Utils.OpenFile(CommInfo.UrlInfo.Support)
                    End If
                Case "action02"
                    Passport.Instance.DisplayPassportMessage()
                Case "action03"
                    'feedback
                    Feedback.AddLogFile(Config.CoreLogFile, False)
                    Feedback.AddLogFile(Config.AppLogFile, False)
                    Feedback.AddLogFile(Zenvitor.CommUtilities.Config.CommUtilitiesLogFile, False)
                    Feedback.SubmitFeedback()
                Case "action04"
                    'check update
                    Updater.KillAppFullPaths = New String() {Config.ParentProcessFileName}
                    Updater.StartAppFullPath = Config.ParentProcessFileName
                    Updater.Check()
                Case "action05"
                    If dict IsNot Nothing Then
                        ' The payload needs the keys f, s and d; a missing key throws, and the
                        ' Catch below logs it.
                        PdfToXXX(dict("f"), dict("s"), dict("d"))
                    End If
            End Select
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
    End Sub

    Private Sub SendMessage(ByVal msg As String)
        ' Every outgoing message gets this prefix; nothing is sent when no parent window handle is
        ' known.
        msg = "dormemex:" & msg
        If Config.ParentWindowHandle <> 0 Then
            MessageHelper.Send(Config.ParentWindowHandle, msg)
        End If
    End Sub

    Private Sub SendActivateInfoToApp(sender As Passport, e As EventArgs)
        Try
            If sender IsNot Nothing Then
                ' Passes identity and validity to the cloud converter; failures here are swallowed
                ' so the status report below still runs.
                CloudPDFConvert.SetClientInfo(
                    Application.CompanyName,
                    CommInfo.AppInfo.Name,
                    CommInfo.AppInfo.LanguageCode,
                    CommInfo.AppInfo.Version,
                    HardwareInfo.FingerPrint(),
                    sender.UserIdentityToken,
                    Not sender.IsExpired)
            End If
        Catch
        End Try

        Try
            ' status00 means not logged in, status01 logged in and valid, status02 logged in but
            ' expired; when logged in, a colon and the user's email are added.
            Dim status As String = "status00"
            Dim msg = status
            If sender.IsLogged Then
                If sender.IsExpired Then
                    status = "status02"
                Else
                    status = "status01"
                End If
                msg = String.Concat(status, ":", sender.UserEmail)
            End If

            ' An online launch overrides both the status and the message with fixed values,
            ' whatever the passport state.
            If m_launched_by_online Then
                status = "status00"
                msg = "status00:online@vendor.example"
            End If

            SendMessage(msg)

            Dim ts As Double
            Dim dt As DateTime
            ' activated_date is read as seconds since the Unix epoch in local time; if it can't be
            ' parsed, the epoch date itself is used. For example, "86400" gives 1970-01-02 in UTC.
            Dim local As DateTime = New Date(1970, 1, 1, 0, 0, 0, 0).ToLocalTime()
            Dim email As String = If(m_launched_by_online, "online@vendor.example", sender?.UserEmail)
            Dim startTime As DateTime = local.AddSeconds(If(Double.TryParse(sender?.GetPassportInfo(False)?.license_info?.activated_date, ts), ts, 0))
            Dim startDate As String = startTime.ToString("yyyy-MM-dd")
            Dim expireTimeStr As String = sender?.GetPassportInfo(False)?.license_info?.expire_date
            ' expire_date is parsed as a date text and falls back to the epoch when missing or
            ' invalid.
            Dim expireTime = If(DateTime.TryParse(expireTimeStr, dt), dt, local)
            Dim expireDate As String = expireTime.ToString("yyyy-MM-dd")
            Dim licence As String = status
            ' The 32-character hash covers the email, both dates and the status together with
            ' fixed strings, so the Code line changes whenever any of the other lines changes.
            Dim code = Utils.MD5(String.Concat("<SALT_PREFIX>", email, "PDF5.0", startDate, expireDate, "319204", licence, "<SALT_SUFFIX>"), 32)
            Dim sb As New System.Text.StringBuilder()
            sb.AppendLine($"UserName:{email};")
            sb.AppendLine($"StartTime:{startDate};")
            sb.AppendLine($"EndTime:{expireDate};")
            sb.AppendLine($"Licence:{licence};")
            sb.AppendLine($"Code:{code};")

            Dim cacheFile = IO.Path.Combine(Zenvitor.CommUtilities.Config.UserAppDataPath, "cache")
            ' The old cache file is deleted first; a failed delete is ignored because the write
            ' below overwrites it anyway.
            If IO.File.Exists(cacheFile) Then
                Try
                    IO.File.Delete(cacheFile)
                Catch
                End Try
            End If

            ' The write is repeated until it succeeds, so this method only returns once the cache
            ' file holds the new content.
            Do
                Try
                    IO.File.WriteAllText(cacheFile, sb.ToString())
                    Exit Do
                Catch
                End Try
            Loop

        Catch
        End Try
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' Releases the shared CommInfo state before the base close handling runs.
        CommInfo.Dispose()
        MyBase.OnFormClosed(e)
    End Sub

    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        MyBase.OnShown(e)


        ' Sends this window's handle so the parent can address its data-copy messages to it.
        SendMessage(String.Format("handle:{0}", Me.Handle.ToString))

        Try
            ' Report data is saved every 30 seconds and the parent process is checked every 3
            ' seconds.
            Utils.ScheduledTimerWithInterval(30000, True, AddressOf SaveReportData)

            Utils.ScheduledTimerWithInterval(3000, True, AddressOf DetectParentProcess)

            ' Every 500 ms it reads the "client" file; DeleteOnClose removes the file after
            ' reading, so each content is handled once. A missing file only throws, and the
            ' exception is printed to the console.
            Dim timer = New Timers.Timer With {.Enabled = True, .Interval = 500}
            AddHandler timer.Elapsed, Sub(o, args)
                                          Dim content = ""
                                          Try
                                              Dim path = IO.Path.Combine(Zenvitor.CommUtilities.Config.UserAppDataPath, "client")
                                              Using stream As New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read, 1024, IO.FileOptions.DeleteOnClose)
                                                  ' VB array bounds are upper indexes, so the buffer
                                                  ' has Length+1 bytes; only the count that Read
                                                  ' returns is decoded.
                                                  Dim bytes = New Byte(stream.Length) {}
                                                  Dim len = stream.Read(bytes, 0, bytes.Length)
                                                  content = System.Text.Encoding.UTF8.GetString(bytes, 0, len)
                                              End Using
                                          Catch ex As Exception
                                              Console.WriteLine(ex.ToString())
                                          End Try
                                          If Not String.IsNullOrWhiteSpace(content) Then
                                              ' File content goes through the same Invoke path as
                                              ' window messages, so the command parsing and id
                                              ' checks apply to it too.
                                              ProcessWindowsMessage(Nothing, New System.ComponentModel.DoWorkEventArgs(content))
                                          End If
                                      End Sub

        Catch ex As Exception
            Logger.Log.e(ex)
        End Try

        ' Pushes the current status once at startup, because the passport events only fire on
        ' later changes.
        SendActivateInfoToApp(Passport.Instance, EventArgs.Empty)

        ShowTrial()

        Updater.KillAppFullPaths = New String() {Config.ParentProcessFileName}
        Updater.StartAppFullPath = Config.ParentProcessFileName
        ' Runs a silent update check at startup, while action04 runs the full check.
        Updater.CheckSilent()
    End Sub

    Private Sub HideWindow()
        Me.Size = New System.Drawing.Size(1, 1)
        Me.Opacity = 0
        Me.ShowInTaskbar = False
        Me.Icon = My.Resources.apowerpdf
        Me.Text = My.Application.Info.ProductName
        Me.TopMost = True
    End Sub

    Private Function GetProcess(ByVal pid As Integer) As System.Diagnostics.Process
        ' Waits one second before looking up the pid. If the process doesn't exist, the lookup
        ' throws and Nothing is returned; if only reading the module path fails, the process is
        ' still returned.
        Thread.Sleep(1000)
        Dim proc As System.Diagnostics.Process = Nothing
        Try
            proc = System.Diagnostics.Process.GetProcessById(pid)
            If proc IsNot Nothing Then
                Logger.Log.i(String.Format("{0}: {1}", proc.Id, proc.MainModule.FileName))
            End If
        Catch ex As Exception
        End Try
        Return proc
    End Function

    Private Sub ShowTrial()
        If Not m_launched_by_online Then
            If Not Passport.Instance.IsActivated Then
                ' The reminder appears only for normal launches that are not activated.
                Dim tips As New List(Of String) From {Lang.GetComm("Limits3"), Lang.Get("Limits2", False, False)}
                Dim benefits As New List(Of String) From {Lang.GetComm("Benefits4")}
                Passport.Instance.DisplayPassportTrialReminder(tips, benefits, CType(5, enumPassportTrialWindowAppearance), False, True)
            End If
        End If
    End Sub

    Private Function SaveReportData(ByVal total_interval As Long) As Boolean
        ' Saves the report on every 30-second tick.
        Report.SaveReport()
        Return False
    End Function

    ''' <summary>
    ''' Ends the whole process when the parent has exited, when the pid now belongs to a process
    ''' with another name (names compared without case), or when the lookup throws, as it does for a
    ''' pid that no longer exists.
    ''' </summary>
    Private Function DetectParentProcess(ByVal total_interval As Long) As Boolean
        Dim exit_process As Boolean = False
        Try
            Dim proc As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessById(Config.ParentProcessID)
            If proc Is Nothing OrElse proc.HasExited Then
                exit_process = True
            ElseIf proc.ProcessName.ToLower() <> IO.Path.GetFileNameWithoutExtension(Config.ParentProcessFileName).ToLower() Then
                exit_process = True
            Else
                exit_process = False
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
            exit_process = True
        End Try

        If exit_process Then
            Logger.Log.w("Exit core services")
            End
        End If

        Return False
    End Function

End Class

''' <summary>
''' Launcher arguments decrypted from the caller value, plus the check that the given parent process
''' is the launcher.
''' </summary>
Public Class OnlineArgs
    ''' <summary>
    ''' Matched as a case-sensitive substring of the parent's module file name, without its
    ''' extension.
    ''' </summary>
    Public Property ParentFileName As String = "Zenvitor Online Launcher"
    Public Property EncryptedArgs As String = String.Empty
    Public Property DecryptedArgs As String = String.Empty
    Public Property DictArgs As Dictionary(Of Object, Object) = Nothing
    Public Property ProcessID As Integer = 0
    Public Property Lang As String = String.Empty

    ''' <summary>
    ''' Returns True only when the module name of the process with ProcessID contains
    ''' ParentFileName; any exception, such as a process that no longer exists, gives False.
    ''' </summary>
    Public Function IsValidParentProcess() As Boolean
        Try
            Dim proc As Process = Process.GetProcessById(ProcessID)
            If proc IsNot Nothing Then
                Dim name As String = IO.Path.GetFileNameWithoutExtension(proc.MainModule.FileName)
                Logger.Log.i(String.Format("MainModule: {0}", name))
                If name.Contains(ParentFileName) Then
                    Return True
                End If
            End If
        Catch
        End Try
        Return False
    End Function

    Private m_channel As String = String.Empty
    ''' <summary>
    ''' An empty or missing channel is stored as "online", so an AppType taken from a valid online
    ''' launch is never empty.
    ''' </summary>
    Public Property Channel As String
        Get
            Return m_channel
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                value = "online"
            End If
            m_channel = value
        End Set
    End Property

    ''' <summary>
    ''' The argument counts as encrypted only if decrypting it changes it; an unchanged result
    ''' returns Nothing, so the constructor skips online handling.
    ''' </summary>
    Public Shared Function Parse(ByVal arg As String) As OnlineArgs
        Dim decrypted As String = Utils.DecryptString(arg, "")
        If arg <> decrypted Then
            Dim args As New OnlineArgs()
            args.EncryptedArgs = arg
            args.DecryptedArgs = decrypted
            args.DictArgs = Utils.ParseQueryStringToDictionary(decrypted)
            Dim sParent As String = Utils.GetValueFromDictionary(args.DictArgs, "parent", 0)
            ' Language defaults to "en" and channel to empty, which the Channel setter turns into
            ' "online".
            args.Lang = Utils.GetValueFromDictionary(args.DictArgs, "lang", "en")
            args.Channel = Utils.GetValueFromDictionary(args.DictArgs, "channel", "")
            If IsNumeric(sParent) Then
                ' A non-numeric parent value leaves ProcessID at 0; a numeric string is converted
                ' to an integer.
                args.ProcessID = sParent
            End If
            Return args
        End If
        Return Nothing
    End Function

    Public Overrides Function ToString() As String
        ' Used by the constructor's log entry for the online arguments.
        Return String.Format("ProcessID: {0}, Lang: {1}, Channel: {2}", ProcessID, Lang, Channel)
    End Function

End Class

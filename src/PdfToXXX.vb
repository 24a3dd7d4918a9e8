' Runs one PDF conversion on a background worker while this form shows its progress, then opens
' Explorer on the output. Load sets the localized texts, creates the worker and starts it.
' BW_DoWork builds the cloud converter options and calls Convert on the worker thread, which
' reports back through OnProgress and OnDebug. OnProgress drives the Progress setter, which
' marshals repaints of the gradient bar to the UI thread. On completion any failure is logged and
' shown and the form closes. FormClosed then selects the produced files in the destination folder
' through Shell32; the shared Canceled flag stops UI updates once the user cancels or the form
' closes.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Runtime.InteropServices
Imports Zenvitor.CommUtilities
Imports ZenvitorPDFUtils
Imports ZenvitorPDFUtils.Processors

Public Class PdfToXXX
    Private Property text_OK As String
    Private Property text_SubmitFailed As String
    ''' <summary>
    ''' Debug messages collected by OnDebug during a conversion; cleared at the start of each DoWork
    ''' and joined into the error log when the result is not a success.
    ''' </summary>
    Private ReadOnly Property errors As New List(Of String)

    Private Class NativeMethods
        <DllImport(ExternDll.Shell32, EntryPoint:="ILCreateFromPath", CharSet:=CharSet.Unicode)>
        Public Shared Function ILCreateFromPath(<MarshalAs(UnmanagedType.LPWStr)> pszPath As String) As IntPtr
        End Function

        ''' <summary>
        ''' PreserveSig False turns a failing HRESULT into an exception, which is why each caller
        ''' wraps this in Try and falls back to ILCreateFromPath.
        ''' </summary>
        <DllImport(ExternDll.Shell32, CharSet:=CharSet.Unicode, PreserveSig:=False)>
        Public Shared Sub SHParseDisplayName(<[In], MarshalAs(UnmanagedType.LPWStr)> pszName As String, <[In], MarshalAs(UnmanagedType.Interface)> pbc As Runtime.InteropServices.ComTypes.IBindCtx, <Out> ByRef ppidl As IntPtr, <[In]> sfgaoIn As Integer, <Out> ByRef psfgaoOut As Integer)
        End Sub

        ''' <summary>
        ''' With PreserveSig False, a shell failure surfaces as a COMException, which
        ''' OpenFolderAndSelectFiles catches to launch Explorer instead.
        ''' </summary>
        <DllImport(ExternDll.Shell32, CharSet:=CharSet.Unicode, PreserveSig:=False)>
        Public Shared Sub SHOpenFolderAndSelectItems(pidlFolder As IntPtr, cidl As UInteger, <[In], MarshalAs(UnmanagedType.LPArray)> apidl() As IntPtr, dwFlags As OpenFolderAndSelectItems)
        End Sub

        <Flags>
        Public Enum OpenFolderAndSelectItems As Integer
            None = &H0
            Edit = &H1
            OpenDesktop = &H2
        End Enum

        Private Class ExternDll
            Public Const Shell32 As String = "shell32.dll"
        End Class

        Public Enum FileOperationType As Integer
            FO_MOVE = &H1
            FO_COPY = &H2
            FO_DELETE = &H3
            FO_RENAME = &H4
        End Enum

        <Flags>
        Public Enum FileOperationFlags As Integer
            FOF_SILENT = &H4
            FOF_NOCONFIRMATION = &H10
            FOF_ALLOWUNDO = &H40
            FOF_SIMPLEPROGRESS = &H100
            FOF_NOERRORUI = &H400
            FOF_WANTNUKEWARNING = &H4000
        End Enum

        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
        Public Structure SHFILEOPSTRUCT
            Public ReadOnly hwnd As IntPtr

            <MarshalAs(UnmanagedType.U4)>
            Public ReadOnly wFunc As FileOperationType

            Public ReadOnly pFrom As String
            Public ReadOnly pTo As String
            Public ReadOnly fFlags As FileOperationFlags

            <MarshalAs(UnmanagedType.Bool)>
            Public ReadOnly fAnyOperationsAborted As Boolean

            Public ReadOnly hNameMappings As IntPtr
            Public ReadOnly lpszProgressTitle As String

        End Structure

    End Class

    Public Property Action As String
    Public Property Src As String
    Public Property Dst As String
    ''' <summary>
    ''' Set by the cancel button and by FormClosed; OnProgress and BW_RunWorkerCompleted read it to
    ''' avoid touching controls after cancel or close.
    ''' </summary>
    Public Property Canceled As Boolean

    Private _result As ProcessResult
    Public Property Result As ProcessResult
        Get
            Return _result
        End Get
        Private Set(value As ProcessResult)
            _result = value
        End Set
    End Property

    Private _worker As BackgroundWorker
    Public Property Worker As BackgroundWorker
        Get
            Return _worker
        End Get
        Private Set(value As BackgroundWorker)
            _worker = value
        End Set
    End Property

    Private _progress As Double
    Private Property Progress As Double
        Get
            Return _progress
        End Get
        Set(value As Double)
            ' Clamps to the 0..1 range, e.g. 1.2 becomes 1 and -0.1 becomes 0; the UI is only
            ' invoked on a real change, so the initial assignments of 0 skip the Invoke.
            Dim temp As Double = If(value < 0, 0, If(value > 1, 1, value))
            If _progress <> temp Then
                _progress = temp
                ' The setter is reached from the worker thread via OnProgress, so label and bar
                ' updates must run through Invoke, which blocks the worker until they finish; P0
                ' shows 0.37 as a whole-number percent.
                Me.Invoke(Sub()
                              lblProgress.Text = String.Format("{0:P0}", Progress)
                              pnlProgress.Refresh()
                          End Sub)
            End If
        End Set
    End Property

    Private Sub PdfToXXX_Load(sender As Object, e As EventArgs) Handles Me.Load
        Logger.Log.i($"{Action} :: {Src} ==> {Dst}")

        Result = Nothing
        Progress = 0

        Me.Text = Lang.GetComm("Progress")
        ' Drops the first seven characters of Action and upper-cases the rest; an Action of
        ' Nothing yields an empty suffix, while one shorter than seven characters makes Substring
        ' throw.
        lblCaption.Text = $"PDF >> {Action?.Substring(7)?.ToUpperInvariant()}"
        ' The button starts as Cancel and is relabeled with text_OK once the worker completes.
        btnOK.Text = Lang.GetComm("Cancel")
        text_OK = Lang.GetComm("OK")
        text_SubmitFailed = Lang.GetComm("SubmitFailed")

        ' Cancellation support must be on, otherwise CancelAsync in btnOK_Click throws
        ' InvalidOperationException.
        Worker = New BackgroundWorker With {
            .WorkerSupportsCancellation = True
        }
        AddHandler Worker.DoWork, AddressOf BW_DoWork
        AddHandler Worker.RunWorkerCompleted, AddressOf BW_RunWorkerCompleted

        Worker.RunWorkerAsync()
    End Sub

    Private Sub PdfToXXX_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Marks the form canceled first so late progress callbacks stop touching disposed
        ' controls.
        Canceled = True
        If Result IsNot Nothing Then
            Dim files() As String = Result.OutputFiles?.OfType(Of String)?.ToArray()
            If files Is Nothing Then files = {}
            ' When the converter reported no outputs, falls back to the newest file in Dst whose
            ' name starts with the source base name, e.g. Src "report.pdf" matches "report.docx".
            If files.Length = 0 AndAlso Directory.Exists(Dst) Then
                Dim firstFile As String = New DirectoryInfo(Dst).EnumerateFiles($"{Path.GetFileNameWithoutExtension(Src)}*", SearchOption.TopDirectoryOnly).OrderByDescending(Function(info) info.CreationTime).FirstOrDefault()?.FullName
                If firstFile IsNot Nothing Then files = {firstFile}
            End If
            ' Runs whenever a result came back, including non-success states; Result stays Nothing
            ' after cancellation or a worker exception, so no folder opens then.
            OpenFolderAndSelectFiles(Dst, files)
        End If
    End Sub

    Private Sub PdfToXXX_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        With e.Graphics
            .SmoothingMode = SmoothingMode.AntiAlias
            .InterpolationMode = InterpolationMode.HighQualityBicubic
            .PixelOffsetMode = PixelOffsetMode.Half
            ' Width and height minus one keep the right and bottom edges of the one-pixel border
            ' inside the client area.
            .DrawRectangle(Pens.Black, 0, 0, Me.ClientSize.Width - 1, Me.ClientSize.Height - 1)
        End With
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Only acts while the worker runs; after completion the form closes itself from
        ' BW_RunWorkerCompleted.
        If Worker.IsBusy Then
            Canceled = True
            ' CancelAsync only raises CancellationPending; the running Convert call is not
            ' interrupted, but DoWork discards its result afterwards.
            Worker.CancelAsync()
            Me.Close()
        End If
    End Sub

    Private Sub pnlProgress_Paint(sender As Object, e As PaintEventArgs) Handles pnlProgress.Paint
        With e.Graphics
            .SmoothingMode = SmoothingMode.AntiAlias
            .InterpolationMode = InterpolationMode.HighQualityBicubic
            .PixelOffsetMode = PixelOffsetMode.Half

            ' Corner radius is a quarter of the panel height, and scale factors are the DPI
            ' relative to 96.
            Dim radius As New GraphicsHelper.ArcRadiusF(pnlProgress.Height / 4)
            Dim scale_x = .DpiX / 96.0
            Dim scale_y = .DpiY / 96.0

            Using roundRect = GraphicsHelper.CreateRoundPath(RectangleF.FromLTRB(0, 0, pnlProgress.Width, pnlProgress.Height),
                                                             radius, scale_x, scale_y)
                ' Clipping to the rounded outline makes the light-gray clear produce a rounded
                ' track.
                .SetClip(roundRect)
                .Clear(Color.FromArgb(242, 242, 242))

                ' Fill width is proportional to Progress, e.g. a 200-pixel panel at 0.37 fills 74
                ' pixels; under one pixel nothing is drawn.
                Dim w = pnlProgress.Width * Progress
                If w >= 1 Then
                    Dim rectF = RectangleF.FromLTRB(0, 0, w, pnlProgress.Height)
                    Using roundRect2 = GraphicsHelper.CreateRoundPath(rectF, radius, scale_x, scale_y)
                        ' Intersecting with the outer clip rounds the fill at both its own end and
                        ' the panel's corners.
                        .SetClip(roundRect2, CombineMode.Intersect)
                        ' The gradient spans only the filled width, so its full color range
                        ' stretches with the current length.
                        Using brush As New LinearGradientBrush(PointF.Empty, New PointF(w, 0), Color.FromArgb(95, 234, 178), Color.FromArgb(0, 166, 255))
                            .FillRectangle(brush, rectF)
                        End Using
                        .ResetClip()
                    End Using
                End If
            End Using
        End With
    End Sub

    Private Sub BW_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        ' Reading e.Result while e.Error is set would throw, so the result is only taken for a
        ' normal completion.
        If Not e.Cancelled And e.Error Is Nothing Then
            Me.Result = CType(e.Result, ProcessResult)
        End If

        ' Skips all UI work if the user canceled or the form is already disposed.
        If Not Me.Canceled AndAlso Not Me.IsDisposed Then
            btnOK.Text = text_OK

            If Result IsNot Nothing AndAlso Result.State <> EnumState.Success Then
                Dim errorText = String.Join(Environment.NewLine, errors)
                Logger.Log.e(errorText)

                ' Prefers the exception text for the message box and log, falling back to the
                ' state name when there is none.
                Dim message = Result.Exception?.ToString()
                If String.IsNullOrWhiteSpace(message) Then
                    message = Result.State.ToString()
                Else
                    Logger.Log.e(message)
                End If

                MessageBox.Show(Me, If(message, Result.State.ToString()), Result.State.ToString())
            ElseIf e.Error IsNot Nothing Then
                Logger.Log.e(e.Error)
                MessageBox.Show(Me, e.Error.ToString(), text_SubmitFailed)
            End If

            ' Closing raises FormClosed, which opens the output folder when a result exists.
            Me.Close()
        End If
    End Sub

    Private Sub BW_DoWork(sender As Object, e As DoWorkEventArgs)
        ' The converter receives a single input file, the source path.
        Dim files() As FileMetaInfo = {
            New FileMetaInfo() With {
                .FileName = Src
            }
        }

        ' Outer options go to the cloud converter; the Select below adds format-specific inner
        ' options, and action types it doesn't list leave InnerOptions unset.
        Dim options As New Processors.CloudPDFConvert.Options With {
            .ActionType = Processors.Actions.GetActionType(Action),
            .InputFiles = files,
            .OutputDir = Dst
        }
        Select Case options.ActionType
            Case ZenvitorPDFUtils.Processors.Actions.enumActionType.PdfToWord
                options.InnerOptions = New PdfToWord.Options() With {
                    .OutputType = PdfToWord.OutputType.WordX,
                    .ActionType = Processors.Actions.GetActionType(Action),
                    .InputFiles = files,
                    .OutputDir = Dst
                }
            Case ZenvitorPDFUtils.Processors.Actions.enumActionType.PdfToPPT
                options.InnerOptions = New PdfToPPT.Options() With {
                    .ActionType = Processors.Actions.GetActionType(Action),
                    .InputFiles = files,
                    .OutputDir = Dst
                }
            Case ZenvitorPDFUtils.Processors.Actions.enumActionType.PdfToExcel
                options.InnerOptions = New PdfToExcel.Options() With {
                    .OutputType = PdfToExcel.OutputType.XLSX,
                    .ActionType = Processors.Actions.GetActionType(Action),
                    .InputFiles = files,
                    .OutputDir = Dst
                }
            Case ZenvitorPDFUtils.Processors.Actions.enumActionType.PdfToHtml
                options.InnerOptions = New PdfToHtml.Options() With {
                    .ActionType = Processors.Actions.GetActionType(Action),
                    .InputFiles = files,
                    .OutputDir = Dst
                }
            Case ZenvitorPDFUtils.Processors.Actions.enumActionType.PdfToText
                options.InnerOptions = New PdfToText.Options() With {
                    .ActionType = Processors.Actions.GetActionType(Action),
                    .InputFiles = files,
                    .OutputDir = Dst
                }
            Case ZenvitorPDFUtils.Processors.Actions.enumActionType.PdfToImage
                options.InnerOptions = New PdfToImage.Options() With {
                    .ActionType = Processors.Actions.GetActionType(Action),
                    .InputFiles = files,
                    .OutputDir = Dst
                }
        End Select

        errors.Clear()
        Progress = 0
        ' The activation setting is refreshed from the passport expiry before every conversion.
        Processors.Settings.AppActivated = Not Passport.Passport.Instance.IsExpired
        ' Convert runs synchronously on this worker thread and reports through OnProgress and
        ' OnDebug while it works.
        Dim convertResult As ProcessResult = CloudPDFConvert.Instance.Convert(options, AddressOf OnProgress, AddressOf OnDebug)
        ' A cancellation requested during Convert drops the result, so completion stores no Result
        ' and no folder is opened.
        e.Result = If(Worker.CancellationPending, Nothing, convertResult)
    End Sub

    ''' <summary>
    ''' Synchronized serializes calls on this instance so concurrent debug callbacks cannot corrupt
    ''' the errors list.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Private Sub OnDebug(ByVal sender As Object, ByVal e As Object)
        If e IsNot Nothing Then errors.Add(e.ToString())
    End Sub

    Private Sub OnProgress(ByVal sender As Object, e As ProgressEventArgs)
        If Not Me.Canceled AndAlso Not Me.IsDisposed Then
            ' Converts the 0..100 percentage to the 0..1 fraction the setter expects, e.g. 45
            ' becomes 0.45.
            Me.Progress = e.Progress / 100
        End If
    End Sub

    ''' <summary>
    ''' Builds an Explorer argument, e.g. ("C:\out", True) gives /select,"C:\out" and without select
    ''' just the quoted path.
    ''' </summary>
    Public Shared Function ToExplorerParameter(str As String, Optional [select] As Boolean = False) As String
        Return $"{If([select], "/select,", String.Empty)}""{str}"""
    End Function

    Public Shared Sub OpenFolderAndSelectFiles(parentFolderOrFile As String, ParamArray filesToSelectInFolder() As String)
        ' A file path is redirected to its parent folder with that file as the item to select.
        If File.Exists(parentFolderOrFile) Then
            OpenFolderAndSelectFiles(Path.GetDirectoryName(parentFolderOrFile), parentFolderOrFile)
            Return
        End If

        If Not Directory.Exists(parentFolderOrFile) Then Return

        Dim folder As IntPtr = IntPtr.Zero
        Try
            Dim sfgao As Integer = 0
            Try
                ' Converts the folder path to a PIDL, falling back to ILCreateFromPath when
                ' parsing throws.
                NativeMethods.SHParseDisplayName(parentFolderOrFile, Nothing, folder, 0, sfgao)
            Catch
                folder = NativeMethods.ILCreateFromPath(parentFolderOrFile)
            End Try

            ' When the first file to select is the folder path itself, the folder is opened with
            ' no item array.
            If String.Equals(parentFolderOrFile, filesToSelectInFolder?.FirstOrDefault, StringComparison.OrdinalIgnoreCase) Then
                NativeMethods.SHOpenFolderAndSelectItems(folder, 0, Nothing, NativeMethods.OpenFolderAndSelectItems.None)
                Return
            End If

            Dim items() As IntPtr = Nothing
            Try
                ' Only files that exist get a PIDL, each parsed with the same fallback as the
                ' folder.
                items = filesToSelectInFolder?.Where(Function(filePath) File.Exists(filePath)).Select(Function(filePath)
                                                                                                          Dim item As IntPtr
                                                                                                          Try
                                                                                                              NativeMethods.SHParseDisplayName(filePath, Nothing, item, 0, sfgao)
                                                                                                          Catch
                                                                                                              item = NativeMethods.ILCreateFromPath(filePath)
                                                                                                          End Try
                                                                                                          Return item
                                                                                                      End Function).ToArray()

                If items Is Nothing OrElse items.Length = 0 Then
                    ' With no selectable file, the folder PIDL is passed as the single item.
                    NativeMethods.SHOpenFolderAndSelectItems(folder, 1, {folder}, NativeMethods.OpenFolderAndSelectItems.None)
                    Return
                End If
                NativeMethods.SHOpenFolderAndSelectItems(folder, items.Length, items, NativeMethods.OpenFolderAndSelectItems.None)
            Finally
                ' Frees each item PIDL; the folder PIDL is freed by the outer Finally, and the
                ' one-item array in the fallback above is never stored in items, so nothing is
                ' freed twice.
                Array.ForEach(If(items Is Nothing, New IntPtr() {}, items), Sub(item) Marshal.FreeCoTaskMem(item))
            End Try
        Catch ex_com As COMException
            'windows资源管理器不可用，直接启动本任务的windows资源管理器进程
            Process.Start("Explorer", ToExplorerParameter(parentFolderOrFile))
        Catch
            'do nothing
        Finally
            ' Releases the folder PIDL on every path, including when no PIDL was created and it is
            ' still IntPtr.Zero.
            Marshal.FreeCoTaskMem(folder)
        End Try
    End Sub

End Class

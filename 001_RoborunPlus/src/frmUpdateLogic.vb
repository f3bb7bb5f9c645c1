' Runs an external logic-update utility against a file the user picks, showing the utility's
' output live in a log box. The utility path and argument template come from settings, with
' placeholders filled in by btnProgram_Click. That handler stores the results in fields and then
' starts the BackgroundWorker. DoWork launches the process and routes each output line through
' ReportProgress to the UI thread. IsRunning is shared between the worker thread and the Cancel
' button, which cancels a run while one is active and closes the form otherwise.
Imports System.Threading
Imports System.IO

Public Class frmUpdateLogic
    Private _roborunForm As Roborun = Nothing

    Public Property RoborunForm() As Roborun
        Get
            Return Me._roborunForm
        End Get
        Set(ByVal value As Roborun)
            Me._roborunForm = value
        End Set
    End Property

    ''' <summary>
    ''' Written on the worker thread and read on the UI thread, so both accessors take the lock.
    ''' </summary>
    Private _isRunning As Boolean = False
    Private _isRunningLock As New Object()

    Public Property IsRunning() As Boolean
        Get
            SyncLock Me._isRunningLock
                Return Me._isRunning
            End SyncLock
        End Get
        Set(ByVal value As Boolean)
            SyncLock Me._isRunningLock
                Me._isRunning = value
            End SyncLock
        End Set
    End Property

    ''' <summary>
    ''' SelectFile rejects any chosen file whose name does not start with this prefix, ignoring
    ''' case.
    ''' </summary>
    Private _filePrefix As String = ""

    Public Property FilePrefix() As String
        Get
            Return Me._filePrefix
        End Get
        Set(ByVal value As String)
            Me._filePrefix = value
        End Set
    End Property

    ''' <summary>
    ''' Shown by SelectFile when the prefix check fails.
    ''' </summary>
    Private _errorMessage As String = ""

    Public Property ErrorMessage() As String
        Get
            Return Me._errorMessage
        End Get
        Set(ByVal value As String)
            Me._errorMessage = value
        End Set
    End Property

    ''' <summary>
    ''' Set by btnProgram_Click on the UI thread before RunWorkerAsync and read afterwards by
    ''' worker_DoWork.
    ''' </summary>
    Private utilityPath As String = ""
    Private utilityArgs As String = ""


    Private _devicePortName As String

    Public Property DevicePortName() As String
        Get
            Return Me._devicePortName
        End Get
        Set(ByVal value As String)
            Me._devicePortName = value
        End Set
    End Property

    ''' <summary>
    ''' Substituted for %Num% in the argument template.
    ''' </summary>
    Private _num As Integer = 1

    Public Property Num() As Integer
        Get
            Return Me._num
        End Get
        Set(ByVal value As Integer)
            Me._num = value
        End Set
    End Property

    Private Sub frmUpdateLogic_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' Returns True only for a confirmed file that passes the prefix check. A rejected file clears
    ''' the path box, while a cancelled dialog leaves it unchanged.
    ''' </summary>
    Private Function SelectFile() As Boolean
        If dlgSelectFile.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim selectfileinfo As New FileInfo(dlgSelectFile.FileName)

            If Not selectfileinfo.Name.StartsWith(Me.FilePrefix, System.StringComparison.OrdinalIgnoreCase) Then
                txtFilePath.Text = ""
                txtFilePath.Refresh()
                MsgBox(Me.ErrorMessage)
                Return False
            Else
                txtFilePath.Text = dlgSelectFile.FileName
                txtFilePath.Refresh()
                Return True
            End If
        End If
        Return False
    End Function

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        If Me.SelectFile() Then
            Me.txtFilePath.Focus()
            Me.txtFilePath.SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' When controls are disabled during a run, btnCancel reads "Cancel" and stops the utility;
    ''' otherwise it reads "Close".
    ''' </summary>
    Private Sub EnableControls(ByVal enabled As Boolean)
        grpLogicFile.Enabled = enabled
        btnProgram.Enabled = enabled
        If enabled Then
            btnCancel.Text = "Close"
        Else
            btnCancel.Text = "Cancel"
        End If
    End Sub

    Private Sub btnProgram_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProgram.Click
        Dim appFileInfo As New FileInfo(System.Windows.Forms.Application.ExecutablePath)

        ' %ApplicationPath% becomes the folder of the running executable.
        utilityPath = My.Settings.LogicUtilityPath.Replace("%ApplicationPath%", appFileInfo.DirectoryName)
        If Not File.Exists(utilityPath) Then
            MsgBox("The utility not found:" & vbCrLf & utilityPath)
            Exit Sub
        End If

        ' The dialog opens only when the box is empty; a path already in the box is used as is,
        ' without the prefix check.
        If String.IsNullOrEmpty(txtFilePath.Text.Trim()) AndAlso Not SelectFile() Then Exit Sub
        If MsgBox("This operation can't be undone. Do you wish to continue?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub

        ' "COM4" gives "4"; a name without "COM" (such as /dev/ttyUSB0) is passed whole.
        Dim portStr As String = DevicePortName
        If portStr.StartsWith("COM") Then portStr = portStr.Substring(3)
        utilityArgs = My.Settings.LogicUtilityArgs.Replace("%Port%", portStr)
        utilityArgs = utilityArgs.Replace("%Num%", Num.ToString())
        utilityArgs = utilityArgs.Replace("%File%", txtFilePath.Text)

        Me.txtLog.Clear()
        ' Disabling btnProgram before starting keeps a second click from calling RunWorkerAsync
        ' while the worker is busy.
        Me.EnableControls(False)

        Me.worker.RunWorkerAsync()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If IsRunning Then
            If MsgBox("Are you sure to cancel the update process?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                Exit Sub
            End If

            btnCancel.Enabled = False
            Me.worker.CancelAsync()
            ' ProgressChanged and RunWorkerCompleted are posted to this UI thread, and IsBusy
            ' clears only once the completion runs. Without pumping messages here, this loop would
            ' never end.
            While Me.worker.IsBusy
                Application.DoEvents()
            End While
            btnCancel.Enabled = True
        Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Moving the caret to the end before ScrollToCaret keeps the newest output in view.
    ''' </summary>
    Private Sub UpdateToLog(ByVal [text] As String)
        Me.txtLog.AppendText([text])
        Me.txtLog.[Select](Me.txtLog.TextLength, 0)
        Me.txtLog.ScrollToCaret()
    End Sub

    ''' <summary>
    ''' txtLog must not be touched off the UI thread; ReportProgress carries the message there for
    ''' worker_ProgressChanged. Every call passes 0, so the percent is never used.
    ''' </summary>
    Private Sub ReportLog(ByVal percent As Integer, ByVal message As String)
        worker.ReportProgress(percent, message)
    End Sub

    Private WithEvents myProcess As New Process()

    Private Sub worker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles worker.DoWork
        Me.IsRunning = True
        ReportLog(0, "Starting " + utilityPath + " " + utilityArgs + vbCrLf)

        myProcess = New Process()
        myProcess.StartInfo.FileName = utilityPath
        myProcess.StartInfo.Arguments = utilityArgs
        myProcess.StartInfo.UseShellExecute = False
        myProcess.StartInfo.CreateNoWindow = True
        ' Redirecting output requires UseShellExecute to be False.
        myProcess.StartInfo.RedirectStandardOutput = True

        ' A fresh Process is created each run, so the handler is attached once per object.
        AddHandler myProcess.OutputDataReceived, AddressOf DisplayLog

        myProcess.Start()
        System.Threading.Thread.Sleep(20)

        ' This must follow Start; from here on, each output line raises DisplayLog on a
        ' thread-pool thread.
        myProcess.BeginOutputReadLine() 'starts the collection of all output

        ' CancelAsync only sets CancellationPending, so this 50 ms poll is what notices a cancel
        ' request.
        Do Until myProcess.HasExited
            If worker.CancellationPending Then
                myProcess.Kill()
                ReportLog(0, vbCrLf & "Utility terminated by user." & vbCrLf)
                myProcess.Close()
                ' Setting e.Cancel makes RunWorkerCompleted see e.Cancelled as True.
                e.Cancel = True
                Exit Sub
            End If
            System.Threading.Thread.Sleep(50)
        Loop

        ' WaitForExit also waits for the last lines of output.
        myProcess.WaitForExit()
        Dim exitCode As Integer = myProcess.ExitCode
        myProcess.Close()
        ' The worker passes this exception to RunWorkerCompleted as e.Error. For example, exit
        ' code 3 shows "Error occured:" followed by "The utility failed (exit code 3)."
        If exitCode <> 0 Then Throw New Exception("The utility failed (exit code " & exitCode & ").")

        System.Threading.Thread.Sleep(100)
    End Sub

    Private Sub DisplayLog(ByVal sender As System.Object, ByVal e As System.Diagnostics.DataReceivedEventArgs)
        ' Data is Nothing at the end of the stream, and blank lines are dropped as well.
        If Not String.IsNullOrEmpty(e.Data) Then
            ReportLog(0, e.Data + vbCrLf)
        End If
    End Sub

    Private Sub worker_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles worker.ProgressChanged
        If (TypeOf e.UserState Is String) Then
            Me.UpdateToLog(e.UserState.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after success, cancel or exception. It restores the idle state even
    ''' when Process.Start itself threw.
    ''' </summary>
    Private Sub worker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles worker.RunWorkerCompleted
        Me.EnableControls(True)
        If e.Cancelled Then
            MsgBox("Logic update was canceled.")
        ElseIf e.Error IsNot Nothing Then
            MsgBox("Error occured: " & vbCrLf & e.Error.Message)
        End If
        Me.IsRunning = False
        btnCancel.Enabled = True
    End Sub
End Class

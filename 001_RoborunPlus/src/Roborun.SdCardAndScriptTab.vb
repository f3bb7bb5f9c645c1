' Runs the SD card file commands (list, read, delete, erase, save to disk), shows script variable
' values as hints in the syntax editor, and fills the serial port list. Every SD card operation
' uses the same steps on a ProcessingDialog worker. It detaches the form's general
' device_DeviceCommand handler and sets SuspendDiscovery. It attaches a private lambda that
' collects reply lines until a "+" or "-" end marker, sends the command, and polls every 100 ms
' until the marker comes or the data stops growing. A Finally block restores the general handler
' and discovery whether the worker succeeds or throws. Results and error text go back to the UI
' thread through e.Result and the fields deletingErrorText and savingErrorText.
Imports System.IO
Imports System.Threading

Imports Evrelio.MicroBasic
Imports Evrelio.MicroBasic.Compiler.Common

Imports RoborunPlus.DeviceHelpers
Imports RoborunPlus.TreeDesigner

Partial Public Class Roborun
    Inherits System.Windows.Forms.Form
    Implements TreeHelpers.Controls.IRangeEditorSupport

    Private Sub chkShowControlCharacters_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowControlCharacters.CheckedChanged
        ' The log viewer redraws its existing text according to this flag, so toggling affects
        ' what is already displayed as well as new lines.
        LogViewer1.DisplayControlCharacters = chkShowControlCharacters.Checked
    End Sub


#Region " SD Card Methods "

    ''' <summary>
    ''' Device time is whole seconds counted from 2000-01-01 00:00 with no time zone adjustment. For
    ''' example, 2000-01-02 00:00 gives 86400. TotalSeconds is a Double, so the implicit narrowing
    ''' on return rounds away fractions, and dates past the Integer range cannot be represented.
    ''' </summary>
    Protected Function ConvertToDeviceTime(ByVal time As DateTime) As Integer
        Return (time - New DateTime(2000, 1, 1)).TotalSeconds
    End Function

    ''' <summary>
    ''' Inverse of ConvertToDeviceTime: 86400 gives 2000-01-02 00:00 as an unspecified-kind
    ''' DateTime.
    ''' </summary>
    Protected Function ConvertFromDeviceTime(ByVal time As Integer) As DateTime
        Return (New DateTime(2000, 1, 1)).AddSeconds(time)
    End Function

    Private Sub btnGetTime_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGetTime.Click
        ' Only sends the query; the reply arrives later through the device's command events rather
        ' than being read here.
        device.SendCommand("?TM")
        txtTime.Focus()
    End Sub

    Private Sub btnSetTime_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSetTime.Click
        ' Sends the local clock, not UTC, so the device ends up holding local wall time in its
        ' seconds-since-2000 format.
        device.SendCommand("%STIME " & ConvertToDeviceTime(DateTime.Now))
        txtTime.Text = "TIME SET"
        txtTime.Focus()
    End Sub

    ''' <summary>
    ''' Clears the viewer before listing, so a failed listing leaves it empty rather than showing
    ''' stale names.
    ''' </summary>
    Private Sub QuerySDCardFiles()
        fileViewer.Clear()
        Dim task As New ProcessingDialog(True, False)
        AddHandler task.TaskPerforming, AddressOf listingFilesTask_TaskPerforming
        ' The command string is passed as the worker argument, and any dialog result other than
        ' Abort is treated as success with a List(Of String) in WorkerResult.
        Select Case task.PerformTask(Me, "%sdir", "Listing files...", "SD Card")
            Case Windows.Forms.DialogResult.Abort
                MsgBox("An error occurred while trying to list SD Card files." & vbCrLf & _
                    task.WorkerError.Message)
            Case Else
                fileViewer.SetFiles(CType(task.WorkerResult, List(Of String)))
        End Select

    End Sub
    ''' <summary>
    ''' Worker for QuerySDCardFiles; e.Argument is the directory command. Each reply line becomes
    ''' one entry in the returned list until the device sends a line starting with "+" (done) or "-"
    ''' (failed).
    ''' </summary>
    Private Sub listingFilesTask_TaskPerforming(ByVal task As TreeDesigner.BackgroundTask, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim dirCommand As String = e.Argument
        Dim files As New List(Of String)
        Dim fileListingComplete As String = ""
        Dim handler As DeviceCommandHandler = Nothing
        ' Any line that merely starts with "+" or "-" ends the listing, so names beginning with
        ' those characters would be read as end markers. Lines echoing the command itself are
        ' dropped so the echo is not counted as a file.
        handler = Sub(sender As Object, ev As DeviceCommandEventArgs)

                      If ev.Data.StartsWith("+") Or ev.Data.StartsWith("-") Then
                          fileListingComplete = ev.Data.Substring(0, 1)
                          ' Detaching inside the handler stops further lines from being added once
                          ' the marker arrives; the Finally block detaches again, which is
                          ' harmless if the handler is already gone.
                          RemoveHandler device.DeviceCommand, handler
                      Else
                          If ev.Data.StartsWith(dirCommand, StringComparison.CurrentCultureIgnoreCase) Then
                              Return
                          End If
                          files.Add(ev.Data)
                          task.SetDetails(String.Format("{0} file(s) found.", files.Count))
                      End If
                  End Sub

        Try
            ' Keeps the general handler from also consuming these reply lines while the listing is
            ' in progress.
            RemoveHandler device.DeviceCommand, AddressOf device_DeviceCommand

            device.SuspendDiscovery = True
            ' Short pause after suspending discovery before the command is sent.
            Thread.Sleep(100)
            AddHandler device.DeviceCommand, handler
            device.SendCommand(dirCommand)

            Dim previousFileListCount = 0
            Dim noChangeInFileListCount As Integer = 0
            ' The loop ends only when the marker arrives or the idle counter trips. Because the
            ' counter resets whenever new names appear, a long listing keeps going as long as
            ' lines keep arriving.
            Do Until fileListingComplete <> String.Empty
                If previousFileListCount = files.Count Then
                    noChangeInFileListCount += 1   'Keep Tracks of many times there have bene no changes.
                Else
                    noChangeInFileListCount = 0
                End If
                ' Trips on the 21st consecutive poll without a new name, about 2 seconds of
                ' silence at 100 ms per poll. The exception surfaces as the dialog's Abort result
                ' with this message.
                If noChangeInFileListCount > 20 Then
                    'No Response
                    Throw New Exception("Time out occurred while trying file listing.")
                End If
                Thread.Sleep(100)
                previousFileListCount = files.Count
            Loop

            If fileListingComplete = "-" Then
                Throw New Exception("File listing command failed.")
            End If

        Finally
            RemoveHandler device.DeviceCommand, handler
            AddHandler device.DeviceCommand, AddressOf device_DeviceCommand
            device.SuspendDiscovery = False
        End Try

        e.Result = files
    End Sub

    Private Sub fileViewer_FileListRequest(ByVal sender As Object, ByVal e As TreeDesigner.RequestEventArgs(Of System.Collections.Generic.List(Of String))) Handles fileViewer.FileListRequest
        QuerySDCardFiles()
    End Sub

    ''' <summary>
    ''' The request's Data carries the file name in and the file contents out. IsSucceeded is set
    ''' only on the non-Abort path, so a failed read leaves it unset.
    ''' </summary>
    Private Sub fileViewer_FileRequest(ByVal sender As Object, ByVal e As TreeDesigner.RequestEventArgs(Of String)) Handles fileViewer.FileRequest
        Dim task As New ProcessingDialog(True, False)
        AddHandler task.TaskPerforming, AddressOf readingFileTask_TaskPerforming
        Select Case task.PerformTask(Me, e.Data, String.Format("Reading '{0}'...", fileViewer.FormatFileName(e.Data)), "SD Card")
            Case Windows.Forms.DialogResult.Abort
                MsgBox("An error occurred while reading file." & vbCrLf & _
                    task.WorkerError.Message)
            Case Else
                e.Data = CStr(task.WorkerResult)
                e.IsSucceeded = True
        End Select
    End Sub

    ''' <summary>
    ''' Shared by the read and save workers to guard the StringBuilder that the reply handler
    ''' appends to while the polling loop reads its length.
    ''' </summary>
    Private readingFileTaskLock As New Object
    ''' <summary>
    ''' Worker that reads one file with the quoted-name read command and returns its lines joined
    ''' with line breaks as one string.
    ''' </summary>
    Private Sub readingFileTask_TaskPerforming(ByVal task As TreeDesigner.BackgroundTask, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim readCommand = String.Format("%sread ""{0}""", e.Argument)
        Dim contents As New Text.StringBuilder
        Dim fileReadingComplete As String = ""
        Dim handler As DeviceCommandHandler = Nothing
        handler = Sub(sender As Object, ev As DeviceCommandEventArgs)
                      ' Unlike the listing handler, this one needs the whole trimmed line to be
                      ' exactly "+" or "-". File lines that only begin with those characters are
                      ' therefore kept as content.
                      If ev.Data.Trim = "+" Or ev.Data.Trim = "-" Then
                          fileReadingComplete = ev.Data.Substring(0, 1)
                          RemoveHandler device.DeviceCommand, handler
                      Else
                          If ev.Data.StartsWith(readCommand, StringComparison.CurrentCultureIgnoreCase) Then
                              Return
                          End If
                          ' The handler and the polling loop can run on different threads, so both
                          ' touch the builder under the same lock.
                          SyncLock readingFileTaskLock
                              contents.AppendLine(ev.Data)
                          End SyncLock
                      End If
                  End Sub

        Try
            RemoveHandler device.DeviceCommand, AddressOf device_DeviceCommand
            device.SuspendDiscovery = True
            Thread.Sleep(100)
            AddHandler device.DeviceCommand, handler
            device.SendCommand(readCommand)

            Dim previousReadLength = 0
            Dim noChangeCount As Integer = 0
            ' The progress text is updated before the completion check so the final character
            ' count is shown. Idle detection uses the character count instead of a line count.
            Do
                Dim readLength As Integer = previousReadLength
                SyncLock readingFileTaskLock
                    readLength = contents.Length
                End SyncLock
                task.SetDetails(String.Format("{0:#,###,###,###,###} character(s) read.", readLength))
                If fileReadingComplete <> String.Empty Then
                    Exit Do
                End If
                If previousReadLength = readLength Then
                    noChangeCount += 1
                Else
                    noChangeCount = 0
                End If
                ' As with listing, about 2 seconds without growth aborts the read; a steadily
                ' streaming large file never times out.
                If noChangeCount > 20 Then
                    'No Response
                    Throw New Exception("Time out occurred while reading file.")
                End If
                Thread.Sleep(100)
                previousReadLength = readLength
            Loop
            If fileReadingComplete = "-" Then
                Throw New Exception("File reading command failed.")
            End If
        Finally
            RemoveHandler device.DeviceCommand, handler
            AddHandler device.DeviceCommand, AddressOf device_DeviceCommand
            device.SuspendDiscovery = False
        End Try

        e.Result = contents.ToString
    End Sub

    Private Sub fileViewer_FileDeleteRequest(ByVal sender As Object, ByVal e As RoborunPlus.TreeDesigner.RequestEventArgs(Of System.Collections.Generic.List(Of String))) Handles fileViewer.FileDeleteRequest
        ' A "No" answer returns before any command is sent; the default button here is Yes.
        Dim msg As String = String.Format("Are you sure you want to delete those {0} files?", e.Data.Count)
        Dim res = MessageBox.Show(Me, msg, "SD Card", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        If res <> Windows.Forms.DialogResult.Yes Then
            Return
        End If
        Dim task As New ProcessingDialog(True, False)
        AddHandler task.TaskPerforming, AddressOf deletingTask_TaskPerforming
        Dim filesToDelete = e.Data
        ' Cleared on the UI thread before the worker starts so a message from an earlier run is
        ' not shown again.
        deletingErrorText = ""
        Select Case task.PerformTask(Me, e.Data, "Deleting Files...", "SD Card")
            Case Windows.Forms.DialogResult.Abort
                MsgBox("An error occurred while trying to delete SD Card files." & vbCrLf & _
                    task.WorkerError.Message)
            Case Else
                ' Only files the worker confirmed are removed from the viewer. For example, if 5
                ' are selected and 4 are deleted, the viewer drops 4 and the message reports 1
                ' failure with its reason.
                Dim filesDeleted = CType(task.WorkerResult, List(Of String))
                fileViewer.RemoveFiles(filesDeleted)
                If filesToDelete.Count > filesDeleted.Count Then
                    MsgBox(String.Format("Failed to delete the following {0} file(s):{1}{2}", filesToDelete.Count - filesDeleted.Count, Environment.NewLine, deletingErrorText))
                End If

        End Select

    End Sub
    ''' <summary>
    ''' Written by the delete worker, read by the UI after PerformTask returns; it holds one "-
    ''' name: reason" line per failed file.
    ''' </summary>
    Private deletingErrorText As String
    ''' <summary>
    ''' Deletes files one at a time, recording each failure instead of stopping. The returned list
    ''' holds only the files the device confirmed with "+".
    ''' </summary>
    Private Sub deletingTask_TaskPerforming(ByVal task As TreeDesigner.BackgroundTask, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim filesToDelete = CType(e.Argument, List(Of String))
        Dim filesDeleted As New List(Of String)
        Dim errors As New Text.StringBuilder
        Dim handler As DeviceCommandHandler = Nothing
        Dim commandEcho As String = "%%%%%%%"
        Dim endMarker As String = ""

        deletingErrorText = ""
        task.SetProgressStyle(Windows.Forms.ProgressBarStyle.Continuous)
        ' Progress is counted in files, advancing by one after each file whether it succeeded or
        ' not.
        task.SetProgress(0, filesToDelete.Count)

        ' This handler stays attached across all files. endMarker is reset before each command so a
        ' marker from one file does not finish the next.
        handler = Sub(sender As Object, ev As DeviceCommandEventArgs)
                      ' This handler only watches for the marker and ignores every other line,
                      ' since a delete returns no data.
                      If ev.Data.StartsWith("+") Or ev.Data.StartsWith("-") Then
                          endMarker = ev.Data.Substring(0, 1)
                      Else
                          If ev.Data.StartsWith(commandEcho, StringComparison.CurrentCultureIgnoreCase) Then
                              Return
                          End If
                      End If
                  End Sub

        Try
            RemoveHandler device.DeviceCommand, AddressOf device_DeviceCommand
            device.SuspendDiscovery = True
            Thread.Sleep(100)
            AddHandler device.DeviceCommand, handler

            For index As Integer = 0 To filesToDelete.Count - 1
                endMarker = ""
                Dim file = filesToDelete(index)
                task.SetDetails(String.Format("Deleting {0}...", fileViewer.FormatFileName(file)))
                commandEcho = String.Format("%sdel ""{0}""", file)
                device.SendCommand(commandEcho)
                Dim wait = 0
                Dim errorText As String = ""
                ' Waits a fixed 20 polls, about 2 seconds, per file regardless of activity. A
                ' timeout is recorded as this file's error and the loop moves to the next file.
                Do While endMarker = String.Empty
                    wait += 1
                    If wait > 20 Then
                        errorText = "Time out occurred while deleting file."
                        Exit Do
                    End If
                    Thread.Sleep(100)
                Loop
                ' A "-" marker overrides any timeout text, since the device reported the failure
                ' explicitly.
                If endMarker = "-" Then
                    errorText = "Deleting file command failed."
                End If

                If Not String.IsNullOrEmpty(errorText) Then
                    errors.AppendLine(String.Format("- {0}: {1}", fileViewer.FormatFileName(file), errorText))
                Else
                    filesDeleted.Add(file)
                End If
                task.SetProgress(index + 1, filesToDelete.Count)
            Next
        Finally
            RemoveHandler device.DeviceCommand, handler
            AddHandler device.DeviceCommand, AddressOf device_DeviceCommand
            device.SuspendDiscovery = False
        End Try
        ' Set after the Finally block, so if the loop throws, the error text is not published and
        ' the dialog reports Abort instead.
        deletingErrorText = errors.ToString
        e.Result = filesDeleted
    End Sub

    Private Sub fileViewer_EraseSDCardRequest(ByVal sender As Object, ByVal e As RoborunPlus.TreeDesigner.RequestEventArgs) Handles fileViewer.EraseSDCardRequest
        Dim msg = "WARNING: This will erase all log files from the SDCard." & vbCrLf & _
                                 "This operation cannot be undone. " & vbCrLf & _
                                 "Do you wish to continue?"
        ' Defaults to No (Button2), unlike the delete prompt, so pressing Enter does not erase the
        ' card.
        Dim res = MessageBox.Show(Me, msg, "SD Card", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
        If res <> Windows.Forms.DialogResult.Yes Then
            Return
        End If
        Dim task As New ProcessingDialog(True, False)
        AddHandler task.TaskPerforming, AddressOf sderaseTask_TaskPerforming
        ' The full erase command, including its numeric argument, is passed as the worker argument
        ' and sent unchanged.
        Select Case task.PerformTask(Me, "%seraz 321654987", "Erasing SD Card...", "SD Card")
            Case Windows.Forms.DialogResult.Abort
                MsgBox("An error occurred while trying to erase SD Card." & vbCrLf & _
                    task.WorkerError.Message)
            Case Else
                ' After a successful erase the viewer is simply cleared; no new listing is
                ' requested.
                fileViewer.Clear()
        End Select

    End Sub

    ''' <summary>
    ''' Worker for the erase command. It returns no result and signals failure only by throwing.
    ''' </summary>
    Private Sub sderaseTask_TaskPerforming(ByVal task As TreeDesigner.BackgroundTask, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim command As String = e.Argument
        Dim endMarker As String = ""
        Dim handler As DeviceCommandHandler = Nothing
        task.SetDetails("Erasing SD Card may take several seconds, please wait.")
        handler = Sub(sender As Object, ev As DeviceCommandEventArgs)

                      If ev.Data.StartsWith("+") Or ev.Data.StartsWith("-") Then
                          endMarker = ev.Data.Substring(0, 1)
                          RemoveHandler device.DeviceCommand, handler
                      Else
                          If ev.Data.StartsWith(command, StringComparison.CurrentCultureIgnoreCase) Then
                              Return
                          End If
                      End If
                  End Sub

        Try
            RemoveHandler device.DeviceCommand, AddressOf device_DeviceCommand

            device.SuspendDiscovery = True
            Thread.Sleep(100)
            AddHandler device.DeviceCommand, handler
            device.SendCommand(command)

            Dim wait = 0
            Do Until endMarker <> String.Empty
                wait += 1
                ' Allows 100 polls, about 10 seconds, because erasing takes longer than other
                ' commands. There is no data to watch, so the limit is fixed and not reset by
                ' activity.
                If wait > 100 Then
                    Throw New Exception("Time out occurred while trying to erase SD Card.")
                End If
                Thread.Sleep(100)
            Loop

            If endMarker = "-" Then
                Throw New Exception("Erasing SD Card command faild.")
            End If

        Finally
            RemoveHandler device.DeviceCommand, handler
            AddHandler device.DeviceCommand, AddressOf device_DeviceCommand
            device.SuspendDiscovery = False
        End Try

    End Sub

    ''' <summary>
    ''' The request list holds the target folder as its first entry, followed by the device file
    ''' names to save.
    ''' </summary>
    Private Sub fileViewer_FilesSaveRequest(ByVal sender As Object, ByVal e As RoborunPlus.TreeDesigner.RequestEventArgs(Of System.Collections.Generic.List(Of String))) Handles fileViewer.FilesSaveRequest
        Dim task As New ProcessingDialog(True, False)
        AddHandler task.TaskPerforming, AddressOf savingTask_TaskPerforming
        Dim filesToSave = e.Data
        savingErrorText = ""
        Select Case task.PerformTask(Me, e.Data, "Saving Files...", "SD Card")
            Case Windows.Forms.DialogResult.Abort
                MsgBox("An error occurred while saving files." & vbCrLf & _
                    task.WorkerError.Message)
            Case Else
                Dim filesSaved = CType(task.WorkerResult, List(Of String))
                ' The extra 1 accounts for the folder entry. For example, a folder plus 4 files
                ' gives 5 entries; if 3 are saved, 5 > 4 and 1 failure is reported.
                If filesToSave.Count > (filesSaved.Count + 1) Then
                    MsgBox(String.Format("Failed to save the following {0} files:{1}{2}", filesToSave.Count - (filesSaved.Count + 1), Environment.NewLine, savingErrorText))
                End If

        End Select

    End Sub
    ''' <summary>
    ''' Written by the save worker after its loop and read by the UI once PerformTask returns, one
    ''' "- name: reason" line per failed file.
    ''' </summary>
    Private savingErrorText As String
    ''' <summary>
    ''' Reads each file from the device and writes it into the folder given as the first list entry.
    ''' Failures are recorded per file, and the loop goes on to the next one.
    ''' </summary>
    Private Sub savingTask_TaskPerforming(ByVal task As TreeDesigner.BackgroundTask, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim filesToSave = CType(e.Argument, List(Of String))
        Dim filesSaved As New List(Of String)
        Dim errors As New System.Text.StringBuilder
        Dim handler As DeviceCommandHandler = Nothing
        Dim filecontent As New Text.StringBuilder
        Dim commandEcho As String = "%%%%%%%"
        Dim endMarker As String = ""
        ' Entry 0 is the destination folder, so the file loop below starts at index 1.
        Dim saveFolder As String = filesToSave(0)

        savingErrorText = ""
        task.SetProgressStyle(Windows.Forms.ProgressBarStyle.Continuous)
        ' The maximum is Count - 1 because the folder entry is not a file; progress then runs from
        ' 0 up to the number of files.
        task.SetProgress(0, filesToSave.Count - 1)

        handler = Sub(sender As Object, ev As DeviceCommandEventArgs)
                      ' Matches the marker only as the entire, untrimmed line; every other
                      ' non-echo line is appended as file content.
                      If ev.Data = "+" Or ev.Data = "-" Then
                          endMarker = ev.Data.Substring(0, 1)
                      Else
                          If ev.Data.StartsWith(commandEcho, StringComparison.CurrentCultureIgnoreCase) Then
                              Return
                          End If
                          ' Reuses the read worker's lock object to guard the builder shared with
                          ' the polling loop below.
                          SyncLock readingFileTaskLock
                              filecontent.AppendLine(ev.Data)
                          End SyncLock
                      End If
                  End Sub

        Try
            RemoveHandler device.DeviceCommand, AddressOf device_DeviceCommand

            device.SuspendDiscovery = True
            Thread.Sleep(100)
            AddHandler device.DeviceCommand, handler
            For index As Integer = 1 To filesToSave.Count - 1
                endMarker = ""
                Dim filename = filesToSave(index)

                Dim fileDisplayName As String = fileViewer.FormatFileName(filename)
                ' The same capture applies here: the handler compares against whatever
                ' commandEcho holds now, so the echo of this file's command is skipped.
                commandEcho = String.Format("%sread ""{0}""", filename)
                ' A new builder per file. The handler reads the captured variable, so it appends
                ' to this builder and not to the previous file's contents.
                filecontent = New Text.StringBuilder
                device.SendCommand(commandEcho)
                Dim previousReadLength = 0
                Dim noChangeCount As Integer = 0
                Dim errorText As String = ""
                Do
                    Dim readlength As Integer = previousReadLength
                    SyncLock readingFileTaskLock
                        readlength = filecontent.Length
                    End SyncLock
                    task.SetDetails(String.Format("Saving {1}...{0}{2:#,###,###,###,###} character(s) read.", Environment.NewLine, fileDisplayName, readlength))
                    If endMarker <> String.Empty Then
                        Exit Do
                    End If
                    If previousReadLength = readlength Then
                        noChangeCount += 1
                    Else
                        noChangeCount = 0
                    End If
                    ' About 2 seconds without new characters ends this file with a timeout error,
                    ' and the loop moves on to the next file.
                    If noChangeCount > 20 Then
                        'Non Response
                        errorText = "Time out occurred while saving file."
                        Exit Do
                    End If
                    Thread.Sleep(100)
                    previousReadLength = readlength
                Loop
                If endMarker = "-" Then
                    errorText = "Saving file command failed."
                End If
                If Not String.IsNullOrEmpty(errorText) Then
                    errors.AppendLine(String.Format("- {0}: {1}", fileDisplayName, errorText))
                Else
                    Try
                        ' The local file is named after the viewer's display name with ":"
                        ' replaced by "-", because Windows file names cannot contain colons.
                        Dim savePath As String = Path.Combine(saveFolder, fileDisplayName.Replace(":", "-"))
                        System.IO.File.WriteAllText(savePath, filecontent.ToString)
                        filesSaved.Add(filename)
                    Catch ex As Exception
                        errors.AppendLine(String.Format("- {0}: {1}", fileDisplayName, ex.Message))
                    End Try
                End If
                ' Uses the loop index directly because files start at index 1, so the last file
                ' reaches the maximum of Count - 1.
                task.SetProgress(index, filesToSave.Count - 1)
            Next

        Finally
            RemoveHandler device.DeviceCommand, handler
            AddHandler device.DeviceCommand, AddressOf device_DeviceCommand
            device.SuspendDiscovery = False
        End Try
        savingErrorText = errors.ToString
        e.Result = filesSaved
    End Sub

#End Region

#Region " Syntax Tab Handlers "

    ''' <summary>
    ''' Asks the device for a script variable's value so it can be shown as a hint. The reply is
    ''' handled later in HandleScriptTabCommands, which matches it against lastVariableRequestArgs.
    ''' </summary>
    Private Sub syntaxEditor_VariableRequest(ByVal sender As Object, ByVal e As Evrelio.MicroBasic.VariableRequestEventArgs) Handles syntaxEditor.VariableRequest

        Dim command As String = "?MBV"

        ' Byte variables use a different query command; every other variable type uses ?MBV.
        If e.Variable.Type = CompilerVariableType.VarByte Then
            command = "?MBB"
        End If

        ' At most 6 elements are requested. A 10-element array sends "address 6", and the hint
        ' then ends with ", ...".
        Dim readLength = Math.Min(e.Variable.Length, 6)

        lastVariableRequestArgs = e
        device.SendCommand(String.Format("{0} {1} {2}", command, e.Variable.Address, readLength))

    End Sub

    ''' <summary>
    ''' Only the most recent request is kept, so a reply is always paired with the latest hover even
    ''' if an earlier query is still outstanding.
    ''' </summary>
    Private lastVariableRequestArgs As VariableRequestEventArgs

    ''' <summary>
    ''' Returns False when the syntax tab is not shown, leaving the reply to other handling. For MBV
    ''' and MBB replies it returns True even when nothing is displayed. Other commands fall out of
    ''' the Select and return False, the function's default value.
    ''' </summary>
    Private Function HandleScriptTabCommands(ByVal e As DeviceHelpers.DeviceCommandEventArgs) As Boolean

        If tabMain.SelectedTab IsNot tpSyntax Then
            Return False
        End If

        Dim values As New List(Of Integer?)
        Dim delim As String = ":"

        Select Case e.CommandText.ToUpper
            Case "MBV", "MBB"
                If lastVariableRequestArgs Is Nothing Then
                    Return True
                End If
                If lastVariableRequestArgs.Variable.Length = 0 Then
                    Return True
                End If

                ' The reply arguments are colon-separated integers, such as "12:0:7".
                values = TreeHelpers.TreeHelper.SplitIntegerArgs(e.CommandArguments, delim)
                If values.Count = 0 Then
                    Return True
                End If

                ' The hint starts with the variable's name and type, plus the declared length for
                ' arrays.
                Dim varName As String = String.Format("{0} {1}", lastVariableRequestArgs.Variable.Name, lastVariableRequestArgs.Variable.Type)

                If lastVariableRequestArgs.Variable.Length = 1 Then
                    varName &= " = "
                Else
                    varName &= String.Format(" [{0}] = ", lastVariableRequestArgs.Variable.Length)
                End If

                Dim value = ""
                Dim pos As Integer = 0
                ' Stops at the shorter of the declared length and the number of values received.
                Do While pos < lastVariableRequestArgs.Variable.Length AndAlso pos < values.Count

                    If value <> "" Then
                        value &= ", "
                    End If

                    If lastVariableRequestArgs.Variable.Type = CompilerVariableType.VarByte Then
                        ' Byte values are shown as booleans, with zero as False and any other
                        ' value as True.
                        value &= Convert.ToBoolean(values(pos)).ToString
                    Else
                        value &= values(pos).ToString
                    End If

                    pos += 1
                Loop

                ' Marks the value as cut short when fewer values came back than the variable
                ' holds. For example, a 3-element byte variable answered with "1:0" shows as
                ' "[True, False, ...]".
                If pos < lastVariableRequestArgs.Variable.Length Then
                    value &= ", ..."
                End If

                If lastVariableRequestArgs.Variable.Length > 1 Then
                    value = "[" & value & "]"
                End If

                syntaxEditor.ShowHint(lastVariableRequestArgs, varName & value)

                Return True

        End Select


    End Function

#End Region

#Region " Toolbar Handlers "

    ''' <summary>
    ''' Rebuilds the port list each time it opens, with "Auto" first and the previous selection
    ''' restored afterward.
    ''' </summary>
    Private Sub ddlComPort_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddlComPort.DropDown
        Dim selectedItem As Object = ddlComPort.SelectedItem
        Dim portsTmp As New SortedList(Of String, String)
        For Each port In DeviceHelper.SerialPortNames
            ' Names of four characters or fewer get a "_" sort key. Single-digit ports such as
            ' COM3 therefore sort as one group, and COM12 does not fall between COM1 and COM2.
            If port.Length > 4 Then
                portsTmp.Add(port, port)
            Else
                portsTmp.Add("_" & port, port)
            End If
        Next
        ddlComPort.Items.Clear()
        ddlComPort.Items.Add("Auto")
        For Each port In portsTmp.Keys
            ddlComPort.Items.Add(portsTmp(port))
        Next
        ddlComPort.SelectedItem = selectedItem
    End Sub

    Private Sub ddlComPort_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlComPort.SelectionChangeCommitted
        ' The selected text, including "Auto", is passed to SetPort as is.
        device.SetPort(CType(ddlComPort.SelectedItem, String))
        tabMain.Focus()
    End Sub

#End Region


End Class

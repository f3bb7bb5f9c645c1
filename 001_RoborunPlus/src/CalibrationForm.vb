' Runs the device's analog-input and amps calibration procedures by sending text commands to a
' RoboRunDevice and reading back replies that the device collects under a key such as "AI", "V",
' "A" or "ZPAC". Each procedure runs in a BackgroundWorker's DoWork while PerformOperation holds a
' modal progress dialog open. One shared completion handler sets that dialog's result and hides
' it, and the calling button handler then reports any failure. Device, NumChannels and
' SetCalibrationParams must be set before the form is used. Questions asked from worker threads go
' through Invoke, so they are shown on the UI thread while the worker waits for the answer.
Imports System.ComponentModel
Imports RoborunPlus.TreeHelpers
Imports RoborunPlus.DeviceHelpers

Public Class CalibrationForm
    ''' <summary>
    ''' A single progress dialog is reused for every operation. Its DialogResult and ErrorMessage
    ''' are written by worker_RunWorkerCompleted and read afterwards by ReportProgressError.
    ''' </summary>
    Private frmProgress As New ProgressForm
    ''' <summary>
    ''' The worker is started before ShowDialog, so its work runs while the modal dialog blocks the
    ''' form. ShowDialog returns when the completion handler sets DialogResult and hides the dialog,
    ''' and it gives back OK, Cancel or Abort for the caller to test.
    ''' </summary>
    Private Function PerformOperation(ByVal caption As String, ByVal worker As BackgroundWorker, ByVal userState As Object) As DialogResult
        frmProgress.Caption = caption
        frmProgress.Progress = 0
        frmProgress.Worker = worker
        worker.RunWorkerAsync(userState)
        Return frmProgress.ShowDialog(Me)
    End Function
    ''' <summary>
    ''' OK and Cancel show nothing, since a cancelled run needs no error box. Abort means DoWork
    ''' threw, so the exception text saved by the completion handler is added to the message. Any
    ''' other result shows only the general message.
    ''' </summary>
    Private Sub ReportProgressError(ByVal message As String)
        If frmProgress.DialogResult = DialogResult.OK Then Exit Sub
        If frmProgress.DialogResult = DialogResult.Cancel Then Exit Sub
        If frmProgress.DialogResult = DialogResult.Abort Then
            MsgBox(message + vbCrLf + frmProgress.ErrorMessage)
        Else
            MsgBox(message)
        End If
    End Sub
    ''' <summary>
    ''' Setting e.Cancel makes RunWorkerCompleted see Cancelled, so the dialog closes with Cancel
    ''' and no error box appears. Every caller exits DoWork at once when this returns True.
    ''' </summary>
    Private Function CheckCancellation(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs) As Boolean
        If Not worker.CancellationPending Then Return False
        e.Cancel = True
        Return True
    End Function
    Private Sub worker_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs) Handles workerAmpsCalib.ProgressChanged, workerAmpsResetCalib.ProgressChanged, workerAnaCalibrate.ProgressChanged, workerAnaResetCalib.ProgressChanged
        ' Only positive percentages are shown. DoEvents lets the progress dialog redraw between
        ' reports.
        If e.ProgressPercentage > 0 Then
            frmProgress.Progress = e.ProgressPercentage
            Application.DoEvents()
        Else
            Dim i As Integer = e.ProgressPercentage
        End If
    End Sub
    ''' <summary>
    ''' Cancellation is tested before Error, so a cancelled run closes with Cancel even if the
    ''' worker also threw. Hiding the dialog after setting DialogResult ends the ShowDialog call in
    ''' PerformOperation.
    ''' </summary>
    Private Sub worker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles workerAmpsCalib.RunWorkerCompleted, workerAmpsResetCalib.RunWorkerCompleted, workerAnaCalibrate.RunWorkerCompleted, workerAnaResetCalib.RunWorkerCompleted
        If e.Cancelled Then
            frmProgress.ErrorMessage = ""
            frmProgress.DialogResult = DialogResult.Cancel
        ElseIf Not e.Error Is Nothing Then
            frmProgress.ErrorMessage = e.Error.Message
            frmProgress.DialogResult = DialogResult.Abort
        Else
            frmProgress.ErrorMessage = ""
            frmProgress.DialogResult = DialogResult.OK
        End If
        frmProgress.Hide()
    End Sub
    ''' <summary>
    ''' The getter is private, so the owner can only assign the device. The load handler refuses to
    ''' run without it.
    ''' </summary>
    Private _device As RoboRunDevice = Nothing
    Public Property Device() As RoboRunDevice
        Private Get
            Return _device
        End Get
        Set(ByVal value As RoboRunDevice)
            _device = value
        End Set
    End Property
    Private _numChannels As Int32 = 0
    Public Property NumChannels() As Int32
        Private Get
            Return _numChannels
        End Get
        Set(ByVal value As Int32)
            _numChannels = value
        End Set
    End Property
    ''' <summary>
    ''' Worker threads cannot show a box on the form directly. This delegate lets ShowMessage
    ''' marshal MsgBox onto the UI thread.
    ''' </summary>
    Private Delegate Function ShowMessageDelegate(ByVal prompt As Object, ByVal buttons As MsgBoxStyle, ByVal title As String) As MsgBoxResult
    Private Function ShowMessageMethod(ByVal prompt As Object, Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal title As String = Nothing) As MsgBoxResult
        Return MsgBox(prompt, buttons, title)
    End Function
    Private Function ShowMessage(ByVal prompt As Object, Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal title As String = Nothing) As MsgBoxResult
        ' Invoke is synchronous, so the calling worker blocks until the user answers and then gets
        ' back the MsgBoxResult.
        Return CType(Me.Invoke(New ShowMessageDelegate(AddressOf ShowMessageMethod), New Object() {prompt, buttons, title}), MsgBoxResult)
    End Function

    ''' <summary>
    ''' Copied from the parameters. It sets how many channels workerAmpsResetCalib resets.
    ''' </summary>
    Private numAmps As Int32 = 0
    ''' <summary>
    ''' Only the first NumAmps calibrate controls are enabled, so NumAmps = 2 enables calAmps1 and
    ''' calAmps2. Each control keeps its MaxPWM and RLoad, and DoCalibration reads them back when
    ''' its Calibrate event fires.
    ''' </summary>
    Public Sub SetCalibrationParams(ByVal params As CalibrationParametersConfig)
        numAmps = params.NumAmps
        calAmps1.Enabled = params.NumAmps > 0
        calAmps2.Enabled = params.NumAmps > 1
        calAmps3.Enabled = params.NumAmps > 2
        calAmps4.Enabled = params.NumAmps > 3
        calAmps1.MaxPWM = params.MaxPWM1
        calAmps1.RLoad = params.RLoad1
        calAmps2.MaxPWM = params.MaxPWM2
        calAmps2.RLoad = params.RLoad2
        calAmps3.MaxPWM = params.MaxPWM3
        calAmps3.RLoad = params.RLoad3
        calAmps4.MaxPWM = params.MaxPWM4
        calAmps4.RLoad = params.RLoad4
    End Sub
    ''' <summary>
    ''' Clears the analog zero calibration in two passes: "^AMOD i 1" for each channel, then "!d 0",
    ''' then "^ZAIC i 0" for each channel. Progress runs over 2 × NumChannels steps. With 4
    ''' channels, the first pass reports 25, 50, 75 and 100, and the second reports 100×(4+i)/8,
    ''' ending at 100.
    ''' </summary>
    Private Sub workerAnaResetCalib_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles workerAnaResetCalib.DoWork
        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        Dim numCommands As Int32 = 2 * NumChannels
        For i As Int32 = 1 To NumChannels
            If CheckCancellation(worker, e) Then Exit Sub
            Device.SendCommand("^AMOD " + i.ToString + " 1")
            worker.ReportProgress(100 * i / numCommands)
        Next
        Device.SendCommand("!d 0")
        Threading.Thread.Sleep(500)
        For i As Int32 = 1 To NumChannels
            If CheckCancellation(worker, e) Then Exit Sub
            Device.SendCommand("^ZAIC " + i.ToString() + " 0")
            worker.ReportProgress(100 * (NumChannels + i) / numCommands)
        Next
        Threading.Thread.Sleep(500)
    End Sub
    ''' <summary>
    ''' Measures every analog channel, writes a per-channel zero correction, then measures channel
    ''' NumChannels+1 against "?V 3" and writes its correction. The progress total of
    ''' 3×NumChannels+420 counts the AMOD, reset-ZAIC and write-ZAIC passes (one step per channel
    ''' each) plus 110 sends and 100 parses for each of the two measurement phases.
    ''' </summary>
    Private Sub workerAnaCalibrate_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles workerAnaCalibrate.DoWork
        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        Dim numCommands As Int32 = 3 * NumChannels + 420
        Dim currentCommand As Int32 = 0
        Device.SendCommand("%CLMOD 321654987")
        Threading.Thread.Sleep(100)
        For i As Int32 = 1 To NumChannels
            If CheckCancellation(worker, e) Then Exit Sub
            currentCommand += 1
            Device.SendCommand("^AMOD " + i.ToString + " 1")
            worker.ReportProgress(100 * currentCommand / numCommands)
        Next
        Device.SendCommand("!d 0")
        Threading.Thread.Sleep(500)
        For i As Int32 = 1 To NumChannels
            If CheckCancellation(worker, e) Then Exit Sub
            currentCommand += 1
            Device.SendCommand("^ZAIC " + i.ToString() + " 0")
            worker.ReportProgress(100 * currentCommand / numCommands)
        Next
        Threading.Thread.Sleep(500)
        ' Stale AI replies are discarded so the later pop holds only answers to the 110 queries
        ' below.
        Device.PopAllCommandsAndClear("AI")
        For j As Int32 = 1 To 110
            If CheckCancellation(worker, e) Then Exit Sub
            currentCommand += 1
            Device.SendCommand("?AI")
            Threading.Thread.Sleep(10)
            worker.ReportProgress(100 * currentCommand / numCommands)
        Next
        Threading.Thread.Sleep(500)
        Dim response As String() = Device.PopAllCommandsAndClear("AI")
        ' Only the first 100 entries are averaged. Since 110 queries were sent, a few lost replies
        ' still pass.
        If response.Length < 100 Then
            Throw New Exception("Number of responses returned is " + response.Length.ToString + ", but was expecting to receive 100.")
        End If
        ' Each reply is split on ":" into one value per channel, and the values are summed over
        ' 100 replies.
        Dim acc(NumChannels) As Double
        For i As Int32 = 0 To NumChannels - 1
            acc(i) = 0
        Next
        Dim allSet As Boolean = True
        ' A null value or a wrong value count aborts the run by throwing, which ends as Abort. A
        ' reading outside 2000–3000 does not abort. It is still summed, and it only clears allSet.
        For k As Int32 = 0 To 99
            If CheckCancellation(worker, e) Then Exit Sub
            currentCommand += 1
            Dim values As List(Of Int32?) = TreeHelper.SplitIntegerArgs(response(k), ":")
            If values.Count <> NumChannels Then
                Throw New Exception("Invalid response with " + values.Count.ToString + " channels where expecting " + NumChannels.ToString + " channels.")
            End If
            For i As Int32 = 0 To NumChannels - 1
                If values(i) Is Nothing Then
                    Throw New Exception("Channel number " + (i + 1).ToString + "is disabled.")
                End If
                acc(i) += values(i).Value
                If values(i).Value < 2000 OrElse values(i).Value > 3000 Then
                    allSet = False
                End If
            Next
            worker.ReportProgress(100 * currentCommand / numCommands)
        Next
        If Not allSet Then
            ' If the user answers No, CancelAsync and CheckCancellation mark the run as cancelled
            ' before exiting, so it closes with Cancel and no error box. Any ZAIC resets already
            ' sent stay on the device.
            If MsgBoxResult.Yes <> ShowMessage("Some of inputs not in the range (2.0 to 3.0)." + vbCrLf + "Continue anyway?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal) Then
                worker.CancelAsync()
                CheckCancellation(worker, e)
                Exit Sub
            End If
        End If
        For i As Int32 = 0 To NumChannels - 1
            If CheckCancellation(worker, e) Then Exit Sub
            currentCommand += 1
            ' An average of 0 is replaced by 1 so the division cannot fail. The correction is
            ' 2500/avg×1000−1000. For example, avg 2500 gives 0, avg 2000 gives 250, and avg 3000
            ' gives −166.67, which rounds to −167.
            Dim avg As Double = acc(i) / 100
            If avg = 0 Then avg = 1
            Dim zero As Int32 = Math.Round(2500 / avg * 1000 - 1000)
            Device.SendCommand("^ZAIC " + (i + 1).ToString() + " " & zero)
            worker.ReportProgress(100 * currentCommand / numCommands)
        Next
        ' Second phase: "!d 1", a zero ZAIC on channel NumChannels+1, and cleared AI and V queues.
        ' Each of the 110 rounds below then queues one "?AI 1" and one "?V 3" reply.
        Device.SendCommand("!d 1")
        Threading.Thread.Sleep(500)
        Device.SendCommand("^ZAIC " + (NumChannels + 1).ToString + " 0")
        Threading.Thread.Sleep(100)
        Device.PopAllCommandsAndClear("AI")
        Device.PopAllCommandsAndClear("V")

        For j As Int32 = 1 To 110
            If CheckCancellation(worker, e) Then Exit Sub
            currentCommand += 1
            Device.SendCommand("?AI 1")
            Device.SendCommand("?V 3")
            Threading.Thread.Sleep(10)
            worker.ReportProgress(100 * currentCommand / numCommands)
        Next
        Threading.Thread.Sleep(500)
        ' Both reply lists need at least 100 entries, and only the first 100 of each are averaged.
        ' Every entry must parse to exactly one non-null value.
        Dim responseAmps As String() = Device.PopAllCommandsAndClear("AI")
        Dim responseVolts As String() = Device.PopAllCommandsAndClear("V")
        If responseAmps.Length < 100 Then
            Throw New Exception("Number of AI responses returned is " + responseAmps.Length.ToString + ", but was expecting to receive 100.")
        End If
        If responseVolts.Length < 100 Then
            Throw New Exception("Number of V responses returned is " + responseVolts.Length.ToString + ", but was expecting to receive 100.")
        End If
        Dim amps As Double = 0
        Dim volt As Double = 0
        For k As Int32 = 0 To 99
            If CheckCancellation(worker, e) Then Exit Sub
            currentCommand += 1
            Dim values As List(Of Int32?) = TreeHelper.SplitIntegerArgs(responseAmps(k), ":")
            If values.Count <> 1 Then
                Throw New Exception("Invalid AI response with " + values.Count.ToString + " channels where expecting 1 channel.")
            End If
            If values(0) Is Nothing Then Throw New Exception("?AI responded with null vlaue.")
            amps += values(0).Value
            values = TreeHelper.SplitIntegerArgs(responseVolts(k), ":")
            If values.Count <> 1 Then
                Throw New Exception("Invalid V response with " + values.Count.ToString + " channels where expecting 1 value.")
            End If
            If values(0) Is Nothing Then Throw New Exception("?V responded with null vlaue.")
            volt += values(0).Value
            worker.ReportProgress(100 * currentCommand / numCommands)
        Next
        ' An average volt reading of 0 is replaced by 1. An amps average under 4000 (shown as 4.0)
        ' asks the user before continuing, and No cancels as above.
        amps /= 100
        Dim avgVolt As Double = volt / 100
        If avgVolt = 0 Then avgVolt = 1
        If amps < 4000 Then
            If MsgBoxResult.Yes <> ShowMessage("Analog input is less than 4.0." + vbCrLf + "Continue anyway?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal) Then
                worker.CancelAsync()
                CheckCancellation(worker, e)
                Exit Sub
            End If
        End If
        ' The correction is amps/avgVolt×1000−1000. For example, amps 4800 and avgVolt 4000 give
        ' 1.2×1000−1000 = 200, which is written to channel NumChannels+1.
        Dim zeroReceivers As Int32 = Math.Round(amps / avgVolt * 1000 - 1000)
        Device.SendCommand("^ZAIC " + (NumChannels + 1).ToString + " " + zeroReceivers.ToString)
        Threading.Thread.Sleep(200)
        ' Sent last, after every correction has been written, followed by a pause before the
        ' worker completes.
        Device.SendCommand("%CLSAV 0 321654987")
        Threading.Thread.Sleep(500)
    End Sub
    ''' <summary>
    ''' Closing through this button returns OK to whoever showed the form.
    ''' </summary>
    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnAnaResetCalib_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnaResetCalib.Click
        Dim res As DialogResult = PerformOperation("Resetting analog inputs calibration...", workerAnaResetCalib, Nothing)
        If res <> Windows.Forms.DialogResult.OK Then
            ReportProgressError("Error resetting analog input calibration.")
        End If
    End Sub

    Private Sub btnAnaCalibrate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnaCalibrate.Click
        Dim res As DialogResult = PerformOperation("Calibrating analog inputs...", workerAnaCalibrate, Nothing)
        If res <> Windows.Forms.DialogResult.OK Then
            ReportProgressError("Error Calibrating analog inputs.")
        End If
    End Sub

    ''' <summary>
    ''' A missing device is an argument error at load time, before any worker can use it.
    ''' </summary>
    Private Sub CalibrationForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Device Is Nothing Then Throw New ArgumentNullException("Device")
        Device.SendCommand("#")
    End Sub
    ''' <summary>
    ''' DoCalibration fills these on the UI thread just before starting workerAmpsCalib, whose
    ''' DoWork reads them. The modal progress dialog keeps a second calibration from overwriting
    ''' them mid-run.
    ''' </summary>
    Private ampsIndex As Int32
    Private applyPowerCommand As String
    Private rLoad As Double
    Private maxPWM As Double
    ''' <summary>
    ''' Copies the channel index, the power-command prefix and the control's RLoad and MaxPWM into
    ''' the shared fields, then runs the worker and reports any non-OK result.
    ''' </summary>
    Private Sub DoCalibration(ByVal index As Int32, ByVal command As String, ByVal amps As AmpsCalibCtrl)
        ampsIndex = index
        applyPowerCommand = command
        rLoad = amps.RLoad
        maxPWM = amps.MaxPWM
        Dim res As DialogResult = PerformOperation("Calibrating amps " & index & "...", workerAmpsCalib, Nothing)
        If res <> Windows.Forms.DialogResult.OK Then
            ReportProgressError("Error calibrating amps " & index & ".")
        End If
    End Sub
    ''' <summary>
    ''' Writes ZPAC 1024 to channels 1..numAmps, pausing 500 ms after each. Progress is
    ''' i×100/numAmps, so with 4 amps it reports 25, 50, 75 and 100. When numAmps is 0, nothing is
    ''' sent.
    ''' </summary>
    Private Sub workerAmpsResetCalib_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles workerAmpsResetCalib.DoWork
        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        For i As Int32 = 1 To numAmps
            Device.SendCommand("^ZPAC " + i.ToString + " 1024")
            Threading.Thread.Sleep(500)
            worker.ReportProgress(i * 100 / numAmps)
        Next
    End Sub
    ''' <summary>
    ''' Saves the current ZPAC, sets it to 1024, drives the output with the channel's power command,
    ''' and takes 25 amps/volts samples. Each sample gives a candidate value, and the median is
    ''' saved if the user accepts. Progress is out of 27: one step for the ZPAC reset, one per
    ''' sample, and a final explicit 100.
    ''' </summary>
    Private Sub workerAmpsCalib_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles workerAmpsCalib.DoWork
        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        ' The upper bound 24 gives 25 slots, one per sample.
        Dim values(24) As Double
        Dim currentCmd As Int32 = 0
        Dim totalCmds As Double = 25 + 2
        Device.SendCommand("# C")
        ' Clears old ZPAC replies so the pop after ~ZPAC holds only this query's answer, the one
        ' entry required.
        Device.PopAllCommandsAndClear("ZPAC")
        Device.SendCommand("~ZPAC " + ampsIndex.ToString)
        Threading.Thread.Sleep(50)
        ' After a 50 ms wait, exactly one ZPAC reply is required. Its first value becomes
        ' oldCalib, which every abort path below restores.
        Dim response As String() = Device.PopAllCommandsAndClear("ZPAC")
        If response.Length <> 1 Then Throw New Exception("Unable to obtain old ZPAC value. Aborting calibration.")
        Dim args As List(Of Int32?) = TreeHelper.SplitIntegerArgs(response(0), ":")
        If args.Count = 0 OrElse args(0) Is Nothing Then Throw New Exception("Null 'ZPAC' command response. Aborting calibration.")
        Dim oldCalib As Int32 = args(0).Value
        Device.SendCommand("^ZPAC " + ampsIndex.ToString + " 1024")
        Threading.Thread.Sleep(500)
        currentCmd += 1
        worker.ReportProgress(100 * currentCmd / totalCmds)
        Device.SendCommand("%clmod 321654987")
        Dim acc As Double = 0
        Dim min As Double = Double.MaxValue
        Dim max As Double = Double.MinValue
        ' Clearing A and V first means each per-sample pop below sees only that sample's replies,
        ' and the check in the loop requires exactly one entry per pop.
        Device.PopAllCommandsAndClear("A")
        Device.PopAllCommandsAndClear("V")
        ' The prefix plus "1000" forms a full command, for example "!G 1 1000". It is sent twice
        ' with 500 ms pauses before sampling, and again at the start of each sample.
        Device.SendCommand(applyPowerCommand + "1000")
        Threading.Thread.Sleep(500)
        Device.SendCommand(applyPowerCommand + "1000")
        Threading.Thread.Sleep(500)
        For j As Int32 = 1 To 25
            Device.SendCommand(applyPowerCommand + "1000")
            Threading.Thread.Sleep(10)
            Device.SendCommand("?A " & ampsIndex)
            Threading.Thread.Sleep(10)
            Device.SendCommand("?V 2")
            Threading.Thread.Sleep(50)
            Dim ampsResponse As String() = Device.PopAllCommandsAndClear("A")
            Dim voltsResponse As String() = Device.PopAllCommandsAndClear("V")
            ' Every abort path runs the same rollback: power 0, the old ZPAC restored, then
            ' "%EELD", then a throw. The thrown message reaches the user through Abort and
            ' ReportProgressError.
            If ampsResponse.Length <> 1 OrElse voltsResponse.Length <> 1 Then
                Device.SendCommand(applyPowerCommand + "0")
                Device.SendCommand("^ZPAC " & ampsIndex & " " & oldCalib)
                Threading.Thread.Sleep(10)
                Device.SendCommand("%EELD")
                Throw New Exception("Missing amps or volts response. Aborting calibration.")
            End If
            args = TreeHelper.SplitIntegerArgs(ampsResponse(0), ":")
            If args.Count = 0 OrElse args(0) Is Nothing Then
                Device.SendCommand(applyPowerCommand + "0")
                Device.SendCommand("^ZPAC " & ampsIndex & " " & oldCalib)
                Threading.Thread.Sleep(10)
                Device.SendCommand("%EELD")
                Throw New Exception("Null 'A' command response. Aborting calibration.")
            End If
            ' Raw readings are divided by 10. A sample with either scaled value under 10 (raw
            ' under 100) aborts with both measurements in the message.
            Dim ampsAval As Double = args(0).Value / 10
            args = TreeHelper.SplitIntegerArgs(voltsResponse(0), ":")
            If args.Count = 0 OrElse args(0) Is Nothing Then
                Device.SendCommand(applyPowerCommand + "0")
                Device.SendCommand("^ZPAC " & ampsIndex & " " & oldCalib)
                Threading.Thread.Sleep(10)
                Device.SendCommand("%EELD")
                Throw New Exception("Null 'V' command response. Aborting calibration.")
            End If
            Dim voltsAval As Double = args(0).Value / 10
            If ampsAval < 10 OrElse voltsAval < 10 Then
                Device.SendCommand(applyPowerCommand + "0")
                Device.SendCommand("^ZPAC " & ampsIndex & " " & oldCalib)
                Threading.Thread.Sleep(10)
                Device.SendCommand("%EELD")
                Throw New Exception("Mesured volts = " + Convert.ToInt32(voltsAval).ToString + ". Mesured amperage = " + Convert.ToInt32(ampsAval).ToString + ". Aborting calibration.")
            End If
            ' The value is volts×(maxPWM/100)/(amps×rLoad)×1024. For example, 24 V, maxPWM 100, 12
            ' A and rLoad 2 give 24/(24)×1024 = 1024.
            values(j - 1) = voltsAval * (maxPWM / 100) / (ampsAval * rLoad) * 1024
            acc += values(j - 1)
            If values(j - 1) < min Then min = values(j - 1)
            If values(j - 1) > max Then max = values(j - 1)
            Threading.Thread.Sleep(100)
            currentCmd += 1
            worker.ReportProgress(100 * currentCmd / totalCmds)
        Next
        ' Min, max and the sum were taken before sorting. Sorting puts the median at index 12 of
        ' the 25 values.
        Array.Sort(values)
        ' Output is turned off before the prompt, so nothing is driven while the user decides.
        Device.SendCommand(applyPowerCommand + "0")
        If ShowMessage("Old calibration value = " & oldCalib & _
                       ". Calibration value Min = " + Convert.ToInt32(min).ToString + _
                       ", Max = " + Convert.ToInt32(max).ToString + _
                       ", Average = " + Convert.ToInt32(acc / 25).ToString + _
                       ". Yes to Save to Controller?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal) = MsgBoxResult.Yes Then
            ' The saved value is the median of the 25 samples, which leaves out the low and high
            ' ends. The min, max and average in the prompt come from all of them.
            Device.SendCommand("^ZPAC " & ampsIndex & " " + Convert.ToInt32(values(12)).ToString)
            Threading.Thread.Sleep(200)
            Device.SendCommand("%CLSAV 1 321654987")
            Threading.Thread.Sleep(500)
            Device.SendCommand("%EELD")
        Else
            ' If the user declines, only the saved ZPAC is restored. Neither "%CLSAV" nor "%EELD"
            ' is sent.
            Device.SendCommand("^ZPAC " & ampsIndex & " " & oldCalib)
        End If
        ' Reports 100 whichever choice was made, since the step count stops at 26 of 27.
        worker.ReportProgress(100)
    End Sub
    Private Sub btnAmpsResetCalib_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAmpsResetCalib.Click
        Dim res As DialogResult = PerformOperation("Resetting amps calibration...", workerAmpsResetCalib, Nothing)
        If res <> Windows.Forms.DialogResult.OK Then
            ReportProgressError("Error resetting amps calibration.")
        End If
    End Sub

    ''' <summary>
    ''' Each control passes its channel index and the prefix that drives its output. Channels 1 and
    ''' 2 use "!G n ", while 3 and 4 use their own commands. Every prefix ends in a space so the
    ''' appended level becomes the argument.
    ''' </summary>
    Private Sub calAmps1_Calibrate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles calAmps1.Calibrate
        DoCalibration(1, "!G 1 ", calAmps1)
    End Sub

    Private Sub calAmps2_Calibrate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles calAmps2.Calibrate
        DoCalibration(2, "!G 2 ", calAmps2)
    End Sub

    Private Sub calAmps3_Calibrate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles calAmps3.Calibrate
        DoCalibration(3, "!z ", calAmps3)
    End Sub

    Private Sub calAmps4_Calibrate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles calAmps4.Calibrate
        DoCalibration(4, "!w ", calAmps4)
    End Sub
End Class

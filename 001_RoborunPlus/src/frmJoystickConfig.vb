''' <summary>
''' Turns joystick readings into values for track bars on the main Roborun form, and shows live
''' joystick status. StartJoystick fills both axis drop-downs, then ScanJoystickPort probes ports 0
''' to 3 and starts the joystick; the timer repeats the scan. Each position change is optionally
''' inverted, scaled by Adjust to the range of the track bar picked for that axis, shown in labels
''' and raised as AdjustedPosChanged. The four Slider properties are the shared state: the drop-down
''' handlers fill them, and PosChange reads them. The connection label's text doubles as the flag
''' the port scan reads.
''' </summary>
Public Class frmJoystickConfig

    ''' <summary>
    ''' Full scale of a raw axis reading. Inversion subtracts from it, and Adjust divides by it, so
    ''' 0 maps to a slider's Minimum and 65535 to its Maximum.
    ''' </summary>
    Const MAX_VALUE As Integer = 65535

    ''' <summary>
    ''' Raised four times per position change, once per axis, in the order X, Y, Rudder, Throttle.
    ''' </summary>
    Public Event AdjustedPosChanged(ByVal posType As JoystickPositionType, ByVal value As Integer)


    Private _roborunForm As Roborun = Nothing
    Public Property RoborunForm() As Roborun
        Get
            Return _roborunForm
        End Get
        Set(ByVal value As Roborun)
            _roborunForm = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing means this axis drives no track bar, and its value is passed on unscaled.
    ''' </summary>
    Private _sliderX As TrackBar = Nothing
    Public Property SliderX() As TrackBar
        Get
            Return _sliderX
        End Get
        Set(ByVal value As TrackBar)
            _sliderX = value
        End Set
    End Property


    Private _sliderY As TrackBar = Nothing
    Public Property SliderY() As TrackBar
        Get
            Return _sliderY
        End Get
        Set(ByVal value As TrackBar)
            _sliderY = value
        End Set
    End Property


    Private _sliderRudder As TrackBar = Nothing
    Public Property SliderRudder() As TrackBar
        Get
            Return _sliderRudder
        End Get
        Set(ByVal value As TrackBar)
            _sliderRudder = value
        End Set
    End Property


    Private _sliderThrottle As TrackBar = Nothing
    Public Property SliderThrottle() As TrackBar
        Get
            Return _sliderThrottle
        End Get
        Set(ByVal value As TrackBar)
            _sliderThrottle = value
        End Set
    End Property


    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Writes "Yes" or "No" to lblCorrConn. ScanJoystickPort compares that exact text, so changing
    ''' these strings breaks port detection.
    ''' </summary>
    Private Sub GetCaps()

        If Me.joystick.CorrectlyConnected Then
            lblCorrConn.ForeColor = Color.Green
            lblCorrConn.Text = "Yes"
        Else
            lblCorrConn.ForeColor = Color.Red
            lblCorrConn.Text = "No"
        End If
    End Sub


    Private Sub SetJoystickID(ByVal index As Integer)
        ' CShort would throw on a value outside the Short range; the scan only passes 0 to 3.
        Me.joystick.JoystickID = CShort(index)
        GetCaps()
    End Sub

    Private Sub ScanJoystickPort()
        Dim isConnected As Boolean = True
        ' 99 marks "no port found". The catch also sets it, so any exception while probing counts
        ' as no joystick.
        Dim currentPort As Integer = 99

        If IsNothing(RoborunForm) Then
            Return
        End If

        Try
            If Me.joystick.CorrectlyConnected Then
                ' A joystick still there keeps its port: probing from 0 again would switch it away.
                currentPort = Me.joystick.JoystickID
            Else
                ' Each probe sets the ID and refreshes the label, so the first of ports 0 to 3
                ' that reports connected is kept. If none does, the ID is left at 3.
                SetJoystickID(0)
                If lblCorrConn.Text = "Yes" Then
                    currentPort = 0
                Else
                    SetJoystickID(1)
                    If lblCorrConn.Text = "Yes" Then
                        currentPort = 1
                    Else
                        SetJoystickID(2)
                        If lblCorrConn.Text = "Yes" Then
                            currentPort = 2
                        Else
                            SetJoystickID(3)
                            If lblCorrConn.Text = "Yes" Then
                                currentPort = 3
                            Else
                                isConnected = False
                                currentPort = 99
                            End If
                        End If
                    End If
                End If
            End If

        Catch
            currentPort = 99
        End Try

        If currentPort <> 99 Then
            lblCurrentPort.Text = currentPort

            GetCaps()

            ' Runs on every scan that finds a port, including each timer tick, not just the first
            ' detection.
            Me.joystick.TStart()
            ' The main form's enable checkbox follows detection, so joystick control can be
            ' switched on only while a port is found.
            RoborunForm.chkEnableJoystick.Enabled = True
        Else
            lblCurrentPort.Text = "No Joystick"
            If Not RoborunForm Is Nothing Then RoborunForm.chkEnableJoystick.Enabled = False
        End If
    End Sub

    Public Sub StartJoystick()
        Dim val As Integer

        ' First combobox
        Dim positions As New List(Of KeyValuePair(Of Integer, String))
        Dim posName As String
        For Each curPos As JoystickPositionType In [Enum].GetValues(GetType(JoystickPositionType))
            ' The enum value is the item key. Setting DataSource may raise SelectedIndexChanged,
            ' so the slider mapping is rebuilt while the lists are filled.
            val = Convert.ToInt32(curPos)
            posName = curPos.ToString("G")

            If curPos = JoystickPositionType.JoysticX Then posName = "Joystick X"
            If curPos = JoystickPositionType.JoysticY Then posName = "Joystick Y"
            positions.Add(New KeyValuePair(Of Integer, String)(val, posName))
        Next
        ddlJoystickSlider1.DataSource = positions
        ddlJoystickSlider1.ValueMember = "Key"
        ddlJoystickSlider1.DisplayMember = "Value"


        ' Second combobox
        positions = New List(Of KeyValuePair(Of Integer, String))
        For Each curPos As JoystickPositionType In [Enum].GetValues(GetType(JoystickPositionType))
            val = Convert.ToInt32(curPos)
            posName = curPos.ToString("G")

            If curPos = JoystickPositionType.JoysticX Then posName = "Joystick X"
            If curPos = JoystickPositionType.JoysticY Then posName = "Joystick Y"
            positions.Add(New KeyValuePair(Of Integer, String)(val, posName))
        Next
        ddlJoystickSlider2.DataSource = positions
        ddlJoystickSlider2.ValueMember = "Key"
        ddlJoystickSlider2.DisplayMember = "Value"

        ' Scanning runs only after both drop-downs are bound.
        ScanJoystickPort()
    End Sub


    Private Sub joystick_ButtonPressed(ByVal sender As System.Object, ByVal e As AxJKJoystick2.__JKJoystick_ButtonPressedEvent) Handles joystick.ButtonPressed
        ' Errors from the ActiveX event arguments are ignored so that a label update cannot stop
        ' the event handler.
        On Error Resume Next
        lblLastAction.Text = "Button pressed: " & e.iD
    End Sub

    Private Sub joystick_ButtonReleased(ByVal sender As System.Object, ByVal e As AxJKJoystick2.__JKJoystick_ButtonReleasedEvent) Handles joystick.ButtonReleased
        On Error Resume Next
        lblLastAction.Text = "Button released: " & e.iD
    End Sub

    Private Sub btnControlPanel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnControlPanel.Click
        Me.joystick.ShowSetupDialog()
    End Sub

    Private Sub joystick_CoolieChanged(ByVal sender As System.Object, ByVal e As AxJKJoystick2.__JKJoystick_CoolieChangedEvent) Handles joystick.CoolieChanged
        ' Hat codes 0 to 8 are named clockwise from Up, with 0 as the centre. Any other code
        ' leaves the label showing its previous text.
        Select Case e.newCoolie
            Case 0
                lblCoolieHatPosition.Text = "Middle"
            Case 1
                lblCoolieHatPosition.Text = "Up"
            Case 2
                lblCoolieHatPosition.Text = "Upper-right"
            Case 3
                lblCoolieHatPosition.Text = "Right"
            Case 4
                lblCoolieHatPosition.Text = "Lower-right"
            Case 5
                lblCoolieHatPosition.Text = "Down"
            Case 6
                lblCoolieHatPosition.Text = "Lower-left"
            Case 7
                lblCoolieHatPosition.Text = "Left"
            Case 8
                lblCoolieHatPosition.Text = "Upper-left"
        End Select
    End Sub


    ''' <summary>
    ''' Maps a raw reading on the 0..65535 scale onto minValue..maxvalue. Int floors toward negative
    ''' infinity, so negative results round down. Example with a -1000..1000 slider: 32767 gives
    ''' -1000 + 0.49999 * 2000 = -0.02, floored to -1, then snapped to the middle 0; 65535 gives
    ''' 1000.
    ''' </summary>
    Private Function Adjust(ByVal value As Integer, ByVal minValue As Integer, ByVal maxvalue As Integer)
        Dim newVal As Integer = value
        ' The midpoint of the slider range, floored, e.g. Int(0 + 255 / 2) = 127 for 0..255.
        ' Readings within 9 of it are snapped to it, giving a dead zone around centre.
        Dim middle As Integer = CInt(Microsoft.VisualBasic.Int(minValue + ((maxvalue - minValue) / 2)))

        newVal = CInt(Microsoft.VisualBasic.Int(minValue + ((value / MAX_VALUE) * (maxvalue - minValue))))

        ' Only reached for inputs outside 0..65535; a reading in range always scales to within the
        ' bounds.
        If newVal < minValue Then
            Return minValue
        ElseIf newVal > maxvalue Then
            Return maxvalue

        Else
            ' If within 10 points of the middle, set it on the middle
            If Math.Abs(newVal - middle) < 10 Then newVal = middle
            Return newVal

        End If

    End Function

    Private Function AdjustX(ByVal value As Integer) As Integer
        ' With no slider mapped, the raw 0..65535 value passes through unchanged, so listeners see
        ' unscaled values for unmapped axes.
        If SliderX Is Nothing Then Return value
        Return Adjust(value, SliderX.Minimum, SliderX.Maximum)
    End Function

    Private Function AdjustY(ByVal value As Integer) As Integer
        If SliderY Is Nothing Then Return value
        Return Adjust(value, SliderY.Minimum, SliderY.Maximum)
    End Function

    Private Function AdjustRudder(ByVal value As Integer) As Integer
        If SliderRudder Is Nothing Then Return value
        Return Adjust(value, SliderRudder.Minimum, SliderRudder.Maximum)
    End Function

    Private Function AdjustThrottle(ByVal value As Integer) As Integer
        If SliderThrottle Is Nothing Then Return value
        Return Adjust(value, SliderThrottle.Minimum, SliderThrottle.Maximum)
    End Function


    Private Sub joystick_PosChange(ByVal sender As System.Object, ByVal e As AxJKJoystick2.__JKJoystick_PosChangeEvent) Handles joystick.PosChange
        Dim x As Integer = e.newX
        Dim adjX As Integer
        Dim y As Integer = e.newY
        Dim adjY As Integer
        Dim rudder As Integer = e.newRudder
        Dim adjRudder As Integer
        Dim throttle As Integer = e.newThrottle
        Dim adjThrottle As Integer

        ' Inversion mirrors the reading, e.g. 0 becomes 65535 and 1000 becomes 64535. The raw
        ' labels show the value after inversion.
        If chkInvertX.Checked Then x = MAX_VALUE - x
        If chkInvertY.Checked Then y = MAX_VALUE - y
        If chkInvertRudder.Checked Then rudder = MAX_VALUE - rudder
        If chkInvertThrottle.Checked Then throttle = MAX_VALUE - throttle

        lblX.Text = x.ToString
        lblY.Text = y.ToString
        lblRudder.Text = rudder.ToString
        lblThrottle.Text = throttle.ToString

        adjX = AdjustX(x)
        adjY = AdjustY(y)
        adjRudder = AdjustRudder(rudder)
        adjThrottle = AdjustThrottle(throttle)

        lblAdjustX.Text = adjX.ToString
        lblAdjustY.Text = adjY.ToString
        lblAdjustRudder.Text = adjRudder.ToString
        lblAdjustThrottle.Text = adjThrottle.ToString


        ' Events go out for all four axes on every change, whether or not an axis has a slider.
        RaiseEvent AdjustedPosChanged(JoystickPositionType.JoysticX, adjX)
        RaiseEvent AdjustedPosChanged(JoystickPositionType.JoysticY, adjY)
        RaiseEvent AdjustedPosChanged(JoystickPositionType.Rudder, adjRudder)
        RaiseEvent AdjustedPosChanged(JoystickPositionType.Throttle, adjThrottle)

    End Sub


    Private Sub frmJoystickConfig_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A user close only hides the form, keeping its state and the running joystick, so the
        ' form can be shown again. Other close reasons let the form close, and FormClosed then
        ' stops the joystick.
        If e.CloseReason = System.Windows.Forms.CloseReason.UserClosing Then
            Me.Hide()
            e.Cancel = True
        End If
    End Sub

    Private Sub frmJoystickConfig_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        On Error Resume Next
        Me.joystick.TStop()
    End Sub

    ''' <summary>
    ''' Values not listed leave every slider unchanged.
    ''' </summary>
    Private Sub SetJoystickSlider(ByVal posType As JoystickPositionType, ByVal slider As TrackBar)
        Select Case posType
            Case JoystickPositionType.JoysticX
                SliderX = slider
            Case JoystickPositionType.JoysticY
                SliderY = slider
            Case JoystickPositionType.Rudder
                SliderRudder = slider
            Case JoystickPositionType.Throttle
                SliderThrottle = slider
        End Select
    End Sub

    Private Sub ddlJoystickSlider1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddlJoystickSlider1.SelectedIndexChanged
        ' All four mappings are cleared first, so an axis no longer picked by either drop-down
        ' stops driving a slider.
        SetJoystickSlider(JoystickPositionType.JoysticX, Nothing)
        SetJoystickSlider(JoystickPositionType.JoysticY, Nothing)
        SetJoystickSlider(JoystickPositionType.Rudder, Nothing)
        SetJoystickSlider(JoystickPositionType.Throttle, Nothing)

        If RoborunForm IsNot Nothing Then
            ' SelectedIndex is cast straight to the enum, so list position must equal the enum
            ' value; Enum.GetValues orders items by value. When both drop-downs pick the same
            ' axis, the later call wins, so this drop-down's trkR2S1 gets the axis.
            SetJoystickSlider(CType(ddlJoystickSlider2.SelectedIndex, JoystickPositionType), RoborunForm.trkR2S2)
            SetJoystickSlider(CType(ddlJoystickSlider1.SelectedIndex, JoystickPositionType), RoborunForm.trkR2S1)
        End If
    End Sub

    Private Sub ddlJoystickSlider2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddlJoystickSlider2.SelectedIndexChanged
        SetJoystickSlider(JoystickPositionType.JoysticX, Nothing)
        SetJoystickSlider(JoystickPositionType.JoysticY, Nothing)
        SetJoystickSlider(JoystickPositionType.Rudder, Nothing)
        SetJoystickSlider(JoystickPositionType.Throttle, Nothing)

        If RoborunForm IsNot Nothing Then
            ' Order is reversed from the first handler, so when both pick the same axis, the
            ' drop-down just changed (trkR2S2) keeps it.
            SetJoystickSlider(CType(ddlJoystickSlider1.SelectedIndex, JoystickPositionType), RoborunForm.trkR2S1)
            SetJoystickSlider(CType(ddlJoystickSlider2.SelectedIndex, JoystickPositionType), RoborunForm.trkR2S2)
        End If
    End Sub

    Private Sub timerCheckJoystick_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerCheckJoystick.Tick
        ' Each tick rescans. A joystick that stays connected keeps its port, while a lost one
        ' triggers a fresh probe of ports 0 to 3.
        ScanJoystickPort()
    End Sub
End Class

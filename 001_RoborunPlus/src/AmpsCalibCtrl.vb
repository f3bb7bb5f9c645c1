''' <summary>
''' A bordered calibration panel with a caption and two numeric text boxes, one for load and one for
''' max PWM. A click raises Calibrate only after both boxes parse as Double. On a failed parse, the
''' handler focuses and selects the bad box and shows a message instead.
''' </summary>
Public Class AmpsCalibCtrl

    Public Event Calibrate As EventHandler

    Public Property Caption() As String
        Get
            Return lblName.Text
        End Get
        Set(ByVal value As String)
            lblName.Text = value
        End Set
    End Property

    Public Property RLoad() As Double
        Get
            Return Convert.ToDouble(txtLoad.Text.Trim)
        End Get
        Set(ByVal value As Double)
            ' Writes at least one and at most two decimals, so 3 shows as 3.0 and 2.456 as 2.46.
            txtLoad.Text = value.ToString("#0.0#")
        End Set
    End Property

    Public Property MaxPWM() As Double
        Get
            Return Convert.ToDouble(txtMaxPWM.Text.Trim)
        End Get
        Set(ByVal value As Double)
            txtMaxPWM.Text = value.ToString("#0.0#")
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        Dim g As Drawing.Graphics = e.Graphics

        ' Shrinking by one keeps the right and bottom border edges inside the control.
        Dim rc As New Drawing.Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
        System.Windows.Forms.ControlPaint.DrawBorder3D(g, rc)
    End Sub

    Private Sub btnCalibrate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalibrate.Click
        Dim d As Double
        Try
            ' These reads only test parsing, and d is discarded. Load is checked first, so only
            ' the first bad box gets focus.
            d = RLoad
        Catch ex As Exception
            txtLoad.Focus()
            txtLoad.SelectAll()
            MsgBox("Invalid R-Load value, please enter a valid value and try again.")
            Exit Sub
        End Try

        Try
            d = MaxPWM
        Catch ex As Exception
            txtMaxPWM.Focus()
            txtMaxPWM.SelectAll()
            MsgBox("Invalid Max PWM value, please enter a valid value and try again.")
            Exit Sub
        End Try

        RaiseEvent Calibrate(Me, EventArgs.Empty)
    End Sub
End Class

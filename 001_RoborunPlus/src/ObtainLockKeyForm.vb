''' <summary>
''' Dialog that asks for an integer unlock key and a remember flag. The OK button closes it with
''' DialogResult.OK only when the text is numeric and no larger in magnitude than Integer.MaxValue.
''' UnlockKey then turns the trimmed text into an Integer.
''' </summary>
Public Class ObtainLockKeyForm

    Public Property UnlockKey() As Integer
        Get
            If IsNumeric(Me.txtUnlockKey.Text.Trim()) Then
                ' CInt rounds, so "1.5" gives 2; btnOk_Click lets no value beyond Integer range through.
                Return CInt(CDbl(Me.txtUnlockKey.Text.Trim()))
            End If
            ' For an Integer, Nothing is 0, so non-numeric text reads the same as a typed "0".
            Return Nothing
        End Get

        Set(ByVal value As Integer)
            Me.txtUnlockKey.Text = value.ToString()
        End Set
    End Property

    Public Property RememberKey() As Boolean
        Get
            Return (Me.chkRemember.Checked)
        End Get

        Set(ByVal value As Boolean)
            Me.chkRemember.Checked = value
        End Set
    End Property

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' Integer.MinValue is rejected too, because its absolute value exceeds Integer.MaxValue.
        If Not IsNumeric(Me.txtUnlockKey.Text.Trim()) OrElse Math.Abs(CDbl(Me.txtUnlockKey.Text.Trim())) > Integer.MaxValue Then
            txtUnlockKey.Focus()
            txtUnlockKey.SelectAll()
            MsgBox("Invalid unlock key, it should be integer value.")
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

End Class

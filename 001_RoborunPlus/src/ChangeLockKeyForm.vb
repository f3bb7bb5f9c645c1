''' <summary>
''' Dialog that takes a numeric lock key typed twice, plus a remember flag. The caller sets LockKey
''' and RememberKey, shows the dialog, and reads them back after an OK result, which btnOk_Click
''' returns only for an in-range numeric key matching its confirmation.
''' </summary>
Public Class ChangeLockKeyForm

    Public Property LockKey() As Integer
        Get
            If IsNumeric(txtLockKey.Text.Trim()) Then
                ' Fractional input is parsed as Double and rounded, so "12.6" becomes 13.
                Return CInt(CDbl(txtLockKey.Text.Trim()))
            End If
            ' Empty or non-numeric text reads as 0.
            Return 0
        End Get
        Set(ByVal value As Integer)
            txtLockKey.Text = value.ToString()
        End Set
    End Property

    Public Property RememberKey() As Boolean
        Get
            Return chkRemember.Checked
        End Get
        Set(ByVal value As Boolean)
            chkRemember.Checked = value
        End Set
    End Property

    Private Sub ChangeLockKeyForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' The magnitude check keeps the CInt in LockKey from overflowing.
        If Not IsNumeric(txtLockKey.Text.Trim()) OrElse Math.Abs(CDbl(txtLockKey.Text.Trim())) > Integer.MaxValue Then
            txtLockKey.Focus()
            txtLockKey.SelectAll()
            MsgBox("Lock key must be numeric value.")
            Exit Sub
        End If

        ' This compares untrimmed text, so "5 " and "5" do not match.
        If txtLockKey.Text <> txtConfirm.Text Then
            txtLockKey.Focus()
            txtLockKey.SelectAll()
            MsgBox("Lock key was not confirmed.")
            Exit Sub
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub
End Class

''' <summary>
''' Modal progress dialog for a BackgroundWorker. The caller sets Caption, Progress and Worker,
''' starts the worker and shows the dialog; its completion handler sets DialogResult and
''' ErrorMessage and hides the dialog. Cancel asks the worker to stop.
''' </summary>
Public Class ProgressForm

    Private _worker As System.ComponentModel.BackgroundWorker
    Public Property Worker() As System.ComponentModel.BackgroundWorker
        Get
            Return _worker
        End Get
        Set(ByVal value As System.ComponentModel.BackgroundWorker)
            _worker = value
            btnCancel.Enabled = value IsNot Nothing AndAlso value.WorkerSupportsCancellation
        End Set
    End Property

    Public Property Caption() As String
        Get
            Return lblCaption.Text
        End Get
        Set(ByVal value As String)
            lblCaption.Text = value
        End Set
    End Property

    Public Property Progress() As Integer
        Get
            Return pbProgress.Value
        End Get
        Set(ByVal value As Integer)
            pbProgress.Value = Math.Max(pbProgress.Minimum, Math.Min(pbProgress.Maximum, value))
        End Set
    End Property

    Private _errorMessage As String = ""
    Public Property ErrorMessage() As String
        Get
            Return _errorMessage
        End Get
        Set(ByVal value As String)
            _errorMessage = value
        End Set
    End Property

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If _worker IsNot Nothing AndAlso _worker.IsBusy Then
            _worker.CancelAsync()
            btnCancel.Enabled = False
        End If
    End Sub

    Private Sub ProgressForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The dialog only ends when the worker has completed; closing it by hand means cancel.
        If e.CloseReason = CloseReason.UserClosing AndAlso _worker IsNot Nothing AndAlso _worker.IsBusy Then
            e.Cancel = True
            btnCancel_Click(sender, e)
        End If
    End Sub
End Class

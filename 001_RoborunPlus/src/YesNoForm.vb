''' <summary>
''' Message dialog of the main form: Caption is the message, the buttons close it with their
''' DialogResult.
''' </summary>
Public Class YesNoForm

    Public Property Caption() As String
        Get
            Return lblCaption.Text
        End Get
        Set(ByVal value As String)
            lblCaption.Text = value
        End Set
    End Property
End Class

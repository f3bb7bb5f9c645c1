''' <summary>
''' A list of LedIndicator controls that can show an integer's bits, one LED per bit, and can blank
''' every caption.
''' </summary>
Public Class LedIndicatorList
    Inherits TreeDesigner.UserControls.ControlList(Of LedIndicator)
    Public Sub New()
        MyBase.New()
    End Sub

    Public Property Value As Integer
        Set(ByVal value As Integer)
            ' The BitArray holds 32 bits, lowest first, and item i shows bit i, so 5 lights items
            ' 0 and 2; the loop stops at the last item.
            Dim ba As New BitArray(New Integer() {value})
            For i As Integer = 0 To ba.Count - 1
                If i = Me.Items.Count Then Exit For
                Me.Items(i).State = IIf(ba(i), LedStates.On, LedStates.Off)
            Next
        End Set
        Get
            Return 0
        End Get
    End Property

    Public Sub ClearText()
        For Each ledIndicator As LedIndicator In Me.Items
            ledIndicator.Text = ""
        Next
    End Sub
End Class

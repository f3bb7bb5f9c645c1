' Shows one LED picture and a caption label, switching the picture between an on-color and an
' off-color bitmap according to State. Setting State, OnColor or OffColor stores the value and at
' once calls ChangeImage, which picks the color for the current state and fetches its bitmap
' through GetLed. Clicks on the picture are re-raised as LedClick.
Imports RoborunPlus.TreeDesigner.UserControls

Public Class LedIndicator
    Implements TreeDesigner.UserControls.IHasCaption

    Public Event LedClick(ByVal sender As Object, ByVal e As EventArgs)

    Private _state As LedStates = LedStates.Off
    Private _onColor As LedColors = LedColors.Red
    Private _offColor As LedColors = LedColors.Black

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        Me.DoubleBuffered = True
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Text lives in the inner label rather than the base control, and the attributes keep it
    ''' visible and serialized in the designer; Caption reads and writes the same label, so the two
    ''' always agree.
    ''' </summary>
    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Visible)> _
    <ComponentModel.Browsable(True)> _
    Public Overrides Property Text As String
        Get
            Return Me.lblText.Text
        End Get
        Set(ByVal value As String)
            Me.lblText.Text = value
        End Set
    End Property

    Public Property Caption As String Implements TreeDesigner.UserControls.IHasCaption.Caption
        Get
            Return Me.lblText.Text
        End Get
        Set(ByVal value As String)
            Me.lblText.Text = value
        End Set
    End Property

    <ComponentModel.Description("The index (one based) of the bit to be reflected.")> Public Property BitNumber As Integer = -1

    ''' <summary>
    ''' The constructor never calls ChangeImage, so the picture follows these fields only once one
    ''' of the three setters has run.
    ''' </summary>
    Public Property State As LedStates
        Set(ByVal value As LedStates)
            _state = value
            ChangeImage()
        End Set
        Get
            Return _state
        End Get
    End Property

    Public Property OnColor As LedColors
        Set(ByVal value As LedColors)
            _onColor = value
            ChangeImage()
        End Set
        Get
            Return _onColor
        End Get
    End Property

    Public Property OffColor As LedColors
        Set(ByVal value As LedColors)
            _offColor = value
            ChangeImage()
        End Set
        Get
            Return _offColor
        End Get
    End Property

    Public Property UseHandCursor As Boolean
        Get
            ' Compares by reference with Cursors.Hand, so any other cursor, not just Arrow, reads
            ' as False.
            Return Me.picIndicator.Cursor Is Cursors.Hand
        End Get
        Set(ByVal value As Boolean)
            If (value) Then
                Me.picIndicator.Cursor = Cursors.Hand
            Else
                Me.picIndicator.Cursor = Cursors.Arrow
            End If
        End Set
    End Property

    Private Sub ChangeImage()
        If (State = LedStates.On) Then
            Me.picIndicator.Image = GetLed(OnColor)
        Else
            Me.picIndicator.Image = GetLed(OffColor)
        End If
    End Sub

    Private Function GetLed(ByVal ledColor As LedColors) As Bitmap
        ' Red and Green get their own bitmaps; every other color, Black included, falls through to
        ' the Black bitmap.
        Select Case ledColor
            Case LedColors.Red
                Return My.Resources.LedResources.Red
            Case LedColors.Green
                Return My.Resources.LedResources.Green
        End Select
        Return My.Resources.LedResources.Black
    End Function

    Private Sub picIndicator_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picIndicator.Click
        ' Me is passed as sender so handlers receive the LedIndicator rather than the inner
        ' picture box.
        RaiseEvent LedClick(Me, e)
    End Sub
End Class

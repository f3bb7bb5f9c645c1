''' <summary>
''' Draws a grid of LED images whose lit state comes from the bits of an Integer, each LED followed
''' by a caption, and defines a small record pairing display text with a board name, a power-board
''' prefix and a form. LedView calls Invalidate on every property change, and OnPaint lays the LEDs
''' out left to right, wrapping to a new row when the available width is used up. Captions sit in
''' one private collection that SetCaptions refills and ClearCaptions empties.
''' </summary>
Public Class ControlBoardInfo

    Private _text As String
    Public Property Text() As String
        Get
            Return _text
        End Get
        Set(ByVal value As String)
            _text = value
        End Set
    End Property

    Private _controlBoardName As String
    Public Property ControlBoardName() As String
        Get
            Return _controlBoardName
        End Get
        Set(ByVal value As String)
            _controlBoardName = value
        End Set
    End Property

    Private _powerBoardPrefix As String
    Public Property PowerBoardPrefix() As String
        Get
            Return _powerBoardPrefix
        End Get
        Set(ByVal value As String)
            _powerBoardPrefix = value
        End Set
    End Property

    Private _pinoutForm As Form
    Public Property PinoutForm() As Form
        Get
            Return _pinoutForm
        End Get
        Set(ByVal value As Form)
            _pinoutForm = value
        End Set
    End Property

    Public Sub New(ByVal text As String, ByVal controlBoardName As String, ByVal powerBoardPrefix As String, ByVal pinoutForm As Form)
        Me.Text = text
        Me.ControlBoardName = controlBoardName
        Me.PowerBoardPrefix = powerBoardPrefix
        Me.PinoutForm = pinoutForm
    End Sub
End Class

<System.ComponentModel.Designer(GetType(LedViewDesigner))> _
Partial Public Class LedView
    Inherits Control

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.DoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
        UpdateStyles()
        ' BackColor can be set to Transparent only after SupportsTransparentBackColor is enabled
        ' by SetStyle above; reversing the order throws an ArgumentException.
        MyBase.BackColor = Color.Transparent
        Me.Size = New Size(100, 100)

        ' The default captions are "1" to "50", so a fresh control labels each LED with its
        ' position.
        For i As Integer = 1 To 50
            LedCaptions.Add(i.ToString())
        Next
    End Sub

    Private _value As Integer = 0
    Public Property Value() As Integer
        Get
            Return _value
        End Get
        Set(ByVal value As Integer)
            _value = value
            Invalidate()
        End Set
    End Property

    Private _numLeds As Integer = 10
    Public Property NumLeds() As Integer
        Get
            Return _numLeds
        End Get
        Set(ByVal value As Integer)
            ' There is no range check here: zero or a negative count draws nothing.
            _numLeds = value
            Invalidate()
        End Set
    End Property

    Private _ledWidth As Integer = 67
    Public Property LedWidth() As Integer
        Get
            Return _ledWidth
        End Get
        Set(ByVal value As Integer)
            _ledWidth = value
            Invalidate()
        End Set
    End Property

    Private _verticalSpacing As Integer = 5
    Public Property VerticalSpacing() As Integer
        Get
            Return _verticalSpacing
        End Get
        Set(ByVal value As Integer)
            _verticalSpacing = value
            Invalidate()
        End Set
    End Property

    Private _ledCaptions As New System.Collections.Specialized.StringCollection()
    <System.ComponentModel.Editor("System.Windows.Forms.Design.ListControlStringCollectionEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", _
            GetType(System.Drawing.Design.UITypeEditor))> _
    Private Property LedCaptions() As System.Collections.Specialized.StringCollection
        Get
            Return _ledCaptions
        End Get
        Set(ByVal value As System.Collections.Specialized.StringCollection)
            _ledCaptions = value
            Invalidate()
        End Set
    End Property


    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g As Graphics = e.Graphics
        Dim brush As New SolidBrush(Me.ForeColor)

        Dim ledRedImage As Bitmap = My.Resources.LedResources.Red
        Dim ledBlackImage As Bitmap = My.Resources.LedResources.Black

        Dim left As Integer = MyBase.Padding.Left
        Dim top As Integer = MyBase.Padding.Top
        Dim avialableWidth As Integer = Me.Width - MyBase.Padding.Horizontal
        Dim imageSize As Integer = ledRedImage.Height
        ' Floating division and then Floor give the number of LEDs per row. With Width 200, no
        ' padding and LedWidth 67 that is 2, so rows break after LEDs 2, 4 and 6. A control
        ' narrower than one LED still gets 1 per row.
        Dim imageCount As Integer = CInt(System.Math.Floor(avialableWidth / Me.LedWidth))
        If imageCount = 0 Then imageCount = 1

        Dim stringFormat As New StringFormat()
        stringFormat.LineAlignment = StringAlignment.Center

        ' The Integer becomes 32 bits with bit 0 first, so LED i shows bit i-1: Value 5 (binary
        ' 101) lights LEDs 1 and 3. LEDs past 32 fail the Length test and stay black.
        Dim bitArray As New BitArray(New Integer() {Me.Value})
        For i As Integer = 1 To Me.NumLeds
            Dim img As Bitmap = ledBlackImage
            If i <= bitArray.Length AndAlso bitArray(i - 1) Then img = ledRedImage

            Dim caption As String = ""
            ' Missing captions draw as empty text, so after ClearCaptions the LEDs show no labels.
            If i <= Me.LedCaptions.Count Then
                caption = Me.LedCaptions(i - 1)
            End If

            g.DrawImage(img, New Rectangle(left, top, imageSize, imageSize))
            ' The caption box starts 2 pixels right of the square image and takes the rest of the
            ' LedWidth cell, centred vertically by the StringFormat.
            g.DrawString(caption, Me.Font, brush, New Rectangle(left + imageSize + 2, top, Me.LedWidth - imageSize - 2, imageSize), stringFormat)

            left += Me.LedWidth
            ' After each full row, left is reset and the next row starts one image height plus
            ' VerticalSpacing lower.
            If i Mod imageCount = 0 Then
                left = MyBase.Padding.Left
                top += imageSize + Me.VerticalSpacing
            End If
        Next
        brush.Dispose()
        stringFormat.Dispose()
        ledRedImage.Dispose()
        ledBlackImage.Dispose()
    End Sub

    ''' <summary>
    ''' Copies the strings into the control's own collection instead of keeping the caller's, so
    ''' later edits to the argument do not change the display.
    ''' </summary>
    Public Sub SetCaptions(ByVal captions As System.Collections.Specialized.StringCollection)
        Me.LedCaptions.Clear()
        For Each s As String In captions
            Me.LedCaptions.Add(s)
        Next
        Invalidate()
    End Sub

    Public Sub ClearCaptions()
        Me.LedCaptions.Clear()
        Me.Invalidate()
    End Sub
End Class

' Stand-in for the Infragistics WinForms controls (UltraButton), written for this program,
' built on plain WinForms.

Namespace Infragistics.Win.Misc

    Public Class UltraButton
        Inherits Button

        Private _appearance As AppearanceBase
        Private _hotTrackAppearance As AppearanceBase
        Private _pressedAppearance As AppearanceBase
        Private _buttonStyle As UIElementButtonStyle
        Private _imageList As ImageList
        Private _imageTransparentColor As Color = Color.Transparent
        Private _hover As Boolean
        Private _pressed As Boolean
        ' Images resolved from keys or made transparent, so hover changes do not copy bitmaps again.
        Private ReadOnly _imageCache As New Dictionary(Of Object, System.Drawing.Image)

        Public Sub New()
            Appearance = Nothing
        End Sub

        Public Property Appearance As AppearanceBase
            Get
                Return _appearance
            End Get
            Set(value As AppearanceBase)
                Hook(_appearance, If(value, New Global.Infragistics.Win.Appearance()))
            End Set
        End Property

        Public Property HotTrackAppearance As AppearanceBase
            Get
                Return _hotTrackAppearance
            End Get
            Set(value As AppearanceBase)
                Hook(_hotTrackAppearance, value)
            End Set
        End Property

        Public Property PressedAppearance As AppearanceBase
            Get
                Return _pressedAppearance
            End Get
            Set(value As AppearanceBase)
                Hook(_pressedAppearance, value)
            End Set
        End Property

        Public Property ButtonStyle As UIElementButtonStyle
            Get
                Return _buttonStyle
            End Get
            Set(value As UIElementButtonStyle)
                ' Only Flat changes the drawing here, and Default and Button3D both give the
                ' standard Windows button. Infragistics draws each button style in its own way.
                _buttonStyle = value
                If value = UIElementButtonStyle.Flat Then
                    FlatStyle = FlatStyle.Flat
                    FlatAppearance.BorderSize = 0
                Else
                    FlatStyle = FlatStyle.Standard
                End If
            End Set
        End Property

        Public Shadows Property ImageList As ImageList
            Get
                Return _imageList
            End Get
            Set(value As ImageList)
                _imageList = value
                _imageCache.Clear()
                UpdateImage()
            End Set
        End Property

        Public Property ImageTransparentColor As Color
            Get
                Return _imageTransparentColor
            End Get
            Set(value As Color)
                _imageTransparentColor = value
                _imageCache.Clear()
                UpdateImage()
            End Set
        End Property

        Public Property ShowFocusRect As Boolean = True

        ' Kept for the designer; plain Button draws no separate outline.
        Public Property ShowOutline As Boolean = True

        Protected Overrides ReadOnly Property ShowFocusCues As Boolean
            Get
                Return ShowFocusRect AndAlso MyBase.ShowFocusCues
            End Get
        End Property

        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            MyBase.OnMouseEnter(e)
            _hover = True
            UpdateImage()
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            MyBase.OnMouseLeave(e)
            _hover = False
            UpdateImage()
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            _pressed = (e.Button = MouseButtons.Left)
            UpdateImage()
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            _pressed = False
            UpdateImage()
        End Sub

        Private Sub Hook(ByRef field As AppearanceBase, value As AppearanceBase)
            If field IsNot Nothing Then RemoveHandler field.Changed, AddressOf AppearanceChanged
            field = value
            If field IsNot Nothing Then AddHandler field.Changed, AddressOf AppearanceChanged
            UpdateImage()
        End Sub

        Private Sub AppearanceChanged(sender As Object, e As EventArgs)
            UpdateImage()
        End Sub

        ''' <summary>
        ''' Only Image, ImageHAlign and ImageVAlign are taken from the appearances here. ForeColor,
        ''' FontData, AlphaLevel and the text alignment are ignored, whereas Infragistics applies
        ''' them to the button.
        ''' </summary>
        Private Sub UpdateImage()
            Dim img As System.Drawing.Image = Nothing
            If _pressed Then img = ResolveImage(_pressedAppearance)
            If img Is Nothing AndAlso _hover Then img = ResolveImage(_hotTrackAppearance)
            If img Is Nothing Then img = ResolveImage(_appearance)
            Image = img

            Dim app = TryCast(_appearance, Global.Infragistics.Win.Appearance)
            Dim col As Integer = 2, row As Integer = 16
            If app IsNot Nothing Then
                If app.ImageHAlign = HAlign.Left Then col = 1
                If app.ImageHAlign = HAlign.Right Then col = 4
                If app.ImageVAlign = VAlign.Top Then row = 1
                If app.ImageVAlign = VAlign.Bottom Then row = 256
            End If
            ' ContentAlignment values are a column bit (1, 2, 4) times a row factor (1, 16, 256).
            ImageAlign = CType(col * row, ContentAlignment)
            Invalidate()
        End Sub

        Private Function ResolveImage(app As AppearanceBase) As System.Drawing.Image
            If app Is Nothing OrElse app.Image Is Nothing Then Return Nothing
            Dim key = app.Image
            Dim result As System.Drawing.Image = Nothing
            If _imageCache.TryGetValue(key, result) Then Return result

            If TypeOf key Is String Then
                If _imageList IsNot Nothing AndAlso _imageList.Images.ContainsKey(CStr(key)) Then
                    result = _imageList.Images(CStr(key))
                End If
            Else
                result = TryCast(key, System.Drawing.Image)
            End If
            If result IsNot Nothing AndAlso _imageTransparentColor <> Color.Transparent AndAlso Not _imageTransparentColor.IsEmpty Then
                Dim bmp As New Bitmap(result)
                bmp.MakeTransparent(_imageTransparentColor)
                result = bmp
            End If
            If result IsNot Nothing Then _imageCache(key) = result
            Return result
        End Function
    End Class

End Namespace

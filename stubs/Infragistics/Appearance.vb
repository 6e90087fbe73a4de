' Stand-in for the Infragistics WinForms controls (appearance objects and shared enums),
' written for this program, built on plain WinForms.

Namespace Infragistics.Win

    Public Enum HAlign
        [Default]
        Left
        Center
        Right
    End Enum

    Public Enum VAlign
        [Default]
        Top
        Middle
        Bottom
    End Enum

    Public Enum UIElementButtonStyle
        [Default]
        Flat
        Button3D
    End Enum

    Public Enum UIElementBorderStyle
        [Default]
        None
        Solid
    End Enum

    Public Enum DefaultableBoolean
        [Default]
        [True]
        [False]
    End Enum

    Public MustInherit Class AppearanceBase
        Private _image As Object

        ' Controls subscribe to this to repaint when the image is swapped at run time.
        Public Event Changed As EventHandler

        ' An Image, or a String key into the owning control's ImageList.
        Public Property Image As Object
            Get
                Return _image
            End Get
            Set(value As Object)
                _image = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

    Public Class FontData
        Public Property Name As String
        Public Property SizeInPoints As Single
    End Class

    Public Class Appearance
        Inherits AppearanceBase

        Public ReadOnly Property FontData As New FontData
        Public Property AlphaLevel As Short
        Public Property ImageHAlign As HAlign
        Public Property ImageVAlign As VAlign
        Public Property ForeColor As Color
        ' "Left", "Center" or "Right".
        Public Property TextHAlignAsString As String = ""
        ' "Top", "Middle" or "Bottom".
        Public Property TextVAlignAsString As String = ""
    End Class

End Namespace

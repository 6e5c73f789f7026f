' Holds the state of one on-screen element: position, size, visibility, a freeze flag, colours, an
' image, an image file path and a caption. Each property only reads or writes its field, so
' nothing here draws, loads a file or checks values. A new instance is a 10 by 10 element at 0,0,
' visible and not frozen, with white "NoText" on blue and no image.
Imports System.Drawing

Public Class TVisualObject

    ''' <summary>
    ''' The path is stored independently of _Image. Setting it does not load the file, and assigning
    ''' Image does not update it.
    ''' </summary>
    Private _ImageFile As String
    ''' <summary>
    ''' Left and Top have no initializer, so they start at 0. Negative or out-of-range positions are
    ''' accepted as given.
    ''' </summary>
    Private _Left As Single
    Private _Top As Single
    ''' <summary>
    ''' No lower bound is enforced, so a zero or negative width or height is stored as is.
    ''' </summary>
    Private _Width As Single = 10.0F
    Private _Height As Single = 10.0F
    Private _Visible As Boolean = True
    Private _Freeze As Boolean = False
    Private _BackColor As Color = Color.Blue
    Private _ForeColor As Color = Color.White
    ''' <summary>
    ''' The property holds a reference to the caller's Image object. The object is shared with the
    ''' caller, not copied.
    ''' </summary>
    Private _Image As System.Drawing.Image = Nothing
    Private _Text As String = "NoText"

    Public Property ImageFile() As String
        Get
            Return _ImageFile
        End Get
        Set(ByVal value As String)
            _ImageFile = value
        End Set
    End Property

    Public Property Left() As Single
        Get
            Return _Left
        End Get
        Set(ByVal value As Single)
            _Left = value
        End Set
    End Property

    Public Property Top() As Single
        Get
            Return _Top
        End Get
        Set(ByVal value As Single)
            _Top = value
        End Set
    End Property

    Public Property Width() As Single
        Get
            Return _Width
        End Get
        Set(ByVal value As Single)
            _Width = value
        End Set
    End Property

    Public Property Height() As Single
        Get
            Return _Height
        End Get
        Set(ByVal value As Single)
            _Height = value
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return _Visible
        End Get
        Set(ByVal value As Boolean)
            _Visible = value
        End Set
    End Property

    Public Property Freeze() As Boolean
        Get
            Return _Freeze
        End Get
        Set(ByVal value As Boolean)
            _Freeze = value
        End Set
    End Property

    Public Property BackColor() As Color
        Get
            Return _BackColor
        End Get
        Set(ByVal value As Color)
            _BackColor = value
        End Set
    End Property

    Public Property ForeColor() As Color
        Get
            Return _ForeColor
        End Get
        Set(ByVal value As Color)
            _ForeColor = value
        End Set
    End Property

    Public Property Image() As System.Drawing.Image
        Get
            Return _Image
        End Get
        Set(ByVal value As System.Drawing.Image)
            _Image = value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
        End Set
    End Property


End Class

' Defines a panel with reduced flicker and the objects placed on it, each of which stores its own
' position, size, text and command settings and copies them onto a WinForms control it owns in
' VisibleObject. The base class holds the shared settings and writes or reads them as attributes
' of an XML node. The button and picture subclasses call the base first and then handle their own
' attributes. Their setters push each change straight to the owned control, and after FromXML each
' subclass copies the loaded values onto the control again.
Imports System.Windows.Forms
Imports FennoZa

Public Class TLivePanel
    Inherits System.Windows.Forms.Panel
    Public Sub New()
        ' With UserPaint and AllPaintingInWmPaint, all drawing is done during WM_PAINT and the
        ' separate background erase is skipped; OptimizedDoubleBuffer draws to an off-screen
        ' buffer first. UpdateStyles applies the new style bits to the window that already exists.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        Me.DoubleBuffered = True
        Me.UpdateStyles()
    End Sub
End Class

Public Class TLivePanelBaseControl

    ''' <summary>
    ''' Each new instance gets a fresh GUID string, and FromXML replaces it with the saved one so
    ''' that the identity survives a save and load.
    ''' </summary>
    Public Property GUID As String = System.Guid.NewGuid.ToString
    Public Property OnPageID As Integer
    Public Property CommandActivate As TDradatoNetworkConnection.CommandTypeDefines = TDradatoNetworkConnection.CommandTypeDefines.RUN
    Public Property CommandDeactivate As TDradatoNetworkConnection.CommandTypeDefines = TDradatoNetworkConnection.CommandTypeDefines.ABORT
    Public Property EffectContentGUID As String = ""
    Public Overridable Property Text As String = "Unnamed"
    Public Overridable Property Left As Single
    Public Overridable Property Top As Single
    Public Overridable Property Width As Single
    Public Overridable Property Height As Single

    Public Overridable Property Enabled As Boolean

    Public Property Selected As Boolean

    ''' <summary>
    ''' CStr formats the Single values in the current culture and writes the two enum values as
    ''' their underlying numbers, not as their names.
    ''' </summary>
    Public Overridable Sub ToXML(ByVal n As System.Xml.XmlNode)
        xmlio.AddAttribute(n, "GUID", Me.GUID)
        xmlio.AddAttribute(n, "OnPageID", CStr(Me.OnPageID))
        xmlio.AddAttribute(n, "CommandActivate", CStr(Me.CommandActivate))
        xmlio.AddAttribute(n, "CommandDeactivate", CStr(Me.CommandDeactivate))
        xmlio.AddAttribute(n, "EffectContentGUID", Me.EffectContentGUID)

        xmlio.AddAttribute(n, "Text", Me.Text)
        xmlio.AddAttribute(n, "Left", CStr(Me.Left))
        xmlio.AddAttribute(n, "Top", CStr(Me.Top))
        xmlio.AddAttribute(n, "Width", CStr(Me.Width))
        xmlio.AddAttribute(n, "Height", CStr(Me.Height))

    End Sub

    ''' <summary>
    ''' The attributes are read in the same order as ToXML writes them. Subclasses call this first
    ''' and then read their own attributes.
    ''' </summary>
    Public Overridable Sub FromXML(ByVal n As System.Xml.XmlNode)

        xmlio.GetAttribute(n, "GUID", Me.GUID)
        xmlio.GetAttribute(n, "OnPageID", Me.OnPageID)
        xmlio.GetAttribute(n, "CommandActivate", Me.CommandActivate)
        xmlio.GetAttribute(n, "CommandDeactivate", Me.CommandDeactivate)
        xmlio.GetAttribute(n, "EffectContentGUID", Me.EffectContentGUID)
        xmlio.GetAttribute(n, "Text", Me.Text)
        xmlio.GetAttribute(n, "Left", Me.Left)
        xmlio.GetAttribute(n, "Top", Me.Top)
        xmlio.GetAttribute(n, "Width", Me.Width)
        xmlio.GetAttribute(n, "Height", Me.Height)

    End Sub

End Class

Public Class TLivePanelButton
    Inherits TLivePanelBaseControl
    Public Property VisibleObject As New CheckBox

    Public Event SwitchOn(ByVal sender As Object)
    Public Event SwitchOff(ByVal sender As Object)
    Public Event MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    ''' <summary>
    ''' A new unchecked color reaches the CheckBox at once only while it is unchecked. For example,
    ''' setting Red while it is checked leaves the checked color showing, and Red appears when
    ''' CheckedChange runs on uncheck.
    ''' </summary>
    Public Property BackColor As Color
        Set(value As Color)
            Me._BackColor = value
            If Not VisibleObject.Checked Then VisibleObject.BackColor = value
        End Set
        Get
            Return Me._BackColor
        End Get
    End Property

    ''' <summary>
    ''' The checked colors are only stored here and are shown the next time the box becomes checked.
    ''' </summary>
    Public Property BackColor_Checked As Color
        Set(value As Color)
            Me._BackColor_Checked = value
        End Set
        Get
            Return Me._BackColor_Checked
        End Get
    End Property

    Public Property ForeColor As Color
        Set(value As Color)
            Me._ForeColor = value
            If Not VisibleObject.Checked Then VisibleObject.ForeColor = value
        End Set
        Get
            Return Me._ForeColor
        End Get
    End Property

    Public Property ForeColor_Checked As Color
        Set(value As Color)
            Me._ForeColor_Checked = value
        End Set
        Get
            Return Me._ForeColor_Checked
        End Get
    End Property

    Private _BackColor As Color = System.Drawing.Color.DarkGreen
    Private _BackColor_Checked As Color = System.Drawing.Color.Green
    Private _ForeColor As Color = System.Drawing.Color.White
    Private _ForeColor_Checked As Color = System.Drawing.Color.Black

    Public Sub New()

        Me.VisibleObject.Appearance = Appearance.Button
        Me.VisibleObject.AutoSize = False
        Me.VisibleObject.TextAlign = ContentAlignment.MiddleCenter

        Me.VisibleObject.Visible = True
        Me.VisibleObject.Enabled = True
        Me.VisibleObject.Tag = "XC"
        ' These colors match the defaults of _BackColor and _ForeColor, so the control and the
        ' stored colors agree before any setter runs.
        Me.VisibleObject.BackColor = Color.DarkGreen
        Me.VisibleObject.ForeColor = Color.White
        Me.VisibleObject.UseVisualStyleBackColor = False


        Me.VisibleObject.FlatStyle = Windows.Forms.FlatStyle.Popup
        ' The hover color is copied once, so later BackColor changes don't update it.
        Me.VisibleObject.FlatAppearance.MouseOverBackColor = Me.VisibleObject.BackColor


        ' Both handlers forward events with Me as the sender, so listeners receive this wrapper
        ' object rather than the CheckBox.
        AddHandler Me.VisibleObject.CheckedChanged, AddressOf CheckedChange
        AddHandler Me.VisibleObject.MouseUp, AddressOf MouseButtonUP
    End Sub

    ''' <summary>
    ''' CheckedChanged fires whenever Checked changes, including changes made in code, so SwitchOn
    ''' and SwitchOff also follow programmatic toggles. In both cases the colors are swapped before
    ''' the event is raised.
    ''' </summary>
    Private Sub CheckedChange(ByVal sender As Object, ByVal e As System.EventArgs)

        If Me.VisibleObject.Checked Then
            Me.VisibleObject.BackColor = Me._BackColor_Checked
            Me.VisibleObject.ForeColor = Me._ForeColor_Checked
            RaiseEvent SwitchOn(Me)
        Else
            Me.VisibleObject.BackColor = Me._BackColor
            Me.VisibleObject.ForeColor = Me._ForeColor
            RaiseEvent SwitchOff(Me)
        End If

    End Sub

    Private Sub MouseButtonUP(ByVal sender As Object, ByVal e As MouseEventArgs)
        RaiseEvent MouseUp(Me, e)
    End Sub

    ''' <summary>
    ''' The Single is stored as it is, but the control receives CInt(value), which rounds half to
    ''' even. For example, 10.5 becomes 10 and 11.5 becomes 12, so the stored and shown positions
    ''' can differ by up to half a pixel.
    ''' </summary>
    Public Overrides Property Left As Single
        Set(value As Single)
            MyBase.Left = value
            Me.VisibleObject.Left = CInt(value)
        End Set
        Get
            Return MyBase.Left
        End Get
    End Property

    Public Overrides Property Top As Single
        Set(value As Single)
            MyBase.Top = value
            Me.VisibleObject.Top = CInt(value)
        End Set
        Get
            Return MyBase.Top
        End Get
    End Property

    Public Overrides Property Height As Single
        Set(value As Single)
            MyBase.Height = value
            Me.VisibleObject.Height = CInt(value)
        End Set
        Get
            Return MyBase.Height
        End Get
    End Property

    Public Overrides Property Width As Single
        Set(value As Single)
            MyBase.Width = value
            Me.VisibleObject.Width = CInt(value)
        End Set
        Get
            Return MyBase.Width
        End Get
    End Property

    ''' <summary>
    ''' The Nothing check covers a call to the setter before VisibleObject has been created.
    ''' </summary>
    Public Overrides Property Text As String
        Set(value As String)
            MyBase.Text = value
            If Not Me.VisibleObject Is Nothing Then
                Me.VisibleObject.Text = value
            End If
        End Set
        Get
            Return MyBase.Text
        End Get
    End Property

    Public Overrides Property Enabled As Boolean
        Set(value As Boolean)
            MyBase.Enabled = value
            Me.VisibleObject.Enabled = value
        End Set
        Get
            Return MyBase.Enabled
        End Get
    End Property

    ''' <summary>
    ''' ToArgb packs alpha, red, green and blue into one signed Int32, so opaque colors are stored
    ''' as negative numbers. For example, White is -1.
    ''' </summary>
    Public Overrides Sub ToXML(n As System.Xml.XmlNode)

        MyBase.ToXML(n)
        xmlio.AddAttribute(n, "BackColor", CStr(Me.BackColor.ToArgb))
        xmlio.AddAttribute(n, "ForeColor", CStr(Me.ForeColor.ToArgb))
        xmlio.AddAttribute(n, "BackColor_Checked", CStr(Me.BackColor_Checked.ToArgb))
        xmlio.AddAttribute(n, "ForeColor_Checked", CStr(Me.ForeColor_Checked.ToArgb))

    End Sub

    Public Overrides Sub FromXML(n As System.Xml.XmlNode)

        MyBase.FromXML(n)
        ' These locals start with the same colors as the field defaults.
        Dim BackColor As Integer = System.Drawing.Color.DarkGreen.ToArgb
        Dim ForeColor As Integer = System.Drawing.Color.White.ToArgb
        xmlio.GetAttribute(n, "BackColor", BackColor)
        xmlio.GetAttribute(n, "ForeColor", ForeColor)

        Me.BackColor = Color.FromArgb(BackColor)
        Me.ForeColor = Color.FromArgb(ForeColor)

        ' The same locals are reused without being reset, so they start from the values left by
        ' the unchecked reads above.
        xmlio.GetAttribute(n, "BackColor_Checked", BackColor)
        xmlio.GetAttribute(n, "ForeColor_Checked", ForeColor)
        Me.BackColor_Checked = Color.FromArgb(BackColor)
        Me.ForeColor_Checked = Color.FromArgb(ForeColor)

        ' These lines copy the loaded geometry and text onto the CheckBox directly, whatever the
        ' base FromXML did through the properties. After Enabled is mirrored, the control is then
        ' set to enabled and visible.
        Me.VisibleObject.Left = CInt(Me.Left)
        Me.VisibleObject.Top = CInt(Me.Top)
        Me.VisibleObject.Width = CInt(Me.Width)
        Me.VisibleObject.Height = CInt(Me.Height)
        Me.VisibleObject.Enabled = Me.Enabled
        Me.VisibleObject.Text = Me.Text
        Me.VisibleObject.Enabled = True
        Me.VisibleObject.Visible = True

    End Sub
End Class

''' <summary>
''' Works like the button but shows a stretched background image taken from PictureFilename, with no
''' check state or colors of its own.
''' </summary>
Public Class TLivePanelPicture
    Inherits TLivePanelBaseControl
    Public Property VisibleObject As New PictureBox
    Public Property PictureFilename As String

    Public Sub New()

        Me.VisibleObject.Visible = True
        Me.VisibleObject.Enabled = True
        Me.VisibleObject.Tag = "XC"
        Me.VisibleObject.BackColor = Color.Black
        Me.VisibleObject.ForeColor = Color.White
        Me.VisibleObject.BackgroundImageLayout = ImageLayout.Stretch

    End Sub

    Public Overrides Property Left As Single
        Set(value As Single)
            MyBase.Left = value
            Me.VisibleObject.Left = CInt(value)
        End Set
        Get
            Return MyBase.Left
        End Get
    End Property

    Public Overrides Property Top As Single
        Set(value As Single)
            MyBase.Top = value
            Me.VisibleObject.Top = CInt(value)
        End Set
        Get
            Return MyBase.Top
        End Get
    End Property

    Public Overrides Property Height As Single
        Set(value As Single)
            MyBase.Height = value
            Me.VisibleObject.Height = CInt(value)
        End Set
        Get
            Return MyBase.Height
        End Get
    End Property

    Public Overrides Property Width As Single
        Set(value As Single)
            MyBase.Width = value
            Me.VisibleObject.Width = CInt(value)
        End Set
        Get
            Return MyBase.Width
        End Get
    End Property

    Public Overrides Property Enabled As Boolean
        Set(value As Boolean)
            MyBase.Enabled = value
            Me.VisibleObject.Enabled = value
        End Set
        Get
            Return MyBase.Enabled
        End Get
    End Property

    ''' <summary>
    ''' Only the file name is saved, not the image data, so FromXML reloads the picture from that
    ''' path.
    ''' </summary>
    Public Overrides Sub ToXML(n As System.Xml.XmlNode)
        MyBase.ToXML(n)
        xmlio.AddAttribute(n, "PictureFilename", Me.PictureFilename)
    End Sub

    ''' <summary>
    ''' If loading the image throws for any reason, such as a missing file or an empty name, the
    ''' exception is swallowed and BackgroundImage keeps its previous value. Loading continues with
    ''' the rest of the settings.
    ''' </summary>
    Public Overrides Sub FromXML(n As System.Xml.XmlNode)
        MyBase.FromXML(n)

        xmlio.GetAttribute(n, "PictureFilename", Me.PictureFilename)
        ' The picture is read as Add Picture reads it: a clone, so the file is not kept locked.
        Try
            Dim FromImage As Image = Image.FromFile(Me.PictureFilename)
            Me.VisibleObject.BackgroundImage = CType(FromImage.Clone(), Image)
            FromImage.Dispose()
        Catch ex As Exception
        End Try
        ' As in the button, the stored values are copied onto the PictureBox again, and it is then
        ' set to enabled and visible.
        Me.VisibleObject.Left = CInt(Me.Left)
        Me.VisibleObject.Top = CInt(Me.Top)
        Me.VisibleObject.Width = CInt(Me.Width)
        Me.VisibleObject.Height = CInt(Me.Height)
        Me.VisibleObject.Enabled = Me.Enabled
        Me.VisibleObject.Text = Me.Text
        Me.VisibleObject.Enabled = True
        Me.VisibleObject.Visible = True
    End Sub

End Class

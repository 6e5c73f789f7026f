' Wraps a vertical fader with a name box, number label, percentage label and grand-master
' selector, and passes user actions to the host through events. Scrolling updates the percentage
' and raises FaderScroll. Releasing the mouse raises AfterChangeValue. Validating the name or
' selector text raises ChangeMasterName or ChangeGrandmasterID. Grand-master mode hides the
' selector and tints the background by MasterNumber. The GM/VM label prefix is chosen only in the
' MasterNumber setter, so FaderIsGrandMaster must be set first.
Imports System.ComponentModel

Public Class VirtualMasterFader


    Private _Number As Integer
    Private _GMNumber As Integer = 1

    Private _IsGrandMaster As Boolean = False

    Public Event FaderScroll(ByVal sender As Object, ByVal newValue As Integer)
    Public Event ChangeGrandmasterID(ByVal sender As Object, ByVal newGrandmasterID As Integer)
    Public Event ChangeMasterName(ByVal sender As Object, ByVal NewName As String)
    Public Event AfterChangeValue(ByVal sender As Object)


    Public Property FaderIsGrandMaster() As Boolean
        Get
            Return _IsGrandMaster
        End Get
        Set(ByVal value As Boolean)
            ' Setting False does not show the selector again or reset the background colour.
            _IsGrandMaster = value
            If _IsGrandMaster = True Then
                Me.txtGrandMaster.Visible = False
            End If
            If _IsGrandMaster = True Then
                Me.BackColor = GetGrandMasterColor(_Number)
            End If
        End Set
    End Property

    Public Property MasterName() As String
        Get
            Return Me.txtVMName.Text
        End Get
        Set(ByVal value As String)
            Me.txtVMName.Text = value
        End Set
    End Property


    Public Property MasterNumber() As Integer
        Get
            Return _Number
        End Get
        Set(ByVal value As Integer)
            _Number = value
            ' The prefix reflects the grand-master flag at the moment the number is set.
            If _IsGrandMaster = False Then
                Me.lblVMNumber.Text = "VM-" & _Number
            Else
                Me.lblVMNumber.Text = "GM-" & _Number
            End If
            If _IsGrandMaster = True Then
                Me.BackColor = GetGrandMasterColor(_Number)
            End If
        End Set
    End Property

    Public Property GrandMasterNumber() As Integer
        Get
            Return _GMNumber
        End Get
        Set(ByVal value As Integer)
            ' Keeps the grand-master index within the four colours that GetGrandMasterColor
            ' defines.
            If value < 1 Then value = 1
            If value > 4 Then value = 4
            _GMNumber = value

            Me.txtGrandMaster.Text = value

            txtGrandMaster.BackColor = GetGrandMasterColor(value)

        End Set
    End Property
    ''' <summary>
    ''' Indexes outside 1 to 4 match no branch and yield the default Color value.
    ''' </summary>
    Private Function GetGrandMasterColor(ByVal Index As Integer) As Color

        If Index = 1 Then Return Color.FromArgb(80, 0, 0)
        If Index = 2 Then Return Color.FromArgb(0, 80, 0)
        If Index = 3 Then Return Color.FromArgb(0, 0, 80)
        If Index = 4 Then Return Color.FromArgb(80, 80, 0)

    End Function

    Public Property Value() As Integer
        Get
            Return Me.XFaderVertical1.Value
        End Get
        Set(ByVal value As Integer)
            Me.XFaderVertical1.Value = value
            ' Multiplying by 100/255 and truncating shows a percentage, e.g. 255 gives 100 and 128
            ' gives 50.
            Me.lblValue.Text = Int(0.39215686274509803 * (value))
        End Set
    End Property

    Private Sub XFaderVertical1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles XFaderVertical1.MouseUp
        RaiseEvent AfterChangeValue(Me)
    End Sub

    ''' <summary>
    ''' This fires while dragging, whereas AfterChangeValue only fires on mouse release.
    ''' </summary>
    Private Sub XFaderVertical1_OnScrollFader(ByVal sender As Object) Handles XFaderVertical1.OnScrollFader

        Me.lblValue.Text = Int(0.39215686274509803 * (Me.XFaderVertical1.Value))
        RaiseEvent FaderScroll(Me, XFaderVertical1.Value)

    End Sub

    Private Sub txtGrandMaster_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtGrandMaster.Validating
        Dim NewVal As Integer
        ' Val reads the leading numeric part of the text. Non-numeric text gives 0, which the
        ' clamp turns into 1.
        NewVal = Val(sender.text)
        If NewVal < 1 Then NewVal = 1
        If NewVal > 4 Then NewVal = 4
        GrandMasterNumber = NewVal

        ' Raised on every validation with the clamped value, even when the number is unchanged.
        RaiseEvent ChangeGrandmasterID(Me, NewVal)
    End Sub

    Private Sub txtVMName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVMName.TextChanged

    End Sub

    Private Sub txtVMName_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtVMName.Validating
        ' Fires on each validation, not on every keystroke, so the host sees only the finished
        ' name.
        RaiseEvent ChangeMasterName(Me, Me.txtVMName.Text)
    End Sub

    Private Sub XFaderVertical1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XFaderVertical1.Load

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
End Class

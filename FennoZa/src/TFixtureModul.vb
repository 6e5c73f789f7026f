' Groups fixtures into a module so that moving, rotating or hiding the module carries its child
' fixtures along. The overridden X/Y/Z and RotX/RotY/RotZ setters don't store the value
' themselves. They pass the new absolute value to TranslateChilds or RotateChilds, which work out
' the change from the value stored in MyBase, apply that change to each child, and only then write
' the new value into MyBase. Each child's ChangePropertyFromModule flag is raised while the module
' writes its properties and lowered afterwards.
Imports Microsoft.DirectX

Public Class TFixtureModul
    Inherits TFixture


    Public TEMP_OpenModule As Boolean
    ''' <summary>
    ''' Child fixtures keep absolute positions, so the module shifts or turns them by its own change
    ''' rather than by stored offsets.
    ''' </summary>
    Private _FixturesInModul As List(Of TFixture)
    Public Property FixturesInModul() As List(Of TFixture)
        Get
            Return _FixturesInModul
        End Get
        Set(ByVal value As List(Of TFixture))
            _FixturesInModul = value
        End Set
    End Property

    ''' <summary>
    ''' Writes through MyBase so the overridden setters, which would move children, aren't used
    ''' while the module is being created.
    ''' </summary>
    Public Sub New(ByVal InitPosX As Single, ByVal InitPosY As Single, ByVal InitPosZ As Single)
        Me.FixturesInModul = New List(Of TFixture)
        MyBase.X = InitPosX
        MyBase.Y = InitPosY
        MyBase.Z = InitPosZ
    End Sub

    ''' <summary>
    ''' The clone gets a fresh empty list, so it starts with no children instead of sharing the
    ''' original's list.
    ''' </summary>
    Public Overrides Function Clone() As Object
        'Flat Copy
        Dim newClon As TFixtureModul = CType(MyBase.Clone, TFixtureModul)
        'DeepCopy
        newClon.FixturesInModul = New List(Of TFixture)
        Return newClon
    End Function

#Region "MoveModulChild"
    Public Overrides Property RotX() As Single
        Get
            Return MyBase.RotX
        End Get
        Set(ByVal value As Single)
            Dim vRotDif As Single
            vRotDif = value - MyBase.RotX
            RotateChilds(New Vector3(value, MyBase.RotY, MyBase.RotZ))
        End Set
    End Property
    Public Overrides Property RotY() As Single
        Get
            Return MyBase.RotY
        End Get
        Set(ByVal value As Single)
            RotateChilds(New Vector3(MyBase.RotX, value, MyBase.RotZ))
        End Set
    End Property
    Public Overrides Property RotZ() As Single
        Get
            Return MyBase.RotZ
        End Get
        Set(ByVal value As Single)
            Dim vRotDif As Single
            vRotDif = value - MyBase.RotZ
            RotateChilds(New Vector3(MyBase.RotX, MyBase.RotY, value))
        End Set
    End Property
    ''' <summary>
    ''' Setting X, Y or Z passes the full new position. For example, with the module at X=10,
    ''' setting X=15 moves every child by +5 on X.
    ''' </summary>
    Public Overrides Property X() As Single
        Get
            Return MyBase.X
        End Get
        Set(ByVal value As Single)
            TranslateChilds(New TVector3D(value, MyBase.Y, MyBase.Z))
        End Set
    End Property
    Public Overrides Property Y() As Single
        Get
            Return MyBase.Y
        End Get
        Set(ByVal value As Single)
            TranslateChilds(New TVector3D(MyBase.X, value, MyBase.Z))
        End Set
    End Property
    Public Overrides Property Z() As Single
        Get
            Return MyBase.Z
        End Get
        Set(ByVal value As Single)
            TranslateChilds(New TVector3D(MyBase.X, MyBase.Y, value))
        End Set
    End Property
#End Region
    ''' <summary>
    ''' The module's visibility is copied onto every child, replacing each child's own setting.
    ''' </summary>
    Public Overrides Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
            ChangeVisible(value)
        End Set
    End Property

    ''' <summary>
    ''' vRotationDif holds the new absolute rotation in degrees, not a difference. If the list is
    ''' Nothing, nothing is stored and the module keeps its old rotation.
    ''' </summary>
    Private Sub RotateChilds(ByVal vRotationDif As Vector3)
        If Me.FixturesInModul Is Nothing Then Exit Sub

        Dim vVektorChild As Vector3
        Dim vVektorModul, vRotVektorChild As Vector3
        Dim vNewPosChild As Vector3
        Dim vRotationVector As Vector3

        Dim vRotXDif, vRotYDif, vRotZDif As Single
        For Each CurChild As TFixture In Me.FixturesInModul
            CurChild.ChangePropertyFromModule = True

            vRotVektorChild = New Vector3(CurChild.RotX, CurChild.RotY, CurChild.RotZ)

            ' Taken against the module's current rotation, so adding it below keeps the child's
            ' rotation relative to the module.
            vRotXDif = vRotationDif.X - MyBase.RotX
            vRotYDif = vRotationDif.Y - MyBase.RotY
            vRotZDif = vRotationDif.Z - MyBase.RotZ
            vRotationVector = New Vector3(vRotXDif, vRotYDif, vRotZDif)

            ' Divides by 180/π to turn degrees into radians for Tools.RotateVector; for example, a
            ' 90° change becomes about 1.5708. The Y angle also has its sign flipped.
            vRotationVector = New Vector3(CSng(vRotationVector.X / 57.29577951308232), CSng(-vRotationVector.Y / 57.29577951308232), CSng(vRotationVector.Z / 57.29577951308232))

            vVektorModul = New Vector3(MyBase.X, MyBase.Y, MyBase.Z)
            vVektorChild = New Vector3(CurChild.X, CurChild.Y, CurChild.Z)
            ' The module's position and the child's position are passed with the radian angles,
            ' and the result replaces the child's position.
            vNewPosChild = Tools.RotateVector(vVektorModul, vVektorChild, vRotationVector)
            CurChild.X = vNewPosChild.X
            CurChild.Y = vNewPosChild.Y
            CurChild.Z = vNewPosChild.Z

            ' The change is added in degrees, not radians. If a child is itself a TFixtureModul,
            ' its overridden setters pass the move on to its own children.
            CurChild.RotX = CurChild.RotX + vRotXDif
            CurChild.RotY = CurChild.RotY + vRotYDif
            CurChild.RotZ = CurChild.RotZ + vRotZDif

            CurChild.ChangePropertyFromModule = False
        Next
        ' Stored only after the loop, because every child's difference is taken against MyBase.
        ' Writing earlier would give later children a zero change.
        MyBase.RotX = vRotationDif.X
        MyBase.RotY = vRotationDif.Y
        MyBase.RotZ = vRotationDif.Z
    End Sub
    Private Sub TranslateChilds(ByVal vPosDif As TVector3D)
        If Me.FixturesInModul Is Nothing Then Exit Sub

        Dim vPosDifChild As Single
        Dim vPosDifChildY As Single
        Dim vPosDifChildZ As Single
        For Each CurChild As TFixture In Me.FixturesInModul
            CurChild.ChangePropertyFromModule = True
            vPosDifChild = vPosDif.X - MyBase.X
            vPosDifChildY = vPosDif.Y - MyBase.Y
            vPosDifChildZ = vPosDif.Z - MyBase.Z

            CurChild.X = CurChild.X + vPosDifChild
            CurChild.Y = CurChild.Y + vPosDifChildY
            CurChild.Z = CurChild.Z + vPosDifChildZ
            CurChild.ChangePropertyFromModule = False

        Next
        ' As in RotateChilds, the new position is stored after all children are shifted, so each
        ' one gets the same delta.
        MyBase.X = vPosDif.X
        MyBase.Y = vPosDif.Y
        MyBase.Z = vPosDif.Z
    End Sub

    Private Sub ChangeVisible(ByVal vData As Boolean)
        If Me.FixturesInModul Is Nothing Then Exit Sub

        For Each CurChild As TFixture In Me.FixturesInModul
            CurChild.Visible = vData
        Next
    End Sub
End Class

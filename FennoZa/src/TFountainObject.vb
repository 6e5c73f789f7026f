' Holds a fountain's settings, its pipe points and its child objects. System.ComponentModel
' attributes decide which properties a property grid shows, and under which category and label.
' Clone copies the child list and the pipe points, so the copy shares neither list with the
' original. GetNozzles and FindNozzle walk the child tree depth-first, collecting every TNozzle
' reached through non-nozzle children. The pipe points go out through GetPipeXMLString and come
' back through CreatePipeFromXMLString as semicolon-separated x;y;z triples, with Z negated on
' both sides so a round trip restores the original values.
Imports System.ComponentModel

Public Class TFountainObject
    Inherits TNullObject
    ''' <summary>
    ''' Eight UInt32 identifiers, one per channel name (blue, bypass, green, pump, pump speed, red,
    ''' strobe, valve); their properties only store and return them, with no checks.
    ''' </summary>
    Private _UID_Blue As UInt32
    Private _UID_ByPass As UInt32
    Private _UID_Green As UInt32
    Private _UID_Pump As UInt32
    Private _UID_PumpSpeed As UInt32
    Private _UID_Red As UInt32
    Private _UID_Strobe As UInt32
    Private _UID_Valve As UInt32

    'Accesseble Datas
    Private _Laminar As Boolean
    Private _Raughness As Single
    Private _ZoomFountain As Boolean
    Private _IsGraphicWaterScreen As Boolean
    Private _PowerFactor As Single
    Private _IsProjectedWaterScreen As Boolean
    Private _UseDependencyLight As Boolean
    Private _InPowerDelay As Single
    Private _OutPowerDelay As Single
    Private _RandomPowerFactor As Single
    Private _PipeDiameter As Single

    ''' <summary>
    ''' PointList is what the pipe string methods read and write. Lenght, Radius, PipeType, Width
    ''' and Depth are kept alongside it and hidden from the grid.
    ''' </summary>
    Private _PointList As List(Of TVector3D)
    Private _Lenght As Single
    Private _Radius As Single
    Private _PipeType As TPipeType
    Private _Width As Single
    Private _Depth As Single

    ''' <summary>
    ''' Both constructors set the same defaults and differ only in Name, so a changed default has to
    ''' be changed in both.
    ''' </summary>
    Public Sub New()
        Laminar = False
        Raughness = 1
        ZoomFountain = False
        IsGraphicWaterScreen = False
        PowerFactor = 1
        IsProjectedWaterScreen = False
        UseDependencyLight = True
        InPowerDelay = 0
        OutPowerDelay = 1
        RandomPowerFactor = 0.3
        PipeDiameter = 6
        ' Starts as an empty list so Clone and the pipe string methods can iterate it straight
        ' away.
        PointList = New List(Of TVector3D)
        Lenght = 100
        Radius = 100
        PipeType = TPipeType.ptLine
        Width = 20
        Depth = 20

        ObjectType = TObjectType.FountainObject
        Name = "Fountain"
    End Sub
    Public Sub New(ByVal mName As String)
        Laminar = False
        Raughness = 1
        ZoomFountain = False
        IsGraphicWaterScreen = False
        PowerFactor = 1
        IsProjectedWaterScreen = False
        UseDependencyLight = True
        InPowerDelay = 0
        OutPowerDelay = 1
        RandomPowerFactor = 0.3
        PipeDiameter = 6
        PointList = New List(Of TVector3D)
        Lenght = 100
        Radius = 100
        PipeType = TPipeType.ptLine
        Width = 20
        Depth = 20

        ObjectType = TObjectType.FountainObject
        Name = mName
    End Sub

    ''' <summary>
    ''' Browsable(False) hides a property from a property grid while leaving it available to code.
    ''' </summary>
    <Browsable(False)> _
    Public Property UID_Blue() As UInt32
        Get
            Return _UID_Blue
        End Get
        Set(ByVal value As UInt32)
            _UID_Blue = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property UID_ByPass() As UInt32
        Get
            Return _UID_ByPass
        End Get
        Set(ByVal value As UInt32)
            _UID_ByPass = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property UID_Green() As UInt32
        Get
            Return _UID_Green
        End Get
        Set(ByVal value As UInt32)
            _UID_Green = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property UID_Pump() As UInt32
        Get
            Return _UID_Pump
        End Get
        Set(ByVal value As UInt32)
            _UID_Pump = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property UID_PumpSpeed() As UInt32
        Get
            Return _UID_PumpSpeed
        End Get
        Set(ByVal value As UInt32)
            _UID_PumpSpeed = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property UID_Red() As UInt32
        Get
            Return _UID_Red
        End Get
        Set(ByVal value As UInt32)
            _UID_Red = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property UID_Strobe() As UInt32
        Get
            Return _UID_Strobe
        End Get
        Set(ByVal value As UInt32)
            _UID_Strobe = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property UID_Valve() As UInt32
        Get
            Return _UID_Valve
        End Get
        Set(ByVal value As UInt32)
            _UID_Valve = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Laminar() As Boolean
        Get
            Return _Laminar
        End Get
        Set(ByVal value As Boolean)
            _Laminar = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Raughness() As Single
        Get
            Return _Raughness
        End Get
        Set(ByVal value As Single)
            _Raughness = value
        End Set
    End Property
    ''' <summary>
    ''' CategoryAttribute groups the property in the grid, and DisplayName replaces the label shown
    ''' there. Code still refers to it as ZoomFountain.
    ''' </summary>
    <CategoryAttribute("Type"), _
     DisplayName("Is VarioJet")> _
    Public Property ZoomFountain() As Boolean
        Get
            Return _ZoomFountain
        End Get
        Set(ByVal value As Boolean)
            _ZoomFountain = value
        End Set
    End Property
    <CategoryAttribute("Type"), _
     DisplayName("Is graphical waterscreen")> _
    Public Property IsGraphicWaterScreen() As Boolean
        Get
            Return _IsGraphicWaterScreen
        End Get
        Set(ByVal value As Boolean)
            _IsGraphicWaterScreen = value
        End Set
    End Property
    <CategoryAttribute("Type"), _
     DisplayName("Power (factor)")> _
    Public Property PowerFactor() As Single
        Get
            Return _PowerFactor
        End Get
        Set(ByVal value As Single)
            _PowerFactor = value
        End Set
    End Property
    <CategoryAttribute("Lighting"), _
     DisplayName("Virtual waterscreen projection")> _
    Public Property IsProjectedWaterScreen() As Boolean
        Get
            Return _IsProjectedWaterScreen
        End Get
        Set(ByVal value As Boolean)
            _IsProjectedWaterScreen = value
        End Set
    End Property
    <CategoryAttribute("Lighting"), _
     DisplayName("Use dependency lighting")> _
    Public Property UseDependencyLight() As Boolean
        Get
            Return _UseDependencyLight
        End Get
        Set(ByVal value As Boolean)
            _UseDependencyLight = value
        End Set
    End Property
    <CategoryAttribute("OnOff"), _
 DisplayName("Power up delay (sec.)")> _
Public Property InPowerDelay() As Single
        Get
            Return _InPowerDelay
        End Get
        Set(ByVal value As Single)
            _InPowerDelay = value
        End Set
    End Property
    <CategoryAttribute("OnOff"), _
 DisplayName("Power down delay (sec.)")> _
    Public Property OutPowerDelay() As Single
        Get
            Return _OutPowerDelay
        End Get
        Set(ByVal value As Single)
            _OutPowerDelay = value
        End Set
    End Property
    <CategoryAttribute("Look"), _
 DisplayName("Random power (factor)")> _
    Public Property RandomPowerFactor() As Single
        Get
            Return _RandomPowerFactor
        End Get
        Set(ByVal value As Single)
            _RandomPowerFactor = value
        End Set
    End Property
    <CategoryAttribute("Pipe"), _
 DisplayName("Pipe diameter")> _
    Public Property PipeDiameter() As Single
        Get
            Return _PipeDiameter
        End Get
        Set(ByVal value As Single)
            _PipeDiameter = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property PointList() As List(Of TVector3D)
        Get
            Return _PointList
        End Get
        Set(ByVal value As List(Of TVector3D))
            _PointList = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Lenght() As Single
        Get
            Return _Lenght
        End Get
        Set(ByVal value As Single)
            _Lenght = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Radius() As Single
        Get
            Return _Radius
        End Get
        Set(ByVal value As Single)
            _Radius = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property PipeType() As TPipeType
        Get
            Return _PipeType
        End Get
        Set(ByVal value As TPipeType)
            _PipeType = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Width() As Single
        Get
            Return _Width
        End Get
        Set(ByVal value As Single)
            _Width = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Depth() As Single
        Get
            Return _Depth
        End Get
        Set(ByVal value As Single)
            _Depth = value
        End Set
    End Property

    ''' <summary>
    ''' Declared Shadows rather than Overrides, so which Clone runs depends on the type of the
    ''' reference it is called through.
    ''' </summary>
    Public Shadows Function Clone() As Object
        'Flat Copy
        'Deepcopy since .NET 2.0
        Dim f As TFountainObject = CType(Me.MemberwiseClone(), TFountainObject)
        f.Childs = New List(Of Object)
        For Each vChild As Object In Me.Childs
            ' This is a late-bound call on Object, so each child must expose a Clone method or the
            ' call fails at run time.
            f.Childs.Add(vChild.clone)
        Next
        f.PointList = New List(Of TVector3D)
        For Each vPoint As TVector3D In Me.PointList
            f.PointList.Add(CType(vPoint.Clone, TVector3D))
        Next

        Return f
    End Function
    ''' <summary>
    ''' Anything that shows the object as text shows its Name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function
    ''' <summary>
    ''' Direct children that are TNozzle are added as they are, and any other child is searched
    ''' through FindNozzle. A nozzle's own children are never searched. Every entry in Childs must
    ''' convert to TNullObject for the loop variable, or the loop throws.
    ''' </summary>
    Public Function GetNozzles() As TNozzle()
        Dim vList As List(Of TNozzle) = New List(Of TNozzle)
        Dim vChild As TNullObject
        Dim vNozzles As TNozzle()
        For Each vChild In Me.Childs
            If ((TypeOf vChild Is TNozzle) = False) Then
                vNozzles = FindNozzle(vChild)
                If Not vNozzles Is Nothing Then
                    vList.AddRange(vNozzles)
                End If
            Else
                vList.Add(CType(CObj(vChild), TNozzle))
            End If
        Next
        Return vList.ToArray
    End Function
    ''' <summary>
    ''' Returns an empty array, never Nothing, when no nozzle is found. For each non-nozzle child it
    ''' checks the grandchildren and recurses into the non-nozzle ones, covering the whole subtree
    ''' below non-nozzle objects. For example, with fountain → group → ring → nozzle A, GetNozzles
    ''' calls FindNozzle(group), which scans ring's children and adds nozzle A.
    ''' </summary>
    Private Function FindNozzle(ByVal n As TNullObject) As TNozzle()
        Dim vList As List(Of TNozzle) = New List(Of TNozzle)
        Dim vChild, vChild2 As TNullObject
        Dim vNozzles As TNozzle()
        For Each vChild In n.Childs
            If ((TypeOf vChild Is TNozzle) = False) Then
                For Each vChild2 In vChild.Childs
                    If (TypeOf vChild2 Is TNozzle) Then
                        vList.Add(CType(CObj(vChild2), TNozzle))
                    Else
                        vNozzles = FindNozzle(vChild2)
                        If Not vNozzles Is Nothing Then
                            vList.AddRange(vNozzles)
                        End If
                    End If
                Next
            Else
                vList.Add(CType(CObj(vChild), TNozzle))
            End If
        Next
        Return vList.ToArray
    End Function

    ''' <summary>
    ''' Writes each point as x;y;-z, joining triples with ';' and leaving no trailing separator. For
    ''' example, points (1,2,3) and (4,5,6) give 1;2;-3;4;5;-6. CStr uses the current culture's
    ''' decimal separator.
    ''' </summary>
    Public Function GetPipeXMLString() As String
        Try
            Dim vString As String = ""
            For i As Integer = 0 To Me.PointList.Count - 1
                vString += CStr(Me.PointList(i).X) + ";"
                vString += CStr(Me.PointList(i).Y) + ";"
                vString += CStr(Me.PointList(i).Z * -1)
                If (i < Me.PointList.Count - 1) Then
                    vString += ";"
                End If
            Next
            Return vString
        Catch ex As Exception
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Clears the existing points first, so a failed parse leaves the list empty or only partly
    ''' filled.
    ''' </summary>
    Public Sub CreatePipeFromXMLString(ByVal xmlString As String)
        Me.PointList.Clear()
        Dim vParts() As String

        Dim vX, vY, vZ As String
        Dim vPoint As TVector3D
        Try
            vParts = Split(xmlString, ";")

            ' Steps through whole triples only, and one or two leftover parts at the end are
            ' ignored. For example, 1;2;-3;4 yields just the point (1,2,3).
            For i As Integer = 0 To vParts.Length - 3 Step 3
                vX = vParts(i + 0)
                vY = vParts(i + 1)
                vZ = vParts(i + 2)
                ' Negating Z again undoes GetPipeXMLString. CSng parses with the current culture,
                ' and text it cannot convert throws into the empty Catch, which keeps the points
                ' read so far.
                vPoint = New TVector3D(CSng(vX), CSng(vY), CSng(vZ) * -1)
                Me.PointList.Add(vPoint)
            Next
        Catch ex As Exception

        End Try
    End Sub

End Class

' Maps motors, fountains and nozzles to and from attributes on an XmlNode, one attribute per
' field. Each routine first hands the node to the matching NullObject routine for the shared base
' fields, then adds or reads its own attributes on that same node. The ToXML routines write onto a
' node the caller supplies, and the FromXML routines fill the caller's object through ByRef. The
' attribute names are the stored format, so a reader and its writer must use identical strings,
' including the spellings Raughness, Lenght and IsGraphicWaterscreen.
Imports System.Xml

Partial Public Class FileIO
    ''' <summary>
    ''' Fills a motor from the attributes of n, first the base fields through NullObjectFromXML and
    ''' then each motor setting by its attribute name.
    ''' </summary>
    Private Shared Sub MotorObjectFromXML(ByVal n As XmlNode, ByRef vData As TMotorObject)
        NullObjectFromXML(n, vData)
        GetAttribute(n, "FunctionChannel", vData.FunctionChannel)
        GetAttribute(n, "SpeedChannel", vData.SpeedChannel)
        GetAttribute(n, "DegreePerSecond", vData.DegreePerSecond)
        GetAttribute(n, "MinDegreePerSecond", vData.MinDegreePerSecond)
        GetAttribute(n, "AutoRotation", vData.AutoRotation)
        GetAttribute(n, "Axis", vData.Axis)
        GetAttribute(n, "MinAngle", vData.MinAngle)
        GetAttribute(n, "MaxAngle", vData.MaxAngle)
        GetAttribute(n, "Swivel", vData.Swivel)
        GetAttribute(n, "Smooth", vData.Smooth)
        GetAttribute(n, "DependOnPumpSpeed", vData.DependOnPumpSpeed)
        GetAttribute(n, "MoveMode", vData.MoveMode)
        GetAttribute(n, "WeightedMovement", vData.WeightedMovement)
        GetAttribute(n, "MovementWeight", vData.MovementWeight)
    End Sub

    ''' <summary>
    ''' Writes a fountain's base fields, then its linked device UIDs, position, rotation, scale,
    ''' power, screen and pipe settings as attributes of n.
    ''' </summary>
    Private Shared Sub FountainObjectToXML(ByVal n As XmlNode, ByVal vData As TFountainObject)
        NullObjectToXML(n, vData)
        AddAttribute(n, "UID_Pump", vData.UID_Pump)
        AddAttribute(n, "UID_PumpSpeed", vData.UID_PumpSpeed)
        AddAttribute(n, "UID_Valve", vData.UID_Valve)
        AddAttribute(n, "UID_ByPass", vData.UID_ByPass)
        AddAttribute(n, "UID_Red", vData.UID_Red)
        AddAttribute(n, "UID_Green", vData.UID_Green)
        AddAttribute(n, "UID_Blue", vData.UID_Blue)
        AddAttribute(n, "UID_Strobe", vData.UID_Strobe)
        AddAttribute(n, "X", vData.X)
        AddAttribute(n, "Y", vData.Y)
        AddAttribute(n, "Z", vData.Z)
        AddAttribute(n, "RotX", vData.RotX)
        AddAttribute(n, "RotY", vData.RotY)
        AddAttribute(n, "RotZ", vData.RotZ)
        AddAttribute(n, "ScaleX", vData.ScaleX)
        AddAttribute(n, "ScaleY", vData.ScaleY)
        AddAttribute(n, "ScaleZ", vData.ScaleZ)
        AddAttribute(n, "PowerFactor", vData.PowerFactor)
        AddAttribute(n, "InPowerDelay", vData.InPowerDelay)
        AddAttribute(n, "OutPowerDelay", vData.OutPowerDelay)
        AddAttribute(n, "RandomPowerFactor", vData.RandomPowerFactor)
        AddAttribute(n, "Laminar", vData.Laminar)
        ' The attribute name uses a lowercase s while the field uses WaterScreen;
        ' FountainObjectFromXML reads the same lowercase name, and changing only one side would
        ' break the match.
        AddAttribute(n, "IsGraphicWaterscreen", vData.IsGraphicWaterScreen)
        AddAttribute(n, "IsProjectedWaterScreen", vData.IsProjectedWaterScreen)
        AddAttribute(n, "UseDependencyLight", vData.UseDependencyLight)
        AddAttribute(n, "Width", vData.Width)
        AddAttribute(n, "Depth", vData.Depth)
        AddAttribute(n, "ZoomFountain", vData.ZoomFountain)
        AddAttribute(n, "PipeDiameter", vData.PipeDiameter)
        AddAttribute(n, "Raughness", vData.Raughness)
        ' PipeType is converted with CInt, so the attribute holds an integer rather than the
        ' value's own text form; FountainObjectFromXML reads it back into vData.PipeType.
        AddAttribute(n, "PipeType", CInt(vData.PipeType))
        AddAttribute(n, "Radius", vData.Radius)
        AddAttribute(n, "Lenght", vData.Lenght)
        ' The whole pipe point list is flattened into one string attribute by GetPipeXMLString,
        ' and FountainObjectFromXML rebuilds the pipe from this attribute with
        ' CreatePipeFromXMLString.
        AddAttribute(n, "PointList", vData.GetPipeXMLString())
    End Sub

    ''' <summary>
    ''' Reads a fountain back from n, using the same attribute names as FountainObjectToXML plus
    ''' Name.
    ''' </summary>
    Private Shared Sub FountainObjectFromXML(ByVal n As XmlNode, ByRef vData As TFountainObject)
        NullObjectFromXML(n, vData)
        ' Name is read after NullObjectFromXML has run, so a Name attribute on the node is applied
        ' after anything that routine set.
        GetAttribute(n, "Name", vData.Name)
        GetAttribute(n, "UID_Pump", vData.UID_Pump)
        GetAttribute(n, "UID_PumpSpeed", vData.UID_PumpSpeed)
        GetAttribute(n, "UID_Valve", vData.UID_Valve)
        GetAttribute(n, "UID_ByPass", vData.UID_ByPass)
        GetAttribute(n, "UID_Red", vData.UID_Red)
        GetAttribute(n, "UID_Green", vData.UID_Green)
        GetAttribute(n, "UID_Blue", vData.UID_Blue)
        GetAttribute(n, "UID_Strobe", vData.UID_Strobe)
        GetAttribute(n, "X", vData.X)
        GetAttribute(n, "Y", vData.Y)
        GetAttribute(n, "Z", vData.Z)
        GetAttribute(n, "RotX", vData.RotX)
        GetAttribute(n, "RotY", vData.RotY)
        GetAttribute(n, "RotZ", vData.RotZ)
        GetAttribute(n, "ScaleX", vData.ScaleX)
        GetAttribute(n, "ScaleY", vData.ScaleY)
        GetAttribute(n, "ScaleZ", vData.ScaleZ)
        GetAttribute(n, "PowerFactor", vData.PowerFactor)
        GetAttribute(n, "InPowerDelay", vData.InPowerDelay)
        GetAttribute(n, "OutPowerDelay", vData.OutPowerDelay)
        GetAttribute(n, "RandomPowerFactor", vData.RandomPowerFactor)
        GetAttribute(n, "Laminar", vData.Laminar)
        GetAttribute(n, "IsGraphicWaterscreen", vData.IsGraphicWaterScreen)
        GetAttribute(n, "IsProjectedWaterScreen", vData.IsProjectedWaterScreen)
        GetAttribute(n, "UseDependencyLight", vData.UseDependencyLight)
        GetAttribute(n, "Width", vData.Width)
        GetAttribute(n, "Depth", vData.Depth)
        GetAttribute(n, "PipeDiameter", vData.PipeDiameter)
        GetAttribute(n, "Raughness", vData.Raughness)
        GetAttribute(n, "PipeType", vData.PipeType)
        GetAttribute(n, "Radius", vData.Radius)
        GetAttribute(n, "Lenght", vData.Lenght)
        GetAttribute(n, "ZoomFountain", vData.ZoomFountain)
        ' The point list has no field to receive it directly, so it goes into the local string s
        ' and is then passed to CreatePipeFromXMLString, after all the other pipe settings have
        ' been read.
        Dim s As String = ""
        GetAttribute(n, "PointList", s)
        vData.CreatePipeFromXMLString(s)
    End Sub

    ''' <summary>
    ''' Writes a nozzle's base fields, then its emitter, spray, fire, fog and zoom settings as
    ''' attributes of n.
    ''' </summary>
    Private Shared Sub NozzleObjectToXML(ByVal n As XmlNode, ByVal vData As TNozzle)
        NullObjectToXML(n, vData)
        AddAttribute(n, "EmitterCount", vData.EmitterCount)
        AddAttribute(n, "MaxPower", vData.MaxPower)
        AddAttribute(n, "SprayX", vData.SprayX)
        AddAttribute(n, "SprayZ", vData.SprayZ)
        ' Thickness and Diameter are both written from vData.Diameter, so a saved nozzle carries
        ' the same number under two attribute names.
        AddAttribute(n, "Thickness", vData.Diameter)
        AddAttribute(n, "Threaded", vData.Threaded)
        AddAttribute(n, "TimeBased", vData.TimeBased)
        AddAttribute(n, "Bounce", vData.Bounce)
        AddAttribute(n, "SplashHeight", vData.SplashHeight)
        AddAttribute(n, "RandomSpray", vData.RandomSpray)
        AddAttribute(n, "Diameter", vData.Diameter)
        AddAttribute(n, "IsFire", vData.IsFire)
        AddAttribute(n, "FogWeight", vData.FogWeight)
        AddAttribute(n, "ParticleIntensity", vData.ParticleIntensity)
        AddAttribute(n, "Roughness", vData.Roughness)
        AddAttribute(n, "FireUplift", vData.FireUplift)
        AddAttribute(n, "ZoomPowerFactor", vData.ZoomPowerFactor)
        AddAttribute(n, "FireFountain", vData.FireFountain)
    End Sub

    ''' <summary>
    ''' Fills a nozzle from n, reading the same attribute names that NozzleObjectToXML writes.
    ''' </summary>
    Private Shared Sub NozzleObjectFromXML(ByVal n As XmlNode, ByRef vData As TNozzle)
        NullObjectFromXML(n, vData)
        GetAttribute(n, "EmitterCount", vData.EmitterCount)
        GetAttribute(n, "MaxPower", vData.MaxPower)
        GetAttribute(n, "SprayX", vData.SprayX)
        GetAttribute(n, "SprayZ", vData.SprayZ)
        ' Thickness is read into Diameter first and the Diameter attribute is read afterwards, so
        ' when both are present the Diameter attribute decides; for example, Thickness="2" with
        ' Diameter="3" loads a diameter of 3.
        GetAttribute(n, "Thickness", vData.Diameter)
        GetAttribute(n, "Threaded", vData.Threaded)
        GetAttribute(n, "TimeBased", vData.TimeBased)
        GetAttribute(n, "Bounce", vData.Bounce)
        GetAttribute(n, "SplashHeight", vData.SplashHeight)
        GetAttribute(n, "RandomSpray", vData.RandomSpray)
        GetAttribute(n, "Diameter", vData.Diameter)
        GetAttribute(n, "IsFire", vData.IsFire)
        GetAttribute(n, "FogWeight", vData.FogWeight)
        GetAttribute(n, "ParticleIntensity", vData.ParticleIntensity)
        GetAttribute(n, "Roughness", vData.Roughness)
        GetAttribute(n, "FireUplift", vData.FireUplift)
        GetAttribute(n, "ZoomPowerFactor", vData.ZoomPowerFactor)
        GetAttribute(n, "FireFountain", vData.FireFountain)
    End Sub

End Class

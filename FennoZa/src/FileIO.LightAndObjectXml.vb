' Reads and writes scene-object records as attributes on a given XML node, as private shared
' helpers of FileIO. Each typed pair (light, 3D object) first calls the base NullObject writer or
' reader and then handles its own fields, and every value is matched by attribute name. The
' light's video mask image depends on the shared MemProjectPath: on export the image is copied
' into that project's "images" folder and only its file name is stored, and on import that name is
' turned back into a full path. MemProjectPath must therefore be set before either light method
' runs.
Option Strict Off
Option Explicit On
Imports System.Xml
Imports System.Windows.Forms
Imports System.IO

Partial Public Class FileIO

#Region "export"

    ''' <summary>
    ''' Writes a light as attributes: the base fields first, then colour, filter, beam, attenuation,
    ''' shadow and laser settings, the transform, the four-corner geometry correction, and last the
    ''' mask image. Values go through CStr, so numbers are formatted using the current culture.
    ''' </summary>
    Private Shared Sub LightObjectToXML(ByVal n As XmlNode, ByVal vData As TLight)
        NullObjectToXML(n, vData)
        xmlio.AddAttribute(n, "Enabled", CStr(vData.Enabled))
        xmlio.AddAttribute(n, "LightColor_Blue", CStr(vData.LightColor_Blue))
        xmlio.AddAttribute(n, "LightColor_Green", CStr(vData.LightColor_Green))
        xmlio.AddAttribute(n, "LightColor_Red", CStr(vData.LightColor_Red))
        xmlio.AddAttribute(n, "Filter_Blue", CStr(vData.Filter_Blue))
        xmlio.AddAttribute(n, "Filter_Green", CStr(vData.Filter_Green))
        xmlio.AddAttribute(n, "Filter_Red", CStr(vData.Filter_Red))
        xmlio.AddAttribute(n, "LightType", CStr(vData.LightType))
        xmlio.AddAttribute(n, "Intensity", CStr(vData.Intensity))
        xmlio.AddAttribute(n, "OuterDistance", CStr(vData.OuterDistance))
        xmlio.AddAttribute(n, "MinBeamAngle", CStr(vData.MinBeamAngle))
        xmlio.AddAttribute(n, "BeamAngle", CStr(vData.BeamAngle))
        xmlio.AddAttribute(n, "Zoom", CStr(vData.Zoom))
        xmlio.AddAttribute(n, "NearClipping", CStr(vData.NearClipping))
        xmlio.AddAttribute(n, "LinearAtt", CStr(vData.LinearAtt))
        xmlio.AddAttribute(n, "QuadricAtt", CStr(vData.QuadricAtt))
        xmlio.AddAttribute(n, "LuxAt5m", CStr(vData.LuxAt5m))
        xmlio.AddAttribute(n, "LenseFocal", CStr(vData.LenseFocal))
        xmlio.AddAttribute(n, "UseSpotBeamRes2", CStr(vData.UseSpotBeamRes2))
        xmlio.AddAttribute(n, "Shadow", CStr(vData.Shadow))
        xmlio.AddAttribute(n, "IsSingleLaserBeam", CStr(vData.IsSingleLaserBeam))
        xmlio.AddAttribute(n, "LineLaserBeam", CStr(vData.LineLaserBeam))

        xmlio.AddAttribute(n, "X", CStr(vData.X))
        xmlio.AddAttribute(n, "Y", CStr(vData.Y))
        xmlio.AddAttribute(n, "Z", CStr(vData.Z))
        xmlio.AddAttribute(n, "ScaleX", CStr(vData.ScaleX))
        xmlio.AddAttribute(n, "ScaleY", CStr(vData.ScaleY))
        xmlio.AddAttribute(n, "ScaleZ", CStr(vData.ScaleZ))
        xmlio.AddAttribute(n, "RotX", CStr(vData.RotX))
        xmlio.AddAttribute(n, "RotY", CStr(vData.RotY))
        xmlio.AddAttribute(n, "RotZ", CStr(vData.RotZ))

        ' The p1 to p4 corner coordinates, the UV offset and scale, and the invert flags are
        ' written as one group with GeoCorrectionActive. LightObjectFromXML reads them back under
        ' the same names.
        xmlio.AddAttribute(n, "Geo_p1_x", CStr(vData.Geo_p1_x))
        xmlio.AddAttribute(n, "Geo_p1_y", CStr(vData.Geo_p1_y))
        xmlio.AddAttribute(n, "Geo_p2_x", CStr(vData.Geo_p2_x))
        xmlio.AddAttribute(n, "Geo_p2_y", CStr(vData.Geo_p2_y))
        xmlio.AddAttribute(n, "Geo_p3_x", CStr(vData.Geo_p3_x))
        xmlio.AddAttribute(n, "Geo_p3_y", CStr(vData.Geo_p3_y))
        xmlio.AddAttribute(n, "Geo_p4_x", CStr(vData.Geo_p4_x))
        xmlio.AddAttribute(n, "Geo_p4_y", CStr(vData.Geo_p4_y))
        xmlio.AddAttribute(n, "Geo_Uoff", CStr(vData.Geo_Uoff))
        xmlio.AddAttribute(n, "Geo_VOff", CStr(vData.Geo_VOff))
        xmlio.AddAttribute(n, "Geo_UScale", CStr(vData.Geo_UScale))
        xmlio.AddAttribute(n, "Geo_VScale", CStr(vData.Geo_VScale))
        xmlio.AddAttribute(n, "Geo_InvertH", CStr(vData.Geo_InvertH))
        xmlio.AddAttribute(n, "Geo_InvertV", CStr(vData.Geo_InvertV))
        xmlio.AddAttribute(n, "GeoCorrectionActive", CStr(vData.GeoCorrectionActive))

        ' The mask image is stored relative to the project, as a file name inside
        ' MemProjectPath\images. An empty string skips all file handling and writes an empty
        ' attribute.
        If vData.VideoMaskImage <> "" Then
            Dim src As New FileInfo(vData.VideoMaskImage)
            If Not src Is Nothing Then
                ' Creating the folder here gives the copy below a target even in a new project.
                ' This line is outside any Try, so a missing MemProjectPath throws to the caller.
                Dim resPath As New DirectoryInfo(System.IO.Path.Combine(MemProjectPath.FullName, "images"))
                If Not resPath.Exists Then resPath.Create()

                ' The directory comparison ignores case through ToLower. A mask that is already in
                ' the images folder is not copied onto itself; only its name is kept.
                If src.DirectoryName.ToLower = resPath.FullName.ToLower Then
                    vData.VideoMaskImage = src.Name
                Else
                    Try
                        ' Example: a mask at "D:\masks\ring.png" is copied to
                        ' <project>\images\ring.png, overwriting any file with that name, and the
                        ' stored value becomes "ring.png". If the copy throws, the exception is
                        ' swallowed and the original full path is written instead.
                        Dim dest As New FileInfo(System.IO.Path.Combine(resPath.FullName, src.Name))
                        src.CopyTo(dest.FullName, True)
                        vData.VideoMaskImage = src.Name
                    Catch ex As Exception

                    End Try
                End If
            End If
        End If
        ' This is written after the path handling, so the attribute holds the shortened name
        ' whenever the match or the copy succeeded.
        xmlio.AddAttribute(n, "VideoMaskImage", vData.VideoMaskImage)

    End Sub

    ''' <summary>
    ''' Reads a light back by attribute name, starting with the base fields through
    ''' NullObjectFromXML, so the order of attributes in the node does not matter.
    ''' </summary>
    Private Shared Sub LightObjectFromXML(ByVal n As XmlNode, ByVal vData As TLight)
        NullObjectFromXML(n, vData)
        xmlio.GetAttribute(n, "Enabled", vData.Enabled)
        xmlio.GetAttribute(n, "LightColor_Blue", vData.LightColor_Blue)
        xmlio.GetAttribute(n, "LightColor_Green", vData.LightColor_Green)
        xmlio.GetAttribute(n, "LightColor_Red", vData.LightColor_Red)
        xmlio.GetAttribute(n, "Filter_Blue", vData.Filter_Blue)
        xmlio.GetAttribute(n, "Filter_Green", vData.Filter_Green)
        xmlio.GetAttribute(n, "Filter_Red", vData.Filter_Red)
        xmlio.GetAttribute(n, "LightType", vData.LightType)
        xmlio.GetAttribute(n, "Intensity", vData.Intensity)
        xmlio.GetAttribute(n, "OuterDistance", vData.OuterDistance)
        xmlio.GetAttribute(n, "MinBeamAngle", vData.MinBeamAngle)
        xmlio.GetAttribute(n, "BeamAngle", vData.BeamAngle)
        xmlio.GetAttribute(n, "Zoom", vData.Zoom)
        xmlio.GetAttribute(n, "NearClipping", vData.NearClipping)
        xmlio.GetAttribute(n, "LinearAtt", vData.LinearAtt)
        xmlio.GetAttribute(n, "QuadricAtt", vData.QuadricAtt)
        xmlio.GetAttribute(n, "LuxAt5m", vData.LuxAt5m)
        xmlio.GetAttribute(n, "LenseFocal", vData.LenseFocal)
        xmlio.GetAttribute(n, "UseSpotBeamRes2", vData.UseSpotBeamRes2)
        xmlio.GetAttribute(n, "Shadow", vData.Shadow)
        xmlio.GetAttribute(n, "IsSingleLaserBeam", vData.IsSingleLaserBeam)
        xmlio.GetAttribute(n, "LineLaserBeam", vData.LineLaserBeam)

        xmlio.GetAttribute(n, "X", vData.X)
        xmlio.GetAttribute(n, "Y", vData.Y)
        xmlio.GetAttribute(n, "Z", vData.Z)
        xmlio.GetAttribute(n, "ScaleX", vData.ScaleX)
        xmlio.GetAttribute(n, "ScaleY", vData.ScaleY)
        xmlio.GetAttribute(n, "ScaleZ", vData.ScaleZ)
        xmlio.GetAttribute(n, "RotX", vData.RotX)
        xmlio.GetAttribute(n, "RotY", vData.RotY)
        xmlio.GetAttribute(n, "RotZ", vData.RotZ)

        xmlio.GetAttribute(n, "Geo_p1_x", vData.Geo_p1_x)
        xmlio.GetAttribute(n, "Geo_p1_y", vData.Geo_p1_y)
        xmlio.GetAttribute(n, "Geo_p2_x", vData.Geo_p2_x)
        xmlio.GetAttribute(n, "Geo_p2_y", vData.Geo_p2_y)
        xmlio.GetAttribute(n, "Geo_p3_x", vData.Geo_p3_x)
        xmlio.GetAttribute(n, "Geo_p3_y", vData.Geo_p3_y)
        xmlio.GetAttribute(n, "Geo_p4_x", vData.Geo_p4_x)
        xmlio.GetAttribute(n, "Geo_p4_y", vData.Geo_p4_y)
        xmlio.GetAttribute(n, "Geo_Uoff", vData.Geo_Uoff)
        xmlio.GetAttribute(n, "Geo_VOff", vData.Geo_VOff)
        xmlio.GetAttribute(n, "Geo_UScale", vData.Geo_UScale)
        xmlio.GetAttribute(n, "Geo_VScale", vData.Geo_VScale)
        xmlio.GetAttribute(n, "Geo_InvertH", vData.Geo_InvertH)
        xmlio.GetAttribute(n, "Geo_InvertV", vData.Geo_InvertV)
        xmlio.GetAttribute(n, "GeoCorrectionActive", vData.GeoCorrectionActive)
        xmlio.GetAttribute(n, "VideoMaskImage", vData.VideoMaskImage)
        ' Turns the stored file name into a full path under MemProjectPath\images. Path.Combine
        ' returns the second argument unchanged when it is rooted, so a full path saved after a
        ' failed copy survives as it is. The file's existence is not checked.
        If vData.VideoMaskImage <> "" Then
            Try
                Dim resPath As New DirectoryInfo(System.IO.Path.Combine(MemProjectPath.FullName, "images"))
                ' This runs inside the Try, so a failure to build or create the folder leaves
                ' VideoMaskImage as the bare value read from XML.
                If Not resPath.Exists Then resPath.Create()

                Dim vmiFile As New FileInfo(System.IO.Path.Combine(resPath.FullName, vData.VideoMaskImage))

                vData.VideoMaskImage = vmiFile.FullName
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes a 3D object: the base attributes, then the model file and video texture as plain
    ''' strings, plus the billboard, lighting, blending and shadow flags. Unlike the light's mask
    ''' image, these files are not copied into the project.
    ''' </summary>
    Private Shared Sub Object3DToXML(ByVal n As XmlNode, ByVal vData As TObject3D)
        NullObjectToXML(n, vData)
        xmlio.AddAttribute(n, "File3D", vData.File3D)
        xmlio.AddAttribute(n, "IsBillboard", CStr(vData.IsBillboard))
        xmlio.AddAttribute(n, "GetLight", CStr(vData.GetLight))
        xmlio.AddAttribute(n, "VideoTexture", vData.VideoTexture)
        xmlio.AddAttribute(n, "Blended", CStr(vData.Blended))
        xmlio.AddAttribute(n, "CastShadow", CStr(vData.CastShadow))
    End Sub

    ''' <summary>
    ''' The read order differs from the write order in Object3DToXML. This is harmless because each
    ''' value is looked up by its name.
    ''' </summary>
    Private Shared Sub Object3DFromXML(ByVal n As XmlNode, ByVal vData As TObject3D)
        NullObjectFromXML(n, vData)
        xmlio.GetAttribute(n, "File3D", vData.File3D)
        xmlio.GetAttribute(n, "IsBillboard", vData.IsBillboard)
        xmlio.GetAttribute(n, "VideoTexture", vData.VideoTexture)
        xmlio.GetAttribute(n, "GetLight", vData.GetLight)
        xmlio.GetAttribute(n, "Blended", vData.Blended)
        xmlio.GetAttribute(n, "CastShadow", vData.CastShadow)
    End Sub

    ''' <summary>
    ''' Writes the base attributes shared by scene objects. Both typed writers call this first, so
    ''' ObjectType, the GUIDs and Name are in place before the type-specific data.
    ''' </summary>
    Private Shared Sub NullObjectToXML(ByVal n As XmlNode, ByVal vData As TNullObject)
        xmlio.AddAttribute(n, "ObjectType", CStr(vData.ObjectType))
        xmlio.AddAttribute(n, "GUID", vData.GUID)
        xmlio.AddAttribute(n, "TempGUID", vData.TempGUID)
        xmlio.AddAttribute(n, "Name", vData.Name)
        xmlio.AddAttribute(n, "RotX", CStr(vData.RotX))
        xmlio.AddAttribute(n, "RotY", CStr(vData.RotY))
        xmlio.AddAttribute(n, "RotZ", CStr(vData.RotZ))
        xmlio.AddAttribute(n, "ScaleX", CStr(vData.ScaleX))
        xmlio.AddAttribute(n, "ScaleY", CStr(vData.ScaleY))
        xmlio.AddAttribute(n, "ScaleZ", CStr(vData.ScaleZ))
        xmlio.AddAttribute(n, "X", CStr(vData.X))
        xmlio.AddAttribute(n, "Y", CStr(vData.Y))
        ' Z is stored with its sign inverted; for example, Z = 2.5 is written as "-2.5". A value
        ' read back from this attribute needs negating to restore the in-memory sign.
        xmlio.AddAttribute(n, "Z", CStr((vData.Z) * (-1)))
        xmlio.AddAttribute(n, "MinQualityProfile", CStr(vData.MinQualityProfile))
        xmlio.AddAttribute(n, "Visible", CStr(vData.Visible))
    End Sub

#End Region

End Class

' Keeps a fixed table of 500 scene-item samples for one effect preset and maps it onto scenes,
' files and a preview image. Create samples a scene's items into the table, and Save and Load
' write and read it as XML. Compute copies samples back onto a list of items by even spacing, and
' GetThumbnail draws them as bars. After Load, Reorg must run to reattach Effect objects by the
' names kept in EffectGUID, and ResetStartTime resets the runtime state of each sample before
' playback.
Imports System.Xml
Imports System.IO

Public Class TFXPreset
    ''' <summary>
    ''' Compute and GetThumbnail index up to sample 499, so they rely on the table holding this many
    ''' entries, which Create ensures.
    ''' </summary>
    Private Const NumItemsPerEffect As Integer = 500

#Region "Public"
    Public Property GUID As String = System.Guid.NewGuid.ToString
    Public Property Name As String = ""

    Public Sub Create(ByVal mScene As TScene)
        ' Clearing first makes repeated calls replace the table rather than extend it; the scene
        ' needs at least one item, since sample 0 reads Items(0).
        lstValues.Clear()
        For i As Integer = 0 To NumItemsPerEffect - 1
            ' Spreads the 500 samples evenly over the scene's items, e.g. with 11 items sample 250
            ' gives Int(10*250/499) = 5; multiplying first keeps the last sample on the last item.
            ' With one item, every sample copies item 0.
            Dim FXIndex As Integer = Int((mScene.Items.Count - 1) * i / (NumItemsPerEffect - 1))
            Dim aItem As TSceneItem = CType(mScene.Items(FXIndex).Clone, TSceneItem)

            Dim newItem As TSceneItem = CType(aItem.Clone, TSceneItem)
            ' Identity and runtime fields are reset so each sample starts clean, and
            ' SelectionIndex records the sample's position.
            newItem.UID = 0
            newItem.SelectionIndex = i
            newItem.LastTime = 0
            newItem.FXStartTime = 0
            newItem.AktWinkel = 0
            If newItem.Effect IsNot Nothing Then
                ' The effect's name is kept in EffectGUID so Reorg can find the matching effect
                ' again after Load.
                newItem.EffectGUID = newItem.Effect.Name
            End If
            lstValues.Add(newItem)
        Next
    End Sub

    Public Function GetThumbnail(ByVal Width As Integer, ByVal Height As Integer, ByVal Resolution As Integer, ByVal Laufzeit As Double, ByVal ForeColor As Color) As Image
        Dim FX As New TChaser("TEMP")

        Dim LZ As Double = Laufzeit

        Dim b As New Bitmap(Width, Height, Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(b)

        For i As Integer = 0 To Resolution - 1
            ' Resolution must be at least 2. With Resolution 100, bar 99 reads sample
            ' Int(499*99/99) = 499.
            Dim aItem As Integer = Int((NumItemsPerEffect - 1) * i / (Resolution - 1))
            Dim step1 As TSceneItem = lstValues(aItem)

            ' Counters are reset only on the first thumbnail; later calls continue from the state
            ' the previous call left in the shared samples.
            If FirstRun = True Then lstValues(aItem).TempWinkelCounter = 0
            ' step1 is the stored sample itself, so calculating the effect also updates the
            ' table's entry.
            FX.CalculateFX(LZ, step1, 0)
            Dim Val As Integer = step1.AfterFXValue
            ' Values run 0 to 65535, e.g. Val 32768 with Height 100 gives a bar about 50 pixels
            ' high.
            Dim H As Single = CSng(Height / 65535 * Val) 'H=Höhe des Werts in Pixel
            Dim w As Single = CSng(Width / Resolution) 'w=Breite eines Werts in Pixel

            Dim newY As Single = Height - H
            Dim newX As Single = i * w

            Using br As New SolidBrush(ForeColor)
                g.FillRectangle(br, newX, newY, w, H)
            End Using
        Next
        g.Dispose()
        Dim CB As System.Drawing.Image.GetThumbnailImageAbort = Nothing
        Dim cbIntPtr As IntPtr = Nothing
        ' The copy made here lets the drawing bitmap be disposed before returning.
        Dim r As Image = b.GetThumbnailImage(Width, Height, CB, cbIntPtr)
        b.Dispose()
        b = Nothing
        FirstRun = False
        Return r
    End Function

    Public Sub Compute(ByVal items As List(Of TSceneItem))
        ' With zero or one item nothing is changed, which also avoids dividing by zero.
        If items.Count > 1 Then
            For i As Integer = 0 To items.Count - 1
                ' With 3 items the samples read are 0, Int(249.5) = 249 and 499.
                Dim idxFrom As Integer = Int((NumItemsPerEffect - 1) * i / (items.Count - 1))
                Dim UID As Integer = items(i).UID
                Dim SelectionIndex As Integer = items(i).SelectionIndex

                ' The whole item is replaced by the sample; only UID and SelectionIndex of the
                ' original survive.
                items.Item(i) = CType(lstValues(idxFrom).Clone, TSceneItem)
                items(i).UID = UID
                items(i).SelectionIndex = SelectionIndex
            Next
        End If
    End Sub

    ''' <summary>
    ''' A failed write is passed on to the caller.
    ''' </summary>
    Public Sub Save(ByVal [File] As IO.FileInfo)
        Dim d As New XmlDocument()
        Try
            ' Load looks for these same root and child names.
            Dim xmlroot As XmlNode = xmlio.CreateFirstNode(d, "Depence_FountainEffect_1.0")
            Dim efX As XmlNode = xmlio.AddNode(xmlroot, "effectsettings")
            For Each si As TSceneItem In lstValues
                Dim aNode As XmlNode = xmlio.AddNode(efX, "item")
                FileIO.SceneItemToXML(aNode, si)
            Next
            d.AppendChild(xmlroot)
            d.Save(File.FullName)
        Catch ex As Exception
            Throw
        Finally
            d = Nothing
        End Try
    End Sub

    Public Sub Load(ByVal [File] As IO.FileInfo)
        Dim d As New XmlDocument()
        ' The table is cleared before reading, so a file that fails to load leaves it empty.
        lstValues.Clear()
        Try
            d.Load([File].FullName)
            Dim xmlNode As XmlNode = xmlio.GetNode(d, "Depence_FountainEffect_1.0")
            If xmlNode IsNot Nothing Then
                Dim rootNode As XmlNode = xmlio.GetNode(xmlNode, "effectsettings")
                If rootNode IsNot Nothing Then
                    For Each nd As XmlNode In rootNode
                        Dim item As TSceneItem = FileIO.SceneItemFromXML(nd)
                        If item IsNot Nothing Then lstValues.Add(item)
                    Next
                End If
            End If
            ' The last four characters are dropped, e.g. "Wave.xml" gives the name "Wave".
            Name = Left([File].Name, Len([File].Name) - 4)
        Catch ex As Exception
            Throw

        Finally
            d = Nothing
        End Try
    End Sub

    Public Sub Reorg(ByVal lstUserEffects As List(Of TUserEffect))
        ' Zuordnung UserEffect
        For Each xsi As TSceneItem In lstValues
            xsi.TempWinkelCounter = 0
            xsi.AktWinkel = 0
            For Each Effect As TUserEffect In lstUserEffects
                ' The first effect with a matching name wins; items without a match keep their
                ' current Effect.
                If Effect.Name = xsi.EffectGUID Then
                    xsi.Effect = Effect
                    Exit For
                End If
            Next
        Next
    End Sub

    Public Sub ResetStartTime()
        For Each xsi As TSceneItem In lstValues
            ' Anpassungen für korrekten Neustart ab Beginn des Items
            xsi.TempWinkelCounter = 0
            xsi.AktWinkel = 0
            xsi.LastTime = 0
            ' Bounce items start forward or reverse depending on BNC_StartReverse; other
            ' directions are copied as they are.
            xsi.AktDirection = xsi.Direction
            If xsi.Direction = TDirection.Bounce Then
                If xsi.BNC_StartReverse = False Then
                    xsi.AktDirection = TDirection.Forward
                Else
                    xsi.AktDirection = TDirection.Reverse
                End If
            End If
        Next
    End Sub
#End Region

#Region "Private"
    Private lstValues As New List(Of TSceneItem)
    Private FirstRun As Boolean = True
#End Region

End Class

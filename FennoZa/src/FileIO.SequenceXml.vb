' Converts a sequence, with its tracks, blocks, effects, time markers, scenes and cue lists, to
' and from XML through the xmlio helpers. Saving goes from SequenceToXML into TrackToXML and
' BlockToXML and gathers every effect used by scene items into one shared effects section. Loading
' reads the sections in a set order: effects first, then scenes, then tracks, then cue lists. That
' way scene items, tracks and blocks can be bound by GUID to objects that already exist. Saving
' also changes the sequence in memory: it adds track scenes to SceneList, rebuilds CueLists and
' gives each block a new LightColorX.
Partial Public Class FileIO

#Region " Sequence "

    ''' <summary>
    ''' Writes the sequence into n as attributes plus child sections in this order: tracks, effects,
    ''' TimeMarker, ThemeMarker, SceneList, CueLists. The tracks node is always created; each of the
    ''' other sections is written only when it has content.
    ''' </summary>
    Private Shared Sub SequenceToXML(ByVal n As System.Xml.XmlNode, ByVal vData As TSequence)

        xmlio.AddAttribute(n, "PatchGUID", vData.PatchGUID)
        xmlio.AddAttribute(n, "GUID", vData.GUID)
        xmlio.AddAttribute(n, "Name", vData.Name)
        xmlio.AddAttribute(n, "SequenceLenght", vData.SequenceLenght)
        xmlio.AddAttribute(n, "CreateDate", vData.CreateDate)
        xmlio.AddAttribute(n, "LastUpdate", vData.LastUpdate)
        xmlio.AddAttribute(n, "Choreograph", vData.Choreograph)
        xmlio.AddAttribute(n, "Description", vData.Description)
        xmlio.AddAttribute(n, "Version", vData.Version)
        xmlio.AddAttribute(n, "Revision", vData.Revision)
        xmlio.AddAttribute(n, "SMPTE_Offset", vData.SMPTE_Offset)
        xmlio.AddAttribute(n, "Send_Timecode_from_Childsequences", vData.Send_Timecode_from_Childsequences)

        xmlio.AddAttribute(n, "Time_BeatBar1", vData.Time_BeatBar1)
        xmlio.AddAttribute(n, "Time_BeatBar2", vData.Time_BeatBar2)
        xmlio.AddAttribute(n, "Num_BeatBars", vData.Num_BeatBars)

        xmlio.AddAttribute(n, "AllOffOnEnd", vData.Stream_AllChannelsOff_On_Sequence_End)


        ' Collects the distinct effect objects used by scene items, so an effect shared by many
        ' items is written only once in the effects section.
        Dim aEffects As New System.Collections.Generic.List(Of TUserEffect)
        'SceneList auf effecte überprüfen

        'tracks
        Dim n1 As System.Xml.XmlNode = xmlio.AddNode(n, "tracks")
        For Each t As TTrack In vData.Tracks
            Dim n2 As System.Xml.XmlNode = xmlio.AddNode(n1, "track")
            'hier den track
            TrackToXML(n2, t)
            'imsubtrack effekte auslesen
            If t.objTrackScene IsNot Nothing Then
                For Each i As TSceneItem In t.objTrackScene.Items
                    ' For a track's own scene, an item counts only if it has both a non-empty
                    ' EffectGUID and an Effect object.
                    If Not i.EffectGUID = "" And Not i.Effect Is Nothing Then
                        If aEffects.IndexOf(i.Effect) = -1 Then aEffects.Add(i.Effect)
                    End If
                Next
            End If
        Next

        ' Items of the scenes in SceneList need only a non-null Effect; no EffectGUID check is
        ' made here.
        For Each s As TScene In vData.SceneList
            For Each i As TSceneItem In s.Items
                Dim e As TUserEffect = i.Effect
                If aEffects.IndexOf(e) = -1 And Not e Is Nothing Then aEffects.Add(e)
            Next
        Next

        'effects
        If aEffects.Count > 0 Then
            Dim n2 As System.Xml.XmlNode = xmlio.AddNode(n, "effects")
            For Each e As TUserEffect In aEffects
                If Not e Is Nothing Then
                    Dim n3 As System.Xml.XmlNode = xmlio.AddNode(n2, "effect")
                    UserEffectToXML(n3, e)
                End If
            Next
        End If


        ' Detail and theme markers use the same "marke" element and TimeMarkerToXML, so only the
        ' parent node name tells them apart when loading.
        If vData.DetailMarker.Count > 0 Then
            Dim nTimeMarker As System.Xml.XmlNode = xmlio.AddNode(n, "TimeMarker")
            For Each t As TSequenceMarker In vData.DetailMarker
                Dim n2 As System.Xml.XmlNode = xmlio.AddNode(nTimeMarker, "marke")

                TimeMarkerToXML(n2, t)
            Next
        End If

        If vData.ThemeMarker.Count > 0 Then
            Dim nThemeMarker As System.Xml.XmlNode = xmlio.AddNode(n, "ThemeMarker")
            For Each t As TSequenceMarker In vData.ThemeMarker
                Dim n2 As System.Xml.XmlNode = xmlio.AddNode(nThemeMarker, "marke")
                TimeMarkerToXML(n2, t)
            Next
        End If

        ' A track scene whose GUID is not yet in SceneList is appended to vData.SceneList, and
        ' that change stays in the sequence. SequenceFromXML binds scene and color tracks by
        ' looking up SceneGUID in the saved SceneList. Effects of these scenes were already
        ' gathered in the track loop above.
        For Each trk As TTrack In vData.Tracks
            If trk.objTrackScene IsNot Nothing Then
                Dim ex As Boolean = False
                For Each s As TScene In vData.SceneList
                    ' Both statements after Then run only on a match, so the first scene with an
                    ' equal GUID ends the search.
                    If s.GUID = trk.objTrackScene.GUID Then ex = True : Exit For
                Next
                If ex = False Then vData.SceneList.Add(trk.objTrackScene)
            End If
        Next

        If vData.SceneList.Count > 0 Then
            Dim nSceneList As System.Xml.XmlNode = xmlio.AddNode(n, "SceneList")
            For Each scene As TScene In vData.SceneList
                Dim n2 As System.Xml.XmlNode = xmlio.AddNode(nSceneList, "scene")
                SceneToXml(n2, scene)
            Next
        End If

        ' CueLists is rebuilt from the blocks of TT_CueList tracks, so only cue lists held by such
        ' a block are saved. A cue list held by two blocks is added, and written, only once.
        vData.CueLists.Clear()
        For Each trk As TTrack In vData.Tracks
            If trk.TrackType = TTrackTypes.TT_CueList Then
                For Each blk In trk.Blocks
                    If blk.CueList IsNot Nothing AndAlso Not vData.CueLists.Contains(blk.CueList) Then
                        vData.CueLists.Add(blk.CueList)
                    End If
                Next
            End If
        Next

        ' Each cue list gathered above is written as a CueList element through CueListToXML.
        If vData.CueLists.Count > 0 Then
            Dim nCueLists As System.Xml.XmlNode = xmlio.AddNode(n, "CueLists")
            For Each cl As TCueList In vData.CueLists
                Dim n2 As System.Xml.XmlNode = xmlio.AddNode(nCueLists, "CueList")
                CueListToXML(n2, cl)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Only the marker's OnTime and Name are stored.
    ''' </summary>
    Private Shared Sub TimeMarkerToXML(ByVal n As System.Xml.XmlNode, ByVal vData As TSequenceMarker)
        xmlio.AddAttribute(n, "OnTime", vData.OnTime)
        xmlio.AddAttribute(n, "Name", vData.Name)
    End Sub

    ''' <summary>
    ''' Writes the track's settings as attributes, then a blocks node with one block per TBlock,
    ''' then a child that depends on the track type.
    ''' </summary>
    Private Shared Sub TrackToXML(ByVal n As System.Xml.XmlNode, ByVal vData As TTrack)
        xmlio.AddAttribute(n, "GUID", vData.GUID)
        xmlio.AddAttribute(n, "TrackType", CInt(vData.TrackType))
        xmlio.AddAttribute(n, "TrackAudioFile", vData.TrackAudioFile)
        xmlio.AddAttribute(n, "TrackSequenceFile", vData.TrackSequenceFile)
        xmlio.AddAttribute(n, "Hide", vData.Hide)
        xmlio.AddAttribute(n, "Mute", vData.Mute)
        xmlio.AddAttribute(n, "Name", vData.Name)
        xmlio.AddAttribute(n, "Solo", vData.Solo)
        xmlio.AddAttribute(n, "Collapsed", vData.Collapsed)
        xmlio.AddAttribute(n, "ShortcutKey", vData.ShortcutKey)
        xmlio.AddAttribute(n, "DefaultACLEnabled", vData.DefaultACLEnabled)
        xmlio.AddAttribute(n, "DefaultTracking", vData.DefaultTracking)
        xmlio.AddAttribute(n, "SceneGroupGUID", vData.SceneGroupGUID)
        xmlio.AddAttribute(n, "SceneGUID", vData.SceneGUID)
        xmlio.AddAttribute(n, "StreamFileTitel", vData.StreamFileTitel)
        xmlio.AddAttribute(n, "StreamingDMXLine", vData.StreamingDMXLine)
        xmlio.AddAttribute(n, "AudioVolumen", vData.AudioVolumen)
        xmlio.AddAttribute(n, "UsedUniqueChase", vData.UsedUniqueChase)


        ' Colors are stored as signed ARGB integers; opaque white, for example, gives ToArgb = -1.
        Dim ibackColor, iforeColor As Integer
        ibackColor = vData.TrackBackColor.ToArgb
        iforeColor = vData.TrackForeColor.ToArgb

        xmlio.AddAttribute(n, "TrackBackColor", ibackColor)
        xmlio.AddAttribute(n, "TrackForeColor", iforeColor)


        'block
        Dim n4 As System.Xml.XmlNode = xmlio.AddNode(n, "blocks")
        For Each b As TBlock In vData.Blocks
            Dim nb As System.Xml.XmlNode = xmlio.AddNode(n4, "block")
            BlockToXML(nb, b)
        Next

        ' For scene and color tracks with a scene object, SceneGUID is also written from that
        ' object's GUID, the value the loader matches against SceneList.
        If vData.TrackType = TTrackTypes.TT_Scene Or vData.TrackType = TTrackTypes.TT_ColorTrack Then
            If Not vData.objTrackScene Is Nothing Then
                xmlio.AddAttribute(n, "SceneGUID", vData.objTrackScene.GUID)
            End If

        ElseIf vData.TrackType = TTrackTypes.TT_Audio Then
            Dim nx As System.Xml.XmlNode = xmlio.AddNode(n, "audiodata")

        ElseIf vData.TrackType = TTrackTypes.TT_Message Then
            Dim nmsg As System.Xml.XmlNode = xmlio.AddNode(n, "messagedata")
            ' For message tracks, objMessageCue is serialized under messagedata by MsgCueToXML.
            MsgCueToXML(nmsg, vData.objMessageCue)

        ElseIf vData.TrackType = TTrackTypes.TT_Sequence Then
            Dim nsq As System.Xml.XmlNode = xmlio.AddNode(n, "sequencedata")

        End If


    End Sub

    ''' <summary>
    ''' Writes the block's timing, fade and tracking settings, its link GUIDs, its FadeOption
    ''' values, and its color both as an ARGB integer and as a LightColorX child.
    ''' </summary>
    Private Shared Sub BlockToXML(ByVal n As System.Xml.XmlNode, ByVal vData As TBlock)
        xmlio.AddAttribute(n, "Name", vData.Name)
        xmlio.AddAttribute(n, "StartTime", vData.StartTime)
        xmlio.AddAttribute(n, "Lenght", vData.Lenght)
        xmlio.AddAttribute(n, "FadeInTime", vData.FadeInTime)
        xmlio.AddAttribute(n, "FadeOutTime", vData.FadeOutTime)
        xmlio.AddAttribute(n, "DelayInTime", vData.DelayInTime)
        xmlio.AddAttribute(n, "DelayOutTime", vData.DelayOutTime)
        xmlio.AddAttribute(n, "BeatsPerMinute", vData.BeatsPerMinute)
        ' The ALC values are stored under ACD_ attribute names, so any reader must use those
        ' names.
        xmlio.AddAttribute(n, "UseACD", vData.UseALC)
        xmlio.AddAttribute(n, "ACD_InDelay", vData.ALC_InDelay)
        xmlio.AddAttribute(n, "ACD_InFade", vData.ALC_InFade)
        xmlio.AddAttribute(n, "ACD_OutDelay", vData.ALC_OutDelay)
        xmlio.AddAttribute(n, "ACD_OutFade", vData.ALC_OutFade)
        xmlio.AddAttribute(n, "Mute", vData.Mute)
        xmlio.AddAttribute(n, "Freeze", vData.Freeze)
        xmlio.AddAttribute(n, "Tracking", vData.Tracking)

        xmlio.AddAttribute(n, "EffectSpeedOffset", vData.EffectSpeedOffset)

        xmlio.AddAttribute(n, "MultiSceneGUID", vData.MultiSceneGUID)
        ' Only the GUIDs of the multi-scene and cue list are stored; SequenceFromXML resolves them
        ' back into objects.
        xmlio.AddAttribute(n, "CueListGUID", vData.CueListGUID)


        xmlio.AddAttribute(n, "FadeCenter", vData.FadeOption.FadeCenter)
        xmlio.AddAttribute(n, "FadeAmplitude", vData.FadeOption.FadeAmplitude)
        xmlio.AddAttribute(n, "FadePhase", vData.FadeOption.FadePhase)
        xmlio.AddAttribute(n, "FadeRpM", vData.FadeOption.FadeRpM)
        xmlio.AddAttribute(n, "UsedCenter", vData.FadeOption.UsedCenter)
        xmlio.AddAttribute(n, "UsedAmplitude", vData.FadeOption.UsedAmplitude)
        xmlio.AddAttribute(n, "UsedPhase", vData.FadeOption.UsedPhase)
        xmlio.AddAttribute(n, "UsedRpM", vData.FadeOption.UsedRpM)
        xmlio.AddAttribute(n, "InFadeRate", vData.FadeOption.InFadeRate)
        xmlio.AddAttribute(n, "OutFadeRate", vData.FadeOption.OutFadeRate)
        ' FadeType is written as its integer value.
        xmlio.AddAttribute(n, "FadeType", CType(vData.FadeOption.FadeType, Integer))

        Dim inColor As Integer

        inColor = vData.LightColor.ToArgb
        xmlio.AddAttribute(n, "LightColor", inColor)

        'hilfsrgb zu farbe
        If vData.LightColorX Is Nothing Then
            ' A block without LightColorX gets one built from the RGB of LightColor, with amber
            ' and white 0 and intensity 255. For example, LightColor (255,128,0) gives red 255,
            ' green 128, blue 0. The block keeps this new object after saving.
            vData.LightColorX = New TLightColorDefined
            vData.LightColorX.red = vData.LightColor.R
            vData.LightColorX.green = vData.LightColor.G
            vData.LightColorX.blue = vData.LightColor.B
            vData.LightColorX.amber = 0
            vData.LightColorX.white = 0
            vData.LightColorX.intensity = 255
        End If

        ' LightColorX is swapped for a new instance built from its own components, so the block no
        ' longer holds the object it had before. The constructor takes white before amber.
        Dim mz As New TLightColorDefined(vData.LightColorX.red, vData.LightColorX.green, vData.LightColorX.blue, vData.LightColorX.white, vData.LightColorX.amber, vData.LightColorX.intensity)
        vData.LightColorX = mz

        Dim ncx As System.Xml.XmlNode = xmlio.AddNode(n, "LightColorX")
        LightColorToXML(ncx, vData.LightColorX)

    End Sub

    ''' <summary>
    ''' Builds a new TSequence from n. Effects and scenes must be read before the tracks, because
    ''' tracks and their blocks are bound to those lists by GUID during the track loop.
    ''' </summary>
    Private Shared Function SequenceFromXML(ByVal n As System.Xml.XmlNode) As TSequence

        Dim vData As New TSequence
        xmlio.GetAttribute(n, "PatchGUID", vData.PatchGUID)
        xmlio.GetAttribute(n, "GUID", vData.GUID)
        xmlio.GetAttribute(n, "Name", vData.Name)
        xmlio.GetAttribute(n, "SequenceLenght", vData.SequenceLenght)
        xmlio.GetAttribute(n, "CreateDate", vData.CreateDate)
        xmlio.GetAttribute(n, "LastUpdate", vData.LastUpdate)
        xmlio.GetAttribute(n, "Choreograph", vData.Choreograph)
        xmlio.GetAttribute(n, "Description", vData.Description)
        xmlio.GetAttribute(n, "Version", vData.Version)
        xmlio.GetAttribute(n, "Revision", vData.Revision)
        xmlio.GetAttribute(n, "SMPTE_Offset", vData.SMPTE_Offset)

        xmlio.GetAttribute(n, "Send_Timecode_from_Childsequences", vData.Send_Timecode_from_Childsequences)

        xmlio.GetAttribute(n, "Time_BeatBar1", vData.Time_BeatBar1)
        xmlio.GetAttribute(n, "Time_BeatBar2", vData.Time_BeatBar2)
        xmlio.GetAttribute(n, "Num_BeatBars", vData.Num_BeatBars)

        xmlio.GetAttribute(n, "AllOffOnEnd", vData.Stream_AllChannelsOff_On_Sequence_End)


        Dim aEffects As New System.Collections.Generic.List(Of TUserEffect)


        ' Every child of the effects node is parsed as an effect, whatever its element name.
        Dim xmleffect As System.Xml.XmlNode = xmlio.GetNode(n, "effects")
        If Not xmleffect Is Nothing Then
            For Each node As System.Xml.XmlNode In xmleffect
                Dim ef As New TUserEffect
                UserEffectFromXML(node, ef)
                aEffects.Add(ef)
            Next
        End If

        Dim nSceneList As System.Xml.XmlNode = xmlio.GetNode(n, "SceneList")
        If Not nSceneList Is Nothing Then
            For Each node As System.Xml.XmlNode In nSceneList
                Dim newscene As TScene = SceneFromXML(node)
                ' Scene nodes for which SceneFromXML returns Nothing are skipped.
                If Not newscene Is Nothing Then
                    vData.SceneList.Add(newscene)

                    'sceneitemeffekt auslesen und mit aEffects abgleichen
                    For Each i In newscene.Items
                        If Not i.EffectGUID = "" Then
                            For Each ex In aEffects
                                ' An item's EffectGUID may match an effect's GUID or its Name; the
                                ' first effect that matches wins. Items with no match keep a null
                                ' Effect.
                                If ex.GUID = i.EffectGUID Or ex.Name = i.EffectGUID Then
                                    i.Effect = ex
                                    Exit For
                                End If
                            Next
                        End If
                    Next

                End If
            Next
        End If

        'tracks + blocks
        Dim nblocks As System.Xml.XmlNode = xmlio.GetNode(n, "tracks")
        If Not nblocks Is Nothing Then
            For Each node As System.Xml.XmlNode In nblocks
                ' Each track is added as returned, without a null check.
                Dim newtrk As TTrack = TrackFromXML(node)
                vData.Tracks.Add(newtrk)

                'das objscen dem track zuweißen
                If (newtrk.TrackType = TTrackTypes.TT_Scene Or newtrk.TrackType = TTrackTypes.TT_ColorTrack) And newtrk.objTrackScene Is Nothing Then
                    For Each scene In vData.SceneList
                        If scene.GUID = newtrk.SceneGUID Then
                            newtrk.objTrackScene = scene
                            Exit For
                        End If
                    Next
                End If


                If Not newtrk.objTrackScene Is Nothing Then
                    For Each i In newtrk.objTrackScene.Items
                        'einzelität sceneitem
                        If Not i.EffectGUID = "" Then
                            For Each ex In aEffects
                                ' Here only a GUID match sets the effect, and an existing link is
                                ' never cleared. This mostly matters for a scene object that
                                ' TrackFromXML built itself.
                                If ex.GUID = i.EffectGUID Then
                                    i.Effect = ex
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                End If

                ' Blocks of multi-scene and camera tracks are bound to a SceneList scene by
                ' MultiSceneGUID.
                If newtrk.TrackType = TTrackTypes.TT_MultiScene Or newtrk.TrackType = TTrackTypes.TT_Camera Then

                    For Each block In newtrk.Blocks
                        If block.MultiSceneGUID <> "" Then

                            For Each scene In vData.SceneList
                                If scene.GUID = block.MultiSceneGUID Then
                                    block.MultiScene = scene
                                    Exit For
                                End If
                            Next

                            ' A MultiSceneGUID with no matching scene is cleared, so the next save
                            ' writes an empty value instead of the old GUID.
                            If block.MultiScene Is Nothing Then block.MultiSceneGUID = ""

                        End If
                    Next

                End If

            Next
        End If

        'zeitmarken (detail und theme)
        Dim nTimeMarker As System.Xml.XmlNode = xmlio.GetNode(n, "TimeMarker")
        ' Each child of TimeMarker becomes a detail marker and each child of ThemeMarker a theme
        ' marker, in document order.
        If Not nTimeMarker Is Nothing Then
            For Each node As System.Xml.XmlNode In nTimeMarker
                vData.DetailMarker.Add(TimeMarkerFromXML(node))
            Next
        End If
        Dim nThemeMarker As System.Xml.XmlNode = xmlio.GetNode(n, "ThemeMarker")
        If Not nThemeMarker Is Nothing Then
            For Each node As System.Xml.XmlNode In nThemeMarker
                vData.ThemeMarker.Add(TimeMarkerFromXML(node))
            Next
        End If

        ' Cue lists are read after the tracks, so their blocks are bound to them in the separate
        ' pass below.
        Dim cNode As System.Xml.XmlNode = xmlio.GetNode(n, "CueLists")
        If Not cNode Is Nothing Then
            For Each node As System.Xml.XmlNode In cNode
                Dim NewCueList As TCueList = CueListFromXML(node)
                vData.CueLists.Add(NewCueList)
            Next
        End If

        'Suche in Tracks nach CueList und setze den CueListNode
        For Each Tck As TTrack In vData.Tracks
            ' Only blocks of cue-list tracks are bound. An unmatched CueListGUID is kept but
            ' leaves CueList Nothing, and SequenceToXML then saves no cue list for that block.
            If Tck.TrackType = TTrackTypes.TT_CueList Then
                For Each Blk As TBlock In Tck.Blocks
                    If Blk.CueListGUID <> "" Then
                        For Each Cue As TCueList In vData.CueLists
                            If Cue.GUID = Blk.CueListGUID Then
                                Blk.CueList = Cue
                                Exit For
                            End If
                        Next
                    End If

                Next
            End If
        Next
        ' The returned sequence holds the same effect, scene and cue-list objects that its tracks,
        ' blocks and scene items point to.
        Return vData
    End Function

#End Region


End Class

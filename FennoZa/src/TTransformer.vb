' Supports the frame computation with native calls into synchroLocal.dll, buffer setup and
' teardown, and a startup cue list clock. It also provides video-stream input lookup,
' auto-highlight, automatic channel dimming driven by switch state, byte/16-bit conversion,
' pattern dispatch onto an aggregate's functions, and the worker wrapper for threaded mode. The
' constructor runs RESET, which creates the per-universe slots and merge lists a frame relies on.
' SetStartUpCuelist arms a cue list that ClockCueList, run at the start of each frame, fires by
' time and drops once every item has run. Dispose tells the workers to exit, waits, then drops the
' buffers, so RESET must run again before another frame.
Imports System.Runtime.InteropServices

Partial Public Class TTransformer
#Region "DLL"
  <DllImport("synchroLocal.dll", EntryPoint:="SetUID", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
  Private Shared Function SetUID(ByVal UID As UInteger, ByVal value As Byte) As Boolean
  End Function
  ''' <summary>
  ''' Receives the whole per-UID 3D array in one call.
  ''' </summary>
  <DllImport("synchroLocal.dll", EntryPoint:="SetBuffer", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
  Private Shared Function SetBuffer(ByVal buffer() As Byte) As Boolean
  End Function
#End Region

#Region "Construction"
  ''' <summary>
  ''' Per-universe frame result: SendBytes holds the queued change entries, DMXData holds channels
  ''' 0..512 indexed by channel number, and UniverseUsed marks universes that got at least one
  ''' patched channel.
  ''' </summary>
  Public Class tpByteArray
    Public SendBytes As New List(Of Byte)
    Public DMXData() As Byte
    Public UniverseUsed As Boolean = False
  End Class
  ''' <summary>
  ''' Handlers may only raise dmxValue; the caller keeps the higher of input and computed value.
  ''' </summary>
  Public Event GetInputData(ByVal FromADR As DMXAddress, ByRef dmxValue As Byte)
  ''' <summary>
  ''' Runs from construction on; the threaded path reads its elapsed milliseconds.
  ''' </summary>
  Dim Watch As New Stopwatch()
  Public Sub New()
    RESET()
    Watch.Start()
  End Sub
  ''' <summary>
  ''' Workers get the exit flag and 500 ms to leave before their references are dropped; the array
  ''' fields are set to Nothing.
  ''' </summary>
  Public Sub Dispose()
    If Not ThreadList Is Nothing Then
      For Each Thread As TChannelThreads In ThreadList
        Thread.CTransform.ExitThread = True
      Next
      System.Threading.Thread.Sleep(500)
      For Each Thread As TChannelThreads In ThreadList
        Thread.mThread = Nothing
        Thread.CTransform = Nothing
        Thread = Nothing
      Next
      ThreadList = Nothing
    End If
    _OutputPostTransform = Nothing
    _OutputDMXValue = Nothing
    _OutputByAddress = Nothing
    _InputByAddress = Nothing
    _SendData = Nothing
    _CueListValueByUID = Nothing
    AktCueList = Nothing
  End Sub
  ''' <summary>
  ''' Buffers indexed by UID or by linear DMX address hold 65536 entries (0..65535), _OutputByAddress
  ''' one more for line 127 channel 512 (65536), and each of the
  ''' 128 universes gets a 513-byte DMXData. ArtNetMerge has 129 entries but only 0..127 are filled
  ''' here. _OldData is not cleared, so the first frame after RESET only records values that differ
  ''' from before.
  ''' </summary>
  Public Sub RESET()
    ReDim _OutputPostTransform(65535)
    ReDim _OutputDMXValue(65535)
    ReDim _OutputByAddress(65536)
    ReDim _InputByAddress(65535)
    ReDim _SendData(127)
    ReDim _CueListValueByUID(65535)
    AktCueList = Nothing
    For i As Integer = 0 To 127
      _SendData(i) = New tpByteArray
      ReDim _SendData(i).DMXData(512)
      _SendData(i).UniverseUsed = False
      ArtNetMerge(i) = New List(Of Byte)
    Next
    ' Resets the highest-fixture-universe tracker along with the buffers.
    LastUniverse = 0
  End Sub
  ''' <summary>
  ''' Lets code that holds a reference to this transformer raise the input event on its behalf.
  ''' </summary>
  Friend Sub RAISE_GetInputData(ByVal FromADR As DMXAddress, ByRef dmxValue As Byte)
    RaiseEvent GetInputData(FromADR, dmxValue)
  End Sub
#End Region

  ''' <summary>
  ''' Average single-threaded frame time in seconds; it stays 0 until 100 such frames have run.
  ''' </summary>
  Public ReadOnly Property TransformerFrameTime() As Double
    Get
      Return _FrameTime
    End Get
  End Property

#Region "Starting Cuelist"
  Dim AktCueList As TCueList
  ''' <summary>
  ''' Stores a clone with its start time; each item fires once MFCTime reaches StartTime + StartAt.
  ''' </summary>
  Sub SetStartUpCuelist(ByVal StartTime As Double, ByVal CL As TCueList)
    AktCueList = Nothing
    AktCueList = CL.Clone
    AktCueList.TempStartTime = StartTime
  End Sub
  Sub ClearStartUpCuelist()
    AktCueList = Nothing
  End Sub
  ''' <summary>
  ''' Each item that is not yet fired and whose time has passed runs its scene with the scene's own
  ''' in-fade and delay, then is marked fired even if the scene is not found. Completion is checked
  ''' before firing, so the list is dropped one call later. E.g. items at 0 and 5 with start 100:
  ''' the first fires at 100, the second at 105, and the next call clears the list.
  ''' </summary>
  Private Sub ClockCueList(ByVal MFCTime As Double, ByVal PRJ As TProject, ByVal FadeMath As TFadeMath)
    If AktCueList Is Nothing Then Exit Sub
    Dim CL As TCueList = AktCueList
    Dim Kompl As Boolean = True
    For Each Item As tpCueListItem In CL.Items
      If Not Item.Ausgeführt Then Kompl = False
      If MFCTime >= CL.TempStartTime + Item.StartAt AndAlso Not Item.Ausgeführt Then
        Dim Scene As TScene = Nothing
        For Each SearchScene As TScene In PRJ.ScenesLib
          If SearchScene.GUID = Item.SceneGUID Then Scene = SearchScene : Exit For
        Next
        If Not Scene Is Nothing Then FadeMath.Scene_Execute("LIVEPANEL", PRJ.ChannelList, MFCTime, Scene, New TBlockTiming(Scene.InFadeTime, Scene.InDelayTime, False, 0, 0, 0, 0, 0), New TFadeOptions, False, 0)
        Item.Ausgeführt = True
      End If
    Next
    If Kompl Then AktCueList = Nothing
  End Sub
#End Region

#Region "Create Videostream"
  ''' <summary>
  ''' One buffer per universe 0..7; a buffer is only read when it has at least 513 bytes.
  ''' </summary>
  Public VideoStreamBuffer_Line1() As Byte
  Public VideoStreamBuffer_Line2() As Byte
  Public VideoStreamBuffer_Line3() As Byte
  Public VideoStreamBuffer_Line4() As Byte
  Public VideoStreamBuffer_Line5() As Byte
  Public VideoStreamBuffer_Line6() As Byte
  Public VideoStreamBuffer_Line7() As Byte
  Public VideoStreamBuffer_Line8() As Byte
  ''' <summary>
  ''' Returns the stream byte for the address; e.g. a stored 200 becomes 51200 and is divided back
  ''' to 200. Invalid addresses, universes above 7 and missing or short buffers give 0.
  ''' </summary>
  Friend Function InsertStreamDataVideo(ByVal PatchADR As DMXAddress) As Integer
    Dim retVal As Integer
    If PatchADR.IsValid AndAlso PatchADR.DMXLine = 0 AndAlso Not VideoStreamBuffer_Line1 Is Nothing AndAlso VideoStreamBuffer_Line1.Length >= 513 Then
      Dim TempVal As Integer = VideoStreamBuffer_Line1(PatchADR.DMXChannel) * 256
      If TempVal > retVal Then retVal = TempVal
    End If
    If PatchADR.IsValid AndAlso PatchADR.DMXLine = 1 AndAlso Not VideoStreamBuffer_Line2 Is Nothing AndAlso VideoStreamBuffer_Line2.Length >= 513 Then
      Dim TempVal As Integer = VideoStreamBuffer_Line2(PatchADR.DMXChannel) * 256
      If TempVal > retVal Then retVal = TempVal
    End If
    If PatchADR.IsValid AndAlso PatchADR.DMXLine = 2 AndAlso Not VideoStreamBuffer_Line3 Is Nothing AndAlso VideoStreamBuffer_Line3.Length >= 513 Then
      Dim TempVal As Integer = VideoStreamBuffer_Line3(PatchADR.DMXChannel) * 256
      If TempVal > retVal Then retVal = TempVal
    End If
    If PatchADR.IsValid AndAlso PatchADR.DMXLine = 3 AndAlso Not VideoStreamBuffer_Line4 Is Nothing AndAlso VideoStreamBuffer_Line4.Length >= 513 Then
      Dim TempVal As Integer = VideoStreamBuffer_Line4(PatchADR.DMXChannel) * 256
      If TempVal > retVal Then retVal = TempVal
    End If
    If PatchADR.IsValid AndAlso PatchADR.DMXLine = 4 AndAlso Not VideoStreamBuffer_Line5 Is Nothing AndAlso VideoStreamBuffer_Line5.Length >= 513 Then
      Dim TempVal As Integer = VideoStreamBuffer_Line5(PatchADR.DMXChannel) * 256
      If TempVal > retVal Then retVal = TempVal
    End If
    If PatchADR.IsValid AndAlso PatchADR.DMXLine = 5 AndAlso Not VideoStreamBuffer_Line6 Is Nothing AndAlso VideoStreamBuffer_Line6.Length >= 513 Then
      Dim TempVal As Integer = VideoStreamBuffer_Line6(PatchADR.DMXChannel) * 256
      If TempVal > retVal Then retVal = TempVal
    End If
    If PatchADR.IsValid AndAlso PatchADR.DMXLine = 6 AndAlso Not VideoStreamBuffer_Line7 Is Nothing AndAlso VideoStreamBuffer_Line7.Length >= 513 Then
      Dim TempVal As Integer = VideoStreamBuffer_Line7(PatchADR.DMXChannel) * 256
      If TempVal > retVal Then retVal = TempVal
    End If
    If PatchADR.IsValid AndAlso PatchADR.DMXLine = 7 AndAlso Not VideoStreamBuffer_Line8 Is Nothing AndAlso VideoStreamBuffer_Line8.Length >= 513 Then
      Dim TempVal As Integer = VideoStreamBuffer_Line8(PatchADR.DMXChannel) * 256
      If TempVal > retVal Then retVal = TempVal
    End If
    Return retVal / 256
  End Function
#End Region


#Region "Create Autohightligth"
  ''' <summary>
  ''' Keeps DefValue unless highlight is on, the channel is not selected for storing in the
  ''' programmer, the fixture is highlighted and the function uses highlight; in that case
  ''' HighLightValue is expanded to 16 bits, e.g. 255 becomes 65535.
  ''' </summary>
  Friend Function CheckHighLight(ByVal PRJ As TProject, ByVal ChannelList As TChannelList, ByVal FadeMath As TFadeMath, ByVal FN As TFunction, ByVal DefValue As Integer) As Integer
    If Not PRJ.States.HighLightEnabled Then Return DefValue 'AutoHighlight aus
    Dim tmpSceneItem As TSceneItem = CType(FadeMath.Programmer_GetChannel(FN.UID), TSceneItem)
    If Not tmpSceneItem Is Nothing AndAlso tmpSceneItem.tmpSelectForStore Then Return DefValue
    Dim ChannelFX As TFixture = ChannelList.Fixture(FN.UID)
    If Not ChannelFX.IsHightLighted Then Return DefValue
    Dim ValueDiv As Integer = DefValue
    If Not FN.UseHighLight Then Return DefValue
    Return DMXToLongDMX(FN.HighLightValue)
  End Function
#End Region

#Region "Create ACD"
  ''' <summary>
  ''' Sets Temp_ACDMaster (0..100) on light functions as ramps timed from switch on/off events. Pass
  ''' one uses power and valve functions listed as dependencies, pass two the fixture's own switches
  ''' acting on dependencies, and pass three those switches acting on the fixture's own light
  ''' functions. Later passes and later switches overwrite earlier results.
  ''' </summary>
  Friend Sub ComputeACD(ByVal F As TFixture, ByVal PRJ As TProject, ByVal ChanList As TChannelList, ByVal AktTime As Double)
    If PRJ Is Nothing Then Exit Sub
    If Not PRJ.States.ALC_Enabled Then Exit Sub
    Dim tmpDep As New List(Of TDependencies)
    Dim tmpControl As New List(Of TDependencies)
    ' Dependencies with UID 0 are ignored; colour, dimmer, white and amber go to the ramped list,
    ' power and valve to the controlling list.
    For Each Dep As TDependencies In F.Dependencies
      If Dep.UID > 0 AndAlso (Dep.DependencieType = TFunctionTypes.Red OrElse Dep.DependencieType = TFunctionTypes.Green OrElse Dep.DependencieType = TFunctionTypes.Blue) Then
        tmpDep.Add(Dep)
      End If
      If Dep.UID > 0 AndAlso (Dep.DependencieType = TFunctionTypes.Yellow OrElse Dep.DependencieType = TFunctionTypes.Magenta OrElse Dep.DependencieType = TFunctionTypes.Cyan) Then
        tmpDep.Add(Dep)
      End If
      If Dep.UID > 0 AndAlso Dep.DependencieType = TFunctionTypes.Dimmer Then
        tmpDep.Add(Dep)
      End If
      If Dep.UID > 0 AndAlso Dep.DependencieType = TFunctionTypes.White Then
        tmpDep.Add(Dep)
      End If
      If Dep.UID > 0 AndAlso Dep.DependencieType = TFunctionTypes.Amber Then
        tmpDep.Add(Dep)
      End If
      If Dep.UID > 0 AndAlso Dep.DependencieType = TFunctionTypes.Power Then
        tmpControl.Add(Dep)
      End If
      If Dep.UID > 0 AndAlso Dep.DependencieType = TFunctionTypes.Valve Then
        tmpControl.Add(Dep)
      End If
    Next
    Dim Switch As New List(Of TFunction)
    Dim LightFunctions As New List(Of TFunction)
    For Each Parameter As TParameter In F.Parameters
      For Each Func As TFunction In Parameter.Functions
        ' OnOff counts as a fixture switch here, though it is never taken from the dependencies.
        If Func.FunctionType = TFunctionTypes.Power OrElse Func.FunctionType = TFunctionTypes.Valve OrElse Func.FunctionType = TFunctionTypes.OnOff Then
          Switch.Add(Func)
        End If
        If Func.FunctionType = TFunctionTypes.Red OrElse Func.FunctionType = TFunctionTypes.Green OrElse Func.FunctionType = TFunctionTypes.Blue OrElse Func.FunctionType = TFunctionTypes.White OrElse Func.FunctionType = TFunctionTypes.Amber OrElse Func.FunctionType = TFunctionTypes.Dimmer Then
          LightFunctions.Add(Func)
        End If
      Next
    Next
    If tmpDep.Count > 0 AndAlso tmpControl.Count > 0 Then
      For Each Ctrl As TDependencies In tmpControl
        Dim CtrlFN As TFunction = ChanList.PFunction(Ctrl.UID)
        If Not CtrlFN Is Nothing Then
          'Einblendvorgang DS
          If CtrlFN.Temp_ValveIsOn Then
            For Each Dep As TDependencies In tmpDep
              Dim DepFN As TFunction = ChanList.PFunction(Dep.UID)
              ' In-ramp example: start 10, InDelay 1, InFade 2 gives 0 at 11, 50 at 12 and 100 at
              ' 13, then stays at 100; before 11 the value is left unchanged.
              If Not DepFN Is Nothing AndAlso Not AktTime < CtrlFN.Temp_ValveStartTime + DepFN.Temp_ACDInDelay Then
                Dim tmpZ As Double = AktTime - (CtrlFN.Temp_ValveStartTime + DepFN.Temp_ACDInDelay)
                If tmpZ >= 0 And tmpZ <= DepFN.Temp_ACDInFade AndAlso DepFN.Temp_ACDInFade > 0 Then
                  DepFN.Temp_ACDMaster = 100 / DepFN.Temp_ACDInFade * tmpZ
                Else
                  DepFN.Temp_ACDMaster = 100
                End If
              End If
            Next
          Else 'Ausblendvorgang DS
            If Not CtrlFN.Temp_ValveIsOn Then
              For Each Dep As TDependencies In tmpDep
                Dim DepFN As TFunction = ChanList.PFunction(Dep.UID)
                ' Out-ramp example: stop 20, OutDelay 0, OutFade 4 gives 50 at 22 and 0 from 24
                ' on.
                If Not DepFN Is Nothing AndAlso Not AktTime < CtrlFN.Temp_ValveStopTime + DepFN.Temp_ACDOutDelay Then
                  Dim tmpZ As Double = AktTime - (CtrlFN.Temp_ValveStopTime + DepFN.Temp_ACDOutDelay)
                  If tmpZ >= 0 And tmpZ <= DepFN.Temp_ACDOutFade AndAlso DepFN.Temp_ACDOutFade > 0 Then
                    DepFN.Temp_ACDMaster = 100 - (100 / DepFN.Temp_ACDOutFade * tmpZ)
                  Else
                    DepFN.Temp_ACDMaster = 0
                  End If
                End If
              Next
            End If
          End If
        End If
      Next
    End If

    If tmpDep.Count > 0 AndAlso Switch.Count > 0 Then
      For Each Switchs As TFunction In Switch
        'Einblendvorgang DS
        If Switchs.Temp_ValveIsOn Then
          For Each Dep As TDependencies In tmpDep
            Dim DepFN As TFunction = ChanList.PFunction(Dep.UID)
            If Not DepFN Is Nothing AndAlso Not AktTime < Switchs.Temp_ValveStartTime + DepFN.Temp_ACDInDelay Then
              Dim tmpZ As Double = AktTime - (Switchs.Temp_ValveStartTime + DepFN.Temp_ACDInDelay)
              If tmpZ >= 0 And tmpZ <= DepFN.Temp_ACDInFade AndAlso DepFN.Temp_ACDInFade > 0 Then
                DepFN.Temp_ACDMaster = 100 / DepFN.Temp_ACDInFade * tmpZ
              Else
                DepFN.Temp_ACDMaster = 100
              End If
            End If
          Next
        End If
        'Ausblendvorgang DS
        If Not Switchs.Temp_ValveIsOn Then
          For Each Dep As TDependencies In tmpDep
            Dim DepFN As TFunction = ChanList.PFunction(Dep.UID)
            If Not DepFN Is Nothing AndAlso Not AktTime < Switchs.Temp_ValveStopTime + DepFN.Temp_ACDOutDelay Then
              Dim tmpZ As Double = AktTime - (Switchs.Temp_ValveStopTime + DepFN.Temp_ACDOutDelay)
              If tmpZ >= 0 And tmpZ <= DepFN.Temp_ACDOutFade AndAlso DepFN.Temp_ACDOutFade > 0 Then
                DepFN.Temp_ACDMaster = 100 - (100 / DepFN.Temp_ACDOutFade * tmpZ)
              Else
                DepFN.Temp_ACDMaster = 0
              End If
            End If
          Next
        End If
      Next
    End If

    If Switch.Count > 0 AndAlso LightFunctions.Count > 0 Then
      For Each Switchs As TFunction In Switch
        'Einblendvorgang DS
        If Switchs.Temp_ValveIsOn Then
          For Each ctrlFN As TFunction In LightFunctions
            Dim DepFN As TFunction = ctrlFN
            If Not DepFN Is Nothing AndAlso Not AktTime < Switchs.Temp_ValveStartTime + DepFN.Temp_ACDInDelay Then
              Dim tmpZ As Double = AktTime - (Switchs.Temp_ValveStartTime + DepFN.Temp_ACDInDelay)
              If tmpZ >= 0 And tmpZ <= DepFN.Temp_ACDInFade AndAlso DepFN.Temp_ACDInFade > 0 Then
                DepFN.Temp_ACDMaster = 100 / DepFN.Temp_ACDInFade * tmpZ
              Else
                DepFN.Temp_ACDMaster = 100
              End If
            End If
          Next
        Else 'Ausblendvorgang DS
          If Not Switchs.Temp_ValveIsOn Then
            For Each ctrlFN As TFunction In LightFunctions
              Dim DepFN As TFunction = ctrlFN
              If Not DepFN Is Nothing AndAlso Not AktTime < Switchs.Temp_ValveStopTime + DepFN.Temp_ACDOutDelay Then
                Dim tmpZ As Double = AktTime - (Switchs.Temp_ValveStopTime + DepFN.Temp_ACDOutDelay)
                If tmpZ >= 0 And tmpZ <= DepFN.Temp_ACDOutFade AndAlso DepFN.Temp_ACDOutFade > 0 Then
                  DepFN.Temp_ACDMaster = 100 - (100 / DepFN.Temp_ACDOutFade * tmpZ)
                Else
                  DepFN.Temp_ACDMaster = 0
                End If
              End If
            Next
          End If
        End If
      Next
    End If
  End Sub
#End Region

#Region "Tools"
  ''' <summary>
  ''' Floor of the value divided by 256; e.g. 32896 gives 128.
  ''' </summary>
  Friend Function LongDMXToDMX(ByVal lngDMX As Integer) As Byte
    Dim RETVar As Byte = Int(lngDMX / 256)
    Return RETVar
  End Function
  ''' <summary>
  ''' Multiplies by 257 so that 255 maps to 65535; e.g. 128 gives 32896.
  ''' </summary>
  Friend Function DMXToLongDMX(ByVal DMX As Byte) As Integer
    Return (CInt(DMX) * 256) + DMX
  End Function
  ''' <summary>
  ''' Builds a temporary scene from the pattern's items with each UID replaced by the aggregate
  ''' function that has the same PatternGUID. Items without a match are dropped, and the scene is
  ''' executed under the aggregate GUID with no block timing.
  ''' </summary>
  Friend Sub ExecutePatternScene(ByVal PRJ As TProject, ByVal ChannelList As TChannelList, ByVal FadeMath As TFadeMath, ByVal MFCTime As Double, _
                          ByVal PatternSceneGUID As String, ByVal AufAggregatGUID As String, ByVal StopPattern As Boolean)
    'Pattern suchen
    Dim Pattern As TScene = FindPattern(PRJ, PatternSceneGUID)
    If Pattern Is Nothing Then Exit Sub
    Dim Execute As New TScene
    For Each pSzItem As TSceneItem In Pattern.Items
      'Suche nach dem Code im AUfAggregat
      Dim Func As TFunction = GetFunctionFromAggregat(PRJ, ChannelList, AufAggregatGUID, pSzItem.PatternGUID)
      If Not Func Is Nothing Then
        Dim NewItem As TSceneItem = pSzItem.Clone
        NewItem.UID = Func.UID
        Execute.Items.Add(NewItem)
      End If
    Next
    FadeMath.Scene_Execute(AufAggregatGUID, ChannelList, MFCTime, Execute, Nothing, New TFadeOptions, StopPattern, 0)
  End Sub
  ''' <summary>
  ''' First pattern with the GUID, or Nothing.
  ''' </summary>
  Friend Function FindPattern(ByVal PRJ As TProject, ByVal GUID As String) As TScene
    For Each Pattern As TScene In PRJ.Patterns
      If Pattern.GUID = GUID Then Return Pattern
    Next
    Return Nothing
  End Function
  ''' <summary>
  ''' First library scene with the GUID, or Nothing.
  ''' </summary>
  Friend Function FindScene(ByVal PRJ As TProject, ByVal GUID As String) As TScene
    For Each Scene As TScene In PRJ.ScenesLib
      If Scene.GUID = GUID Then Return Scene
    Next
    Return Nothing
  End Function
  ''' <summary>
  ''' Searches only patched fixtures of the aggregate and returns the first function with the
  ''' pattern GUID.
  ''' </summary>
  Friend Function GetFunctionFromAggregat(ByVal PRJ As TProject, ByVal ChannelList As TChannelList, ByVal AggGUID As String, ByVal PatternGuid As String) As TFunction
    For Each FX As TFixture In ChannelList.ListPatchedFixtures
      If FX.AggregatGUID = AggGUID Then
        For Each Parameter As TParameter In FX.Parameters
          For Each Func As TFunction In Parameter.Functions
            If Func.PatternGUID = PatternGuid Then Return Func
          Next
        Next
      End If
    Next
    Return Nothing
  End Function
#End Region

#Region "Export "
  Partial Private Class TChannelThreads
    Public mThread As Threading.Thread
    Public CTransform As TChannelTransform
    ''' <summary>
    ''' Creates the worker and starts its thread in the background. The thread waits until the
    ''' caller has set PRJ, then runs Compute, which waits for Begin.
    ''' </summary>
    Sub New(ByVal Parent As TTransformer)
      CTransform = New TChannelTransform(Parent)
      mThread = New Threading.Thread(AddressOf Run)
      mThread.IsBackground = True
      mThread.Start()
    End Sub
    ''' <summary>
    ''' Waits on a 1 ms poll until the threaded path assigns PRJ, returning early on exit; Compute
    ''' then runs on this thread until it returns.
    ''' </summary>
    Private Sub Run()
      Do While CTransform.PRJ Is Nothing
        If CTransform.ExitThread Then Exit Sub
        Threading.Thread.Sleep(1)
      Loop
      CTransform.Compute()
    End Sub
    ''' <summary>
    ''' Only raises the exit flag; the thread itself is not joined.
    ''' </summary>
    Sub Dispose()
      CTransform.ExitThread = True
    End Sub
  End Class
#End Region

End Class

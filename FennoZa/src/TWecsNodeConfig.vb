' Holds a node's digital-input setup as items with trigger actions and round-trips it through an
' XML file. The constructor seeds eight inputs, each with a "pos" and a "neg" action. Save writes
' a root with Version, CreateDate and LastUpdate, then a Digital_Inputs element in which each item
' and its actions serialize themselves; Load walks the same tree back. Both show any exception in
' a message box and return False.
Imports System.Xml

Public Class TWecsNodeConfig

  Property DigitalInputs As New List(Of TWecsNodeConfigItem)

  ''' <summary>
  ''' Set once at construction; Save writes it as CreateDate while LastUpdate always takes the
  ''' current time.
  ''' </summary>
  Private CreateDate As Date = Now

  Public Sub New()
    '8 Eingänge
    For index As Integer = 0 To 7
      Dim i As New TWecsNodeConfigItem
      ' The Integer index becomes the String name, so inputs are named "0" to "7".
      i.Name = index
      DigitalInputs.Add(i)
      Dim act As New TWecsNodeConfigActions
      act.Trigger = "pos"
      i.Actions.Add(act)
      Dim act2 As New TWecsNodeConfigActions
      act2.Trigger = "neg"
      i.Actions.Add(act2)
    Next
  End Sub


  Public Function Save(ByVal File As IO.FileInfo) As Boolean
    Dim mXmlDoc As New XmlDocument
    Try

      Dim rootNode As XmlNode = CreateFirstNode(mXmlDoc, "Brinerix_WecsIInode_config")
      AddAttribute(rootNode, "Version", "1.0")
      AddAttribute(rootNode, "CreateDate", CreateDate)
      AddAttribute(rootNode, "LastUpdate", Now)

      Dim digital_inputs As XmlNode = AddNode(rootNode, "Digital_Inputs")
      For Each item As TWecsNodeConfigItem In DigitalInputs
        Dim i As XmlNode = AddNode(digital_inputs, "DI")
        item.ToXML(i)
      Next

      mXmlDoc.AppendChild(rootNode)
      ' If the delete succeeds and the write then throws, False is returned and no file remains.
      If File.Exists Then
        File.Delete()
      End If
      mXmlDoc.Save(File.FullName)
      Return True
    Catch ex As Exception
      MsgBox(ex.Message)
      Return False
    Finally
      mXmlDoc = Nothing
    End Try
  End Function

  Public Function Load(ByVal File As IO.FileInfo) As Boolean
    If Not File.Exists Then
      Return False
    End If

    Dim mXmlDoc As New XmlDocument
    ' Keeps Load from resolving external DTDs or entities the file may reference.
    mXmlDoc.XmlResolver = Nothing
    Try
      mXmlDoc.Load(File.FullName)
      Dim rootNode As XmlNode = GetNode(mXmlDoc, "Brinerix_WecsIInode_config")
      If rootNode IsNot Nothing Then
        GetAttribute(rootNode, "Version", "1.0")
        GetAttribute(rootNode, "CreateDate", CreateDate)
        GetAttribute(rootNode, "LastUpdate", Now)

        Dim digital_inputs As XmlNode = GetNode(rootNode, "Digital_Inputs")
        If digital_inputs IsNot Nothing Then
          ' Existing inputs are dropped only once Digital_Inputs is found; an exception later
          ' leaves just the items read so far.
          DigitalInputs.Clear()
          For Each DI As XmlNode In digital_inputs
            Dim item As New TWecsNodeConfigItem
            item.FromXML(DI)
            DigitalInputs.Add(item)
          Next
          Return True
        End If
        ' A root without Digital_Inputs gives False and leaves DigitalInputs untouched.
        Return False

      Else
        Return False
      End If


    Catch ex As Exception
      MsgBox(ex.Message)
      Return False
    Finally
      mXmlDoc = Nothing
    End Try
  End Function

End Class

Public Class TWecsNodeConfigItem

  Property Name As String
  Property Actions As New List(Of TWecsNodeConfigActions)

  Public Sub ToXML(ByVal n As XmlNode)
    AddAttribute(n, "Name", Name)
    For Each a As TWecsNodeConfigActions In Actions
      Dim Action As XmlNode = AddNode(n, "Action")
      a.ToXML(Action)
    Next
  End Sub

  ''' <summary>
  ''' Appends to Actions without clearing it, so it suits a fresh item; every child node of n
  ''' becomes an action, whatever its name.
  ''' </summary>
  Public Sub FromXML(ByVal n As XmlNode)
    GetAttribute(n, "Name", Name)
    For Each Node As XmlNode In n
      Dim act As New TWecsNodeConfigActions
      act.FromXML(Node)
      Actions.Add(act)
    Next
  End Sub

End Class

Public Class TWecsNodeConfigActions

  Property Trigger As String
  Property Cmd As String = "NoAction"
  Property Param1 As String
  Property Param2 As String
  Property Hint As String

  Public Sub ToXML(ByVal n As XmlNode)
    AddAttribute(n, "Trigger", Trigger)
    AddAttribute(n, "Cmd", Cmd)
    AddAttribute(n, "Param1", Param1)
    AddAttribute(n, "Param2", Param2)
    AddAttribute(n, "Hint", Hint)
  End Sub

  Public Sub FromXML(ByVal n As XmlNode)
    GetAttribute(n, "Trigger", Trigger)
    GetAttribute(n, "Cmd", Cmd)
    GetAttribute(n, "Param1", Param1)
    GetAttribute(n, "Param2", Param2)
    GetAttribute(n, "Hint", Hint)
  End Sub

End Class

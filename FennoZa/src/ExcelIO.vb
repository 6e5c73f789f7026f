' Reads and writes fixture lists and a parts list as Excel 8.0 workbooks through the Jet OLE DB
' provider. The export methods first build a DataTable in memory, then delete any existing file
' and pass the table to ExportExcelTable, which creates a sheet with CREATE TABLE and inserts the
' rows through a data adapter. The import methods call ImportExcelTable to read the "FixtureList"
' sheet and map each row onto a new TFixture, with CDBNull turning empty cells into "" and
' removing a leading "@" or "#". The RDM pair writes universes one higher than stored and
' subtracts the one again when reading.
Imports System.Data.OleDb
Imports System.IO

Public Class ExcelIO

    ''' <summary>
    ''' One line of the parts list, counting fixtures that share a waterpattern number and a library
    ''' type GUID; it is a class, so AddToOrder can raise Count on the entry inside the list while
    ''' looping over it.
    ''' </summary>
    Private Class TOrderFix
        Public WP_ID As Integer
        Public WP As String
        Public TypeGUID As String
        Public FixName As String
        Public Manufacturer As String
        Public OrderNumber As String
        Public Count As Integer
    End Class


    Private Structure TpOrder
        Dim Anzahl As Integer
        Dim Wasserbild As String
        Dim Hersteller As String
        Dim Gerätename As String
        Dim Description As String
        Dim Location As String
    End Structure

    ''' <summary>
    ''' Returns the text with every "." removed, for example "Pos.X" becomes "PosX"; the same
    ''' cleaned name is used in CREATE TABLE, the INSERT column list and the parameter source
    ''' columns, so all three stay consistent.
    ''' </summary>
    Private Shared Function OS(ByVal Word As String) As String

        Dim index As Integer
        index = Word.IndexOf(".")
        ' IndexOf returns -1 once no dot is left, so text without dots, including "", comes back
        ' unchanged.
        Do Until index <= -1
            Word = Word.Remove(index, 1)
            index = Word.IndexOf(".")
        Loop
        OS = Word
    End Function

    ''' <summary>
    ''' Writes the table to a new workbook file as a sheet named after Table.TableName, keeping the
    ''' column order of Table.Columns.
    ''' </summary>
    Private Shared Sub ExportExcelTable(ByVal Table As DataTable, ByVal File As FileInfo)
        If My.Computer.FileSystem.FileExists(File.FullName) Then
            My.Computer.FileSystem.DeleteFile(File.FullName)
        End If

        Dim Anweisung, Anweisung2, AW3 As String
        Dim Column As DataColumn
        Dim Row, newRow As DataRow
        Dim i As Integer
        Anweisung = "" : Anweisung2 = "" : AW3 = ""
        ' HDR=YES makes the first sheet row hold the column names, which the later SELECT uses as
        ' field names.
        Using Connection As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & File.FullName _
            & ";Extended Properties=""Excel 8.0;HDR=YES""")
            Connection.Open()
            ' Builds three strings side by side: column definitions, the column list and the
            ' placeholder list; for columns A (String) and B (Int32) they end up as "CREATE TABLE
            ' [T] (A Char, B Number)", "(A, B)" and "(?,?)".
            Anweisung = "CREATE TABLE [" & Table.TableName & "] ("
            Anweisung2 = "("
            AW3 = "("
            'Folgende Routine erzeugt aus der Table die EXCEL-Datei (hier Tabelle genannt)
            For Each Column In Table.Columns
                Anweisung &= OS(Column.ColumnName)
                Anweisung2 &= OS(Column.ColumnName) & ", "
                AW3 &= "?,"

                ' The Jet column type is chosen from the .NET type name; any type not listed here,
                ' such as Guid, becomes Text.
                Select Case Column.DataType.Name
                    Case "SByte", "Byte", "Int16", "Int32", "Int64", "Decimal", "Double", "Single"
                        Anweisung &= " Number, "
                    Case "Boolean"
                        Anweisung &= " Bit, "
                    Case "Char", "String"
                        Anweisung &= " Char, "
                    Case "DateTime"
                        Anweisung &= " DateTime, "
                    Case Else
                        Anweisung &= " Text, "
                End Select
            Next
            ' These trims drop the ", " or "," that is left behind after the last column before
            ' each string is closed.
            Anweisung = Anweisung.Remove(Anweisung.Length - 2, 2)
            Anweisung &= ")" : Anweisung2 = Anweisung2.Remove(Anweisung2.Length - 2, 2)
            Anweisung2 &= ")"
            AW3 = AW3.Remove(AW3.Length - 1, 1)
            AW3 &= ")"

            'Hier werden die Daten in die DATEI geschrieben.
            Using AccessComm As New OleDbCommand(Anweisung.ToString, Connection)
                AccessComm.ExecuteNonQuery()
            End Using
            ' The "$" form reads back the sheet that was just created, so Fill produces an empty
            ' DataTable whose columns match the sheet; rows added to it are then written by
            ' Update.
            Using ExcellTable As New OleDbDataAdapter("SELECT * FROM [" & Table.TableName & "$]", Connection)
                Using ExcellSet As New DataSet
                    ExcellTable.Fill(ExcellSet, Table.TableName)
                    ' OLE DB matches "?" placeholders by position, so the parameters below must be
                    ' added in the same column order as Anweisung2; the source column names let
                    ' the adapter take each value from the matching column of the added rows.
                    ExcellTable.InsertCommand = New OleDbCommand("INSERT INTO [" & Table.TableName & "] " & Anweisung2.ToString & " VALUES " & AW3.ToString, Connection)
                    For Each Column In Table.Columns
                        Select Case Column.DataType.Name
                            Case "SByte", "Byte", "Int16", "Int32", "Int64", "Decimal", "Double", "Single"
                                ExcellTable.InsertCommand.Parameters.Add("@" & OS(Column.ColumnName), OleDbType.Numeric, 100, OS(Column.ColumnName))
                            Case "Boolean"
                                ExcellTable.InsertCommand.Parameters.Add("@" & OS(Column.ColumnName), OleDbType.Boolean, 100, OS(Column.ColumnName))
                            Case "Char", "String"
                                ' Text columns get a parameter size of 65536 characters, while the
                                ' other types use 100.
                                ExcellTable.InsertCommand.Parameters.Add("@" & OS(Column.ColumnName), OleDbType.Char, 65536, OS(Column.ColumnName))
                            Case "DateTime"
                                ExcellTable.InsertCommand.Parameters.Add("@" & OS(Column.ColumnName), OleDbType.DBTimeStamp, 100, OS(Column.ColumnName))
                            Case Else
                                ExcellTable.InsertCommand.Parameters.Add("@" & OS(Column.ColumnName), OleDbType.Char, 65536, OS(Column.ColumnName))
                        End Select
                    Next

                    For Each Row In Table.Rows
                        ' Rows marked Deleted are skipped, because their current values cannot be
                        ' read.
                        If Not Row.RowState = DataRowState.Deleted Then
                            newRow = ExcellSet.Tables.Item(Table.TableName).NewRow()
                            For i = 0 To Table.Columns.Count - 1
                                ' Values are copied by column index, which relies on the sheet's
                                ' columns coming back in the same order as Table.Columns.
                                newRow(i) = Row(i)
                            Next
                            ExcellSet.Tables.Item(Table.TableName).Rows.Add(newRow)
                        End If
                    Next

                    ' Update sends each row added above, all of them in Added state, through
                    ' InsertCommand.
                    ExcellTable.Update(ExcellSet, Table.TableName)
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Reads one whole sheet into a new DataTable; on any failure it closes the connection, shows
    ''' the error message and returns Nothing, which the callers check for.
    ''' </summary>
    Private Shared Function ImportExcelTable(ByVal Filename As String, ByVal TabellenName As String) As DataTable

        Dim AdoConnection As OleDbConnection = Nothing
        Try
            Dim ConnectionString, ConnectText, v_DateiPfad As String
            Dim AdoCommand As OleDbCommand
            Dim AdoDaten As OleDbDataAdapter
            v_DateiPfad = Filename

            ConnectionString = "Provider=Microsoft.Jet.OleDb.4.0;Data Source=" + v_DateiPfad + ";Extended Properties='Excel 8.0;HDR=Yes;'"  'Für Excel.

            AdoConnection = New OleDbConnection(ConnectionString)
            AdoConnection.Open()
            ' The "$" after the name addresses the worksheet itself rather than a named range.
            ConnectText = "SELECT * FROM [" & TabellenName & "$]"

            AdoCommand = New OleDbCommand(ConnectText, AdoConnection)
            AdoDaten = New OleDbDataAdapter(AdoCommand)
            Dim Neu As New DataTable
            AdoDaten.Fill(Neu)
            AdoConnection.Close()
            AdoConnection = Nothing
            AdoCommand = Nothing
            AdoDaten = Nothing
            Return Neu
        Catch ex As System.Exception
            If AdoConnection IsNot Nothing Then AdoConnection.Close()
            MsgBox(ex.Message)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Maps the columns written by ExportFixtureListToExcel back onto fixtures; Range, FixType,
    ''' Positions and Rotations are written there but not read here, and a missing column makes
    ''' Row.Item throw, which this method does not catch.
    ''' </summary>
    Public Shared Function ImportFixtureListFromExcel(ByVal Filename As FileInfo) As List(Of TFixture)
        Dim Tabelle As DataTable = ImportExcelTable(Filename.FullName, "FixtureList")
        Dim RTL As New List(Of TFixture)
        If Not Tabelle Is Nothing Then
            For Each Row As DataRow In Tabelle.Rows
                Dim nF As New TFixture
                nF.FixGUID = CDBNull(Row.Item("FixGUID"))
                nF.WaterPicture = CDBNull(Row.Item("Waterpattern"))
                nF.SerialNo = CDBNull(Row.Item("SerialNumber"))
                nF.PatchID = CDBNull(Row.Item("PatchID"))
                nF.Name = CDBNull(Row.Item("Fixturename"))
                nF.DMXLine = CDBNull(Row.Item("Universe"))
                nF.DMXAddress = CDBNull(Row.Item("DMXAddress"))
                nF.Description = CDBNull(Row.Item("Description"))
                nF.Location = CDBNull(Row.Item("Location"))
                RTL.Add(nF)
            Next
        End If
        Return RTL
    End Function

    Private Shared Function CDBNull(ByVal vData As Object) As String
        If Not IsDBNull(vData) Then
            If Left(vData, 1) = "@" Then
                ' Mid from position 2 with the full length as count simply returns everything
                ' after the first character.
                vData = Mid(vData, 2, Len(vData))
            End If
            If Left(vData, 1) = "#" Then
                vData = Mid(vData, 2, Len(vData))
            End If
        End If
        If IsDBNull(vData) Then CDBNull = "" Else CDBNull = vData
    End Function

    ''' <summary>
    ''' Reads the sheet written by ExportFixtureListToExcel_RDM, including the four serial number
    ''' columns and the sub-device ID.
    ''' </summary>
    Public Shared Function ImportFixtureListFromExcel_RDM(ByVal File As FileInfo) As List(Of TFixture)
        Dim Tabelle As DataTable = ImportExcelTable(File.FullName, "FixtureList")
        Dim RTL As New List(Of TFixture)
        If Not Tabelle Is Nothing Then
            For Each Row As DataRow In Tabelle.Rows
                Dim nF As New TFixture

                nF.FixGUID = CDBNull(Row.Item("FixGUID"))
                nF.WaterPicture = CDBNull(Row.Item("Waterpattern"))
                nF.SerialNo = CDBNull(Row.Item("SNr1"))
                nF.SerialNo2 = CDBNull(Row.Item("SNr2"))
                nF.SerialNo3 = CDBNull(Row.Item("SNr3"))
                nF.SerialNo4 = CDBNull(Row.Item("SNr4"))
                ' Val reads the leading number of the text, so "3x" gives 3, while "" or "abc"
                ' gives 0.
                nF.TempSubDeviceID = Val(CDBNull(Row.Item("SubDeviceID")))
                nF.PatchID = CDBNull(Row.Item("PatchID"))
                nF.Name = CDBNull(Row.Item("Fixturename"))
                ' The RDM sheet counts universes from 1, as ExportFixtureListToExcel_RDM writes them.
                nF.DMXLine = CDBNull(Row.Item("Universe")) - 1
                nF.DMXAddress = CDBNull(Row.Item("DMXAddress"))
                nF.Description = CDBNull(Row.Item("Description"))
                nF.Location = CDBNull(Row.Item("Location"))
                RTL.Add(nF)
            Next
        End If
        Return RTL
    End Function

    ''' <summary>
    ''' Adds rows layer by layer in LayerList order and, within each layer, in FixtureList order; a
    ''' fixture whose LayerGUID matches no layer is left out of the sheet.
    ''' </summary>
    Public Shared Sub ExportFixtureListToExcel_RDM(ByVal LayerList As List(Of TLayer), ByVal FixtureList As List(Of TFixture), ByVal File As FileInfo)
        Try
            Dim Tabelle As New DataTable("FixtureList")
            Tabelle.Columns.Add("Waterpattern", GetType(String))
            Tabelle.Columns.Add("SNr1", GetType(String))
            Tabelle.Columns.Add("SNr2", GetType(String))
            Tabelle.Columns.Add("SNr3", GetType(String))
            Tabelle.Columns.Add("SNr4", GetType(String))
            Tabelle.Columns.Add("SubDeviceID", GetType(String))
            Tabelle.Columns.Add("PatchID", GetType(String))
            Tabelle.Columns.Add("Fixturename", GetType(String))
            Tabelle.Columns.Add("Universe", GetType(String))
            Tabelle.Columns.Add("DMXAddress", GetType(String))
            Tabelle.Columns.Add("Description", GetType(String))
            Tabelle.Columns.Add("FixType", GetType(String))
            Tabelle.Columns.Add("Location", GetType(String))
            Tabelle.Columns.Add("FixGUID", GetType(String))

            For Each Layer As TLayer In LayerList
                For Each Fix As TFixture In FixtureList
                    If Fix.LayerGUID = Layer.GUID Then
                        Dim Row As DataRow = Tabelle.Rows.Add
                        Row.Item("FixGUID") = Fix.FixGUID
                        Row.Item("Waterpattern") = Fix.WaterPicture
                        Row.Item("SNr1") = Fix.SerialNo
                        Row.Item("SNr2") = Fix.SerialNo2
                        Row.Item("SNr3") = Fix.SerialNo3
                        Row.Item("SNr4") = Fix.SerialNo4
                        ' SubDeviceID is always written as "0", whatever the fixture holds.
                        Row.Item("SubDeviceID") = "0"
                        Row.Item("PatchID") = Fix.PatchID
                        Row.Item("FixtureName") = Fix.Name
                        ' Universe is written as DMXLine plus one here, and the RDM import takes the
                        ' one off again, while ExportFixtureListToExcel writes DMXLine as it is.
                        Row.Item("Universe") = Fix.DMXLine + 1
                        Row.Item("DMXAddress") = Fix.DMXAddress
                        Row.Item("Description") = Fix.Description
                        ' The fixture type is written as its enum member name; a value with no
                        ' named member gives Nothing.
                        Row.Item("FixType") = System.Enum.GetName(GetType(TFixtureType), Fix.FixType)
                        Row.Item("Location") = Fix.Location
                    End If
                Next
            Next
            ' The file is removed before ExportExcelTable creates the workbook with CREATE TABLE.
            If File.Exists Then
                File.Delete()
            End If
            ExportExcelTable(Tabelle, File)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Columns are added without a type and so default to String, which ExportExcelTable maps to
    ''' Char columns in the sheet.
    ''' </summary>
    Public Shared Sub ExportFixtureListToExcel(ByVal LayerList As List(Of TLayer), ByVal FixtureList As List(Of TFixture), ByVal File As FileInfo)
        Try
            Dim Tabelle As New DataTable("FixtureList")
            Tabelle.Columns.Add("FixGUID")
            Tabelle.Columns.Add("Waterpattern")
            Tabelle.Columns.Add("SerialNumber")
            Tabelle.Columns.Add("PatchID")
            Tabelle.Columns.Add("Fixturename")
            Tabelle.Columns.Add("Universe")
            Tabelle.Columns.Add("DMXAddress")
            Tabelle.Columns.Add("Range")
            Tabelle.Columns.Add("Description")
            Tabelle.Columns.Add("FixType")
            Tabelle.Columns.Add("Location")
            Tabelle.Columns.Add("Positions")
            Tabelle.Columns.Add("Rotations")

            For Each Layer As TLayer In LayerList
                For Each Fix As TFixture In FixtureList
                    If Fix.LayerGUID = Layer.GUID Then
                        Dim Row As DataRow = Tabelle.Rows.Add
                        Row.Item("FixGUID") = Fix.FixGUID
                        Row.Item("Waterpattern") = Fix.WaterPicture
                        Row.Item("SerialNumber") = Fix.SerialNo
                        Row.Item("PatchID") = Fix.PatchID
                        Row.Item("FixtureName") = Fix.Name
                        Row.Item("Universe") = Fix.DMXLine
                        Row.Item("DMXAddress") = Fix.DMXAddress
                        ' Range comes from the fixture's GetRange and is written for display only,
                        ' since the import does not read it.
                        Row.Item("Range") = Fix.GetRange
                        Row.Item("Description") = Fix.Description
                        Row.Item("FixType") = System.Enum.GetName(GetType(TFixtureType), Fix.FixType)
                        Row.Item("Location") = Fix.Location
                        ' Coordinates are divided by 100 and labelled in metres, so X = 250 is
                        ' written as "x:2.50m"; Format uses the current culture's decimal
                        ' separator.
                        Row.Item("Positions") = "x:" & Format(Fix.X / 100, "0.00") & "m y:" & Format(Fix.Y / 100, "0.00") & "m z:" & Format(Fix.Z / 100, "0.00") & "m "
                        ' Dividing by 1 turns the rotation into a Double before formatting, so a
                        ' rotation of 90 is written as "90.00°".
                        Row.Item("Rotations") = "x:" & Format(Fix.RotX / 1, "0.00") & "° y:" & Format(Fix.RotY / 1, "0.00") & "° z:" & Format(Fix.RotZ / 1, "0.00") & "° "
                    End If
                Next
            Next
            If File.Exists Then
                File.Delete()
            End If
            ExportExcelTable(Tabelle, File)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Groups fixtures into parts-list entries through AddToOrder, sorts them by waterpattern
    ''' number and writes them to a "ListOfComponents" sheet.
    ''' </summary>
    Public Shared Sub ExportStückliste(ByVal FixtureList As List(Of TFixture), ByVal File As FileInfo)
        Try
            'Neue Liste mit Komponenten anlegen!
            Dim TempList As New List(Of TOrderFix)
            For Each Fix As TFixture In FixtureList
                AddToOrder(TempList, Fix)
            Next

            'Liste sortieren
            Dim OfList = (From TOrderFix In TempList Order By TOrderFix.WP_ID Select TOrderFix)
            Dim SortedList As New List(Of TOrderFix)
            SortedList.AddRange(OfList)

            Dim Tabelle As New DataTable("ListOfComponents")
            Tabelle.Columns.Add("Waterpattern")
            Tabelle.Columns.Add("NumComponents")
            Tabelle.Columns.Add("Ordernumber")
            Tabelle.Columns.Add("Manufacturer")
            Tabelle.Columns.Add("Fixturename")
            For Each Component As TOrderFix In SortedList
                Dim Row As DataRow = Tabelle.Rows.Add
                Row.Item("Waterpattern") = Component.WP
                Row.Item("NumComponents") = Component.Count
                Row.Item("Ordernumber") = Component.OrderNumber
                Row.Item("Manufacturer") = Component.Manufacturer
                Row.Item("Fixturename") = Component.FixName
            Next

            If File.Exists Then
                File.Delete()
            End If

            ExportExcelTable(Tabelle, File)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Counts the fixture under the entry with the same waterpattern number and LibGUID, or adds a
    ''' new entry with Count 1 taking name, manufacturer and order number from this fixture.
    ''' </summary>
    Private Shared Sub AddToOrder(ByVal lst As List(Of TOrderFix), ByVal F As TFixture)
        Dim Contained As Boolean
        ' The waterpattern number is the text before the first ".", so "12.3" gives 12; empty or
        ' non-numeric text gives 0 through Val.
        Dim sp() As String = Split(F.WaterPicture, ".")
        Dim wp As Integer = 0
        If sp.Length > 0 Then
            wp = Val(sp(0))
        End If
        Contained = False

        For Each orf As TOrderFix In lst
            ' Both the number and the type GUID must match, so one type used in two waterpatterns
            ' gives two entries.
            If orf.WP_ID = wp And orf.TypeGUID = F.LibGUID Then
                Contained = True
                orf.Count += 1
                Exit For
            End If
        Next

        If Contained Then
            Exit Sub
        End If

        Dim nf As New TOrderFix
        nf.Count = 1
        nf.FixName = F.Name
        nf.Manufacturer = F.Manufacturer
        nf.OrderNumber = F.OrderNo
        nf.TypeGUID = F.LibGUID
        nf.WP_ID = wp
        ' Fixtures with number 0 are grouped under the label "no details" instead of "WP-" plus
        ' the number, for example "WP-12".
        If wp > 0 Then
            nf.WP = "WP-" & wp
        Else
            nf.WP = "no details"
        End If
        lst.Add(nf)

    End Sub

    ''' <summary>
    ''' Gathers the distinct waterpattern strings in first-seen order, then for each one gathers the
    ''' distinct LibGUIDs of the fixtures using it.
    ''' </summary>
    Public Shared Sub ExportStücklisteOrderByWaterpicture(ByVal FixtureList As List(Of TFixture), ByVal File As FileInfo)
        'Liste nach Waterpattern ordnen!
        Dim ListOfWaterpictures As New List(Of String)
        For Each F As TFixture In FixtureList
            Dim WP As String = F.WaterPicture
            ' The check compares whole strings exactly, so "12.1" and "12.2" count as different
            ' waterpatterns, unlike the number-based grouping in AddToOrder.
            If ListOfWaterpictures.IndexOf(WP) = -1 Then
                ListOfWaterpictures.Add(WP)
            End If
        Next

        For Each cb As String In ListOfWaterpictures
            Dim FL = (From TFixture In FixtureList Where TFixture.WaterPicture = cb Select TFixture)
            Dim CL As New List(Of TFixture)
            CL.AddRange(FL)
            Dim TypeNames As New List(Of String)
            For Each F As TFixture In CL
                ' Each type GUID is kept once per waterpattern, in the order the fixtures appear
                ' in FixtureList.
                If TypeNames.IndexOf(F.LibGUID) = -1 Then
                    TypeNames.Add(F.LibGUID)
                End If
            Next
        Next

    End Sub

End Class

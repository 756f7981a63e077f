Imports System.Data.SqlClient
Imports System.Text
Imports System.Xml

''' <summary>
''' Builds and reads an XML description of SQL work: a root "Sql" element holding Insert, Update and
''' Delete children and raw "sql" text children. Each statement child carries a Table attribute, one
''' child element per column, and an optional Where child wrapped in CDATA. Callers fill an IList of
''' ColumnNameValue entries. An AddXmlFor* overload turns that list into one statement child through
''' InsertDataIntoXMLNode and then empties the list so it can be reused for the next statement. The
''' private helpers turn a statement child back into SET lists, column lists, parameter lists and
''' WHERE text. AddParValue binds the values on a shared connection and transaction, looking up
''' foreign keys in a hashtable and generating voucher numbers or character IDs through the
''' numbering functions, which all end in ReturnNewNumber.
''' </summary>
Public Class clsXmlUtility
#Region "Enumraion"
    ''' <summary>
    ''' Radix for ReturnNewNumber. A value n means the digits are the first n entries of its digit
    ''' table. Ten uses 0-9, TwentySix uses 0-9 then A-P, and ThirtySix uses 0-9 then A-Z.
    ''' </summary>
    Public Enum Base
        Ten = 10
        TwentySix = 26
        ThirtySix = 36
    End Enum
    ''' <summary>
    ''' Width of a generated character ID. GenerateCharID and GenerateChildID use it only to build
    ''' the all-zero seed when no earlier ID exists. The AddXmlForInsert overloads store its numeric
    ''' value as the NoOfChar attribute.
    ''' </summary>
    Public Enum NoOfChar
        OneDigit = 1
        TwoDigit = 2
        ThreeDigit = 3
        FourDigit = 4
        FiveDigit = 5
        SixDigit = 6
        SevenDigit = 7
        EightDigit = 8
        NineDigit = 9
        TenDigit = 10
    End Enum
#End Region
#Region "Enumeration"
    ''' <summary>
    ''' Tells AddParValue which kind of statement the parameters are for. Only Update changes its
    ''' behaviour, by leaving the ID column out of the parameters.
    ''' </summary>
    Private Enum IUD
        Insert
        Update
        Delete
    End Enum
#End Region
    Public Enum ReportType
        Master
        Voucher
    End Enum

#Region "Internal Function"
    ''' <summary>
    ''' XElement.Value joins all descendant text. For a Delete element built by AddXmlForDelete, the
    ''' only descendant text is the Where CDATA, so the result is " WHERE " followed by that clause.
    ''' </summary>
    Private Shared Function GetDeleteCommand(ByVal xElement As XElement) As String
        Dim strSql As String = " WHERE " & xElement.Value
        Return strSql
    End Function
    Private Shared Function GetUpdateCommand(ByVal xElement As XElement, ByVal sIDColumnName As String) As String
        Dim strSql As String = " set "
        For Each subNode As XElement In xElement.Elements
            If subNode.Name.LocalName.ToLower <> "where" Then
                If subNode.Name.LocalName.ToLower <> sIDColumnName.ToLower Then
                    strSql = strSql & subNode.Name.LocalName & "=@" & subNode.Name.LocalName & ","
                End If
            Else
                ' Cuts the trailing comma of the last pair. This expects at least one column
                ' before the Where child and expects Where to come last, which is the order
                ' AddXmlForUpdate produces.
                strSql = strSql.Remove(strSql.Length - 1)
                strSql = strSql & " where " & subNode.Value
            End If
        Next
        Return strSql
    End Function

    ''' <summary>
    ''' Returns " where " plus the text of the first Where child, ignoring case in the element name.
    ''' Later Where children are ignored, and the result is an empty string when there is none.
    ''' </summary>
    Private Shared Function GetWhereCondFromXmlNode(ByVal xElement As XElement) As String
        Dim strSql As String = ""
        For Each subNode As XElement In xElement.Elements
            If subNode.Name.LocalName.ToLower = "where" Then
                strSql = strSql & " where " & subNode.Value
                Exit For
            End If
        Next
        Return strSql
    End Function
    ''' <summary>
    ''' Lists the local names of all children except Where, in document order. GetParmFromXml walks
    ''' the same children with the same filter, so the INSERT column list and the VALUES list line
    ''' up one to one.
    ''' </summary>
    Private Shared Function GetColumnNameFromXmlNode(ByVal xElement As XElement) As String
        'This function returns the column value
        Dim strSql As New Text.StringBuilder
        For Each subNode As XElement In xElement.Elements
            If subNode.Name.LocalName.ToLower <> "where" Then
                strSql.Append(subNode.Name.LocalName & ",")
            End If

        Next
        ' Strips the final comma, so children qty, rate and Where give "qty,rate". With no column
        ' child the builder is empty and Remove(-1) throws ArgumentOutOfRangeException.
        Return strSql.ToString.Remove(strSql.Length - 1)
    End Function

    Private Shared Function GetParmFromXml(ByVal xElement As XElement) As String
        'This function returns the column value
        Dim strSql As New Text.StringBuilder
        For Each subNode As XElement In xElement.Elements
            If subNode.Name.LocalName.ToLower <> "where" Then
                strSql.Append("@" & subNode.Name.LocalName & ",")
            End If
        Next
        Return strSql.ToString.Remove(strSql.Length - 1)
    End Function
    Private Shared Sub AddParValue(ByRef xElement As XElement, ByVal sqlCommand As SqlCommand, ByVal sqlConnection As SqlConnection, ByVal strTableName As String, ByVal mytransaction As SqlTransaction, ByVal hashTable As Hashtable, Optional ByVal sIDColumnName As String = "", Optional ByVal iInsertUpdateDelete As IUD = IUD.Insert)
        'The function add parameter and its value with column name of the table
        sqlCommand.Parameters.Clear()
        Dim [structure] As String = String.Empty

        For Each subNode As XElement In xElement.Elements

            ' On updates the ID column gets no parameter. The match here is exact and
            ' case-sensitive.
            If iInsertUpdateDelete = IUD.Update Then
                If subNode.Name.LocalName = sIDColumnName Then
                    Continue For
                End If
            End If
            ' The child's text is a key into hashTable, and the looked-up value is what gets
            ' stored. Example: <custid FKey="Y">C1</custid> with C1 mapped to 42 binds @custid =
            ' 42, or "A-42" when Prefix is "A-" and Suffix is empty. A missing key makes the
            ' .ToString calls throw NullReferenceException.
            If subNode.Attributes("FKey").Any Then
                If subNode.Attributes("Prefix").Any Then
                    ' Reads Suffix whenever Prefix exists. InsertDataIntoXMLNode always adds the
                    ' two attributes together, so both are present.
                    sqlCommand.Parameters.AddWithValue("@" & subNode.Name.LocalName, subNode.Attribute("Prefix").Value & hashTable(subNode.Value).ToString & subNode.Attribute("Suffix").Value)
                    subNode.SetValue(subNode.Attribute("Prefix").Value & hashTable(subNode.Value).ToString & subNode.Attribute("Suffix").Value)
                    subNode.RemoveAttributes()
                Else
                    sqlCommand.Parameters.AddWithValue("@" & subNode.Name.LocalName, hashTable(subNode.Value))
                    subNode.SetValue(hashTable(subNode.Value).ToString)
                    subNode.RemoveAttributes()
                End If

            ElseIf subNode.Attributes("GenerateVchNumber").Any Then
                Dim intID As Integer = 0
                ' All five voucher attributes must be present, because .Value on a missing
                ' attribute throws. InsertDataIntoXMLNode writes all five together whenever
                ' GenerateVchNumber is set.
                intID = GenerateMemoID(sqlConnection, strTableName, subNode.Attribute("GenerateVchNumber").Value, subNode.Attribute("VourcherDate").Value, subNode.Attribute("VchYMD").Value, mytransaction, subNode.Attribute("StartDate").Value, subNode.Attribute("EndDate").Value)
                sqlCommand.Parameters.AddWithValue("@" & subNode.Name.LocalName, intID)
                subNode.SetValue(intID)
                subNode.RemoveAttributes()
            ElseIf subNode.Attributes("GenerateID").Any Then
                Dim strID As String = ""
                ' The ID is computed from the current maximum of this column in strTableName. A
                ' child with GenerateID therefore also needs NoOfChar and Base attributes.
                strID = GenerateCharID(sqlConnection, strTableName, subNode.Name.LocalName, subNode.Attribute("NoOfChar").Value, subNode.Attribute("Base").Value, mytransaction)
                sqlCommand.Parameters.AddWithValue("@" & subNode.Name.LocalName, strID)
                subNode.SetValue(strID)
                subNode.RemoveAttributes()
            ElseIf subNode.Attributes("NoOfChar").Any Then
                Dim strID As String = ""
                strID = GenerateCharID(sqlConnection, strTableName, subNode.Name.LocalName, subNode.Attribute("NoOfChar").Value, subNode.Attribute("Base").Value, mytransaction)
                sqlCommand.Parameters.AddWithValue("@" & subNode.Name.LocalName, strID)
                subNode.SetValue(strID)
                subNode.RemoveAttributes()

            ElseIf subNode.Name.LocalName.ToLower = "where" Then
            Else
                ' Plain column: the element text is bound as a string, so SQL Server converts it
                ' to the column type.
                sqlCommand.Parameters.AddWithValue("@" & subNode.Name.LocalName, subNode.Value)
            End If

        Next

    End Sub
    ''' <summary>
    ''' Replaces the element's children with the current database values of the row(s) matched by
    ''' its Where text. Each non-computed column becomes one lower-case child, and the Where child
    ''' is appended back at the end. The element must have a Table attribute. When GenID8Remote is
    ''' present, the column named by IDColumnName is skipped.
    ''' </summary>
    Private Shared Sub AddAllFieldToXML(ByRef xElement As XElement, ByVal sqlConnection As SqlConnection, ByVal myTransaction As SqlTransaction)
        Dim sqlCommand As SqlCommand = Nothing
        Dim strComputedColumnArray() As String = New String(1) {}
        Dim i As Integer
        Dim x As Integer = 0

        Dim sb As Text.StringBuilder
        Dim strWhere As String = ""
        Dim strTable As String = ""

        strTable = xElement.Attribute("Table").Value

        For Each subNode As XElement In xElement.Elements
            If subNode.Name.LocalName.ToLower = "where" Then
                strWhere = subNode.Value
            End If
        Next
        ' The Where text is saved first, because RemoveNodes drops every child, including Where,
        ' while keeping the attributes.
        xElement.RemoveNodes()
        sb = New Text.StringBuilder
        ' Collects the names of computed columns of the table from the system catalogue. These are
        ' left out so the rebuilt element never sets a value SQL Server computes itself.
        sb.Append("SELECT SC.name FROM sysobjects SO INNER JOIN syscolumns SC ON SO.id = SC.id WHERE SO.Name = @TableName AND SC.IsComputed = 1")
        sqlCommand = New SqlCommand(sb.ToString, sqlConnection)
        sqlCommand.Parameters.AddWithValue("@TableName", strTable)
        sqlCommand.Transaction = myTransaction
        ' The Using block closes this reader before the second ExecuteReader runs on the same
        ' connection.
        Dim oReader As SqlDataReader = sqlCommand.ExecuteReader()
        Using oReader
            While oReader.Read()
                For x = 0 To oReader.FieldCount - 1
                    ' The array starts with two empty slots. Each name grows it by one and is
                    ' stored in the slot before the new last one, so both ends stay Nothing. After
                    ' sorting, Nothing entries come first, so a found name always has an index of
                    ' 2 or more.
                    ReDim Preserve strComputedColumnArray(UBound(strComputedColumnArray) + 1)
                    strComputedColumnArray(UBound(strComputedColumnArray) - 1) = oReader.GetValue(x)
                Next
            End While
        End Using

        ' Sort the array (Required for binary search)
        Array.Sort(strComputedColumnArray)
        sb = New Text.StringBuilder
        sb.Append("SELECT * FROM " & strTable & " WHERE " & strWhere)
        sqlCommand = New SqlCommand(sb.ToString, sqlConnection)
        sqlCommand.Transaction = myTransaction
        Dim oReader1 As SqlDataReader = sqlCommand.ExecuteReader()
        Dim xe As XElement
        Using oReader1
            While oReader1.Read()
                For x = 0 To oReader1.FieldCount - 1
                    If xElement.Attributes("GenID8Remote").Any Then
                        If xElement.Attribute("IDColumnName").Value = oReader1.GetName(x) Then
                            Continue For
                        End If
                    End If
                    ' BinarySearch returns a negative number when the name is absent, and the two
                    ' leading Nothing entries keep index 0 from ever matching a name. So i <= 0
                    ' means the column is not computed.
                    i = Array.BinarySearch(strComputedColumnArray, oReader1.GetName(x))
                    If i <= 0 Then
                        ' AddFirst puts each column in front of the previous one, so the children
                        ' end up in reverse column order. With several matching rows, later rows
                        ' come before earlier ones.
                        xe = New XElement(oReader1.GetName(x).ToLower, oReader1.GetValue(x))
                        xElement.AddFirst(xe)
                    End If
                Next
            End While
        End Using

        ' When nothing matched, RemoveAll also strips the attributes, leaving a bare element with
        ' no Table. Otherwise the saved Where text is restored in CDATA.
        If xElement.HasElements = False Then
            xElement.RemoveAll()
        Else
            If strWhere.Length > 0 Then
                xElement.Add(New XElement("Where", New XCData(strWhere)))
            End If
        End If

    End Sub
    ''' <summary>
    ''' Runs SELECT * on the element's Table with its first Where child's text. Returns True only if
    ''' at least one row comes back.
    ''' </summary>
    Private Shared Function CheckForUpdate(ByVal xElement As XElement, ByVal sqlConnection As SqlConnection, ByVal myTransaction As SqlTransaction) As Boolean
        'If record found return true else return false
        Dim sqlCommand As SqlCommand = Nothing
        Dim sb As New System.Text.StringBuilder
        Dim bRtn As Boolean = False
        For Each subNode As XElement In xElement.Elements
            If subNode.Name.LocalName.ToLower = "where" Then
                sb.Append("SELECT * FROM " & xElement.Attribute("Table").Value & " WHERE " & subNode.Value)
                Exit For
            End If
        Next
        ' The builder is only filled when a Where child exists. Without one, no query runs and the
        ' result is False.
        If sb.Length > 1 Then
            sqlCommand = New SqlCommand(sb.ToString, sqlConnection)
            sqlCommand.Transaction = myTransaction
            Dim oReader As SqlDataReader = sqlCommand.ExecuteReader()
            Using oReader
                If oReader.HasRows Then
                    bRtn = True
                End If
            End Using

        End If
        Return bRtn
    End Function

#End Region
    Public Shared Function ReturnTotal(ByVal dblSerialNumber As Decimal, ByVal strTable As String) As Decimal
        Return 0.0
    End Function
    Public Shared Sub SaveDataToInbox(ByVal iCurrentLocationID As Integer, ByVal strXML As String, ByVal iOutboxID As Double, ByVal iFromLocationID As Integer)

    End Sub

    Public Shared Sub SaveXmlData(ByVal sXML As String, ByVal sExportTableName As String, ByVal sExportTableColumnName As String, ByVal sEndPointColumnName As String, ByVal bFromFrontEnd As Boolean, ByVal iMLDataType As Integer, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer, ByVal strReturnKey As String, ByRef Output1 As Object)

    End Sub

#Region "SendDataToOutBox"
    Public Shared Sub SendDataToOutBox(ByVal strXMLData As String, ByVal iMLDataType As Integer, ByVal sExportTableName As String, ByVal sExportTableColumnName As String, ByVal sEndPointColumnName As String, ByVal myTransaction As SqlTransaction, ByVal sqlConnection As SqlConnection, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer, Optional ByVal bSQLFound As Boolean = False)

    End Sub
    Public Shared Sub SendDataToOutBox(ByVal strXMLData As String, ByVal sExportTableName As String, ByVal sExportTableColumnName As String, ByVal myTransaction As SqlTransaction, ByVal sqlConnection As SqlConnection, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer)

    End Sub
    Public Shared Sub SendDataToOutBox(ByVal strXMLData As String, ByVal iFromLocationID As Integer, Optional ByVal iLocationID As Integer = 1, Optional ByVal bForAllLocation As Boolean = False, Optional ByVal bMLOutbox As Boolean = True)

    End Sub


#End Region

    ''' <summary>
    ''' Returns the first "Sql" element found anywhere in the document. If there is none, it appends
    ''' an XML declaration and a new "Sql" element to the document.
    ''' </summary>
    Private Shared Function GetRootNode(ByVal xDoc As Xml.XmlDocument) As XmlNode
        Dim xRoot As XmlNode
        If xDoc.GetElementsByTagName("Sql").Count = 0 Then
            Dim xmlDeclar As Xml.XmlDeclaration
            xmlDeclar = xDoc.CreateXmlDeclaration("1.0", "utf-8", "")
            ' In that branch the document needs to be empty, because XmlDocument accepts only one
            ' document element.
            xDoc.AppendChild(xmlDeclar)
            xRoot = xDoc.CreateNode(XmlNodeType.Element, "Sql", "")
            xDoc.AppendChild(xRoot)
        Else
            xRoot = xDoc.GetElementsByTagName("Sql").Item(0)
        End If
        Return xRoot
    End Function

    ''' <summary>
    ''' Appends one child to xElementNodeInsert per list entry, in list order. A list entry becomes
    ''' a nested element filled by recursion. Any other entry becomes a leaf holding ColumnValue
    ''' plus marker attributes for AddParValue: FKey, UserData, Base, NoOfChar, the five voucher
    ''' attributes, and Prefix/Suffix. Base and NoOfChar are written only when they are non-zero.
    ''' </summary>
    Public Shared Sub InsertDataIntoXMLNode(ByRef xElementNodeInsert As XElement, ByVal listColumnNameValue As IList(Of ColumnName.ColumnNameValue), Optional ByVal ColNameLCase As Boolean = True)
        ' Here insert all record into xElementData node
        Dim iRowCount As Integer = listColumnNameValue.Count
        Dim xInsert As XElement
        For iRow As Integer = 0 To iRowCount - 1 Step 1

            If listColumnNameValue(iRow).IsList = True Then

                Dim xInsertList As XElement = Nothing
                If ColNameLCase = True Then
                    xInsertList = New XElement(listColumnNameValue(iRow).ColumnName.ToLower)
                Else
                    xInsertList = New XElement(listColumnNameValue(iRow).ColumnName)
                End If
                InsertDataIntoXMLNode(xInsertList, listColumnNameValue(iRow).List, ColNameLCase)
                ' The XElement copy constructor makes a deep copy of the nested element, which is
                ' then added like any leaf.
                xInsert = New XElement(xInsertList)
            Else

                If ColNameLCase = True Then
                    xInsert = New XElement(listColumnNameValue(iRow).ColumnName.ToLower, listColumnNameValue(iRow).ColumnValue)
                Else
                    xInsert = New XElement(listColumnNameValue(iRow).ColumnName, listColumnNameValue(iRow).ColumnValue)
                End If

                If listColumnNameValue(iRow).FKey = True Then
                    xInsert.Add(New XAttribute("FKey", "Y"))
                End If
                ' In Visual Basic string comparison, Nothing equals "", so a Nothing
                ' ColumnUserData adds no attribute.
                If listColumnNameValue(iRow).ColumnUserData <> "" Then
                    xInsert.Add(New XAttribute("UserData", listColumnNameValue(iRow).ColumnUserData))
                End If
                If listColumnNameValue(iRow).Base <> 0 Then
                    xInsert.Add(New XAttribute("Base", listColumnNameValue(iRow).Base))
                End If
                If listColumnNameValue(iRow).NoOfChar <> 0 Then
                    xInsert.Add(New XAttribute("NoOfChar", listColumnNameValue(iRow).NoOfChar))
                End If

                If listColumnNameValue(iRow).GenerateVchNumber = True Then
                    xInsert.Add(New XAttribute("GenerateVchNumber", listColumnNameValue(iRow).VoucherID))
                    xInsert.Add(New XAttribute("VourcherDate", listColumnNameValue(iRow).VoucherDate))
                    xInsert.Add(New XAttribute("VchYMD", listColumnNameValue(iRow).VoucherYMD))
                    xInsert.Add(New XAttribute("StartDate", listColumnNameValue(iRow).StartDate))
                    xInsert.Add(New XAttribute("EndDate", listColumnNameValue(iRow).EndDate))
                End If

                ' Or evaluates both sides and the block always adds both attributes. AddParValue
                ' relies on this: it reads Suffix whenever Prefix is present.
                If listColumnNameValue(iRow).Prefix <> "" Or listColumnNameValue(iRow).Suffix <> "" Then
                    xInsert.Add(New XAttribute("Prefix", listColumnNameValue(iRow).Prefix))
                    xInsert.Add(New XAttribute("Suffix", listColumnNameValue(iRow).Suffix))
                End If
            End If

            xElementNodeInsert.Add(xInsert)
        Next
    End Sub
    ''' <summary>
    ''' Same construction as the ColumnNameValue overload, applied to ColumnNameValueChild entries.
    ''' </summary>
    Public Shared Sub InsertDataIntoXMLNode(ByRef xElementNodeInsert As XElement, ByVal listColumnNameValue As IList(Of ColumnName.ColumnNameValueChild), Optional ByVal ColNameLCase As Boolean = True)
        ' Here insert all record into xElementData node
        Dim iRowCount As Integer = listColumnNameValue.Count
        Dim xInsert As XElement
        For iRow As Integer = 0 To iRowCount - 1 Step 1

            If listColumnNameValue(iRow).IsList = True Then

                Dim xInsertList As XElement = Nothing
                If ColNameLCase = True Then
                    xInsertList = New XElement(listColumnNameValue(iRow).ColumnName.ToLower)
                Else
                    xInsertList = New XElement(listColumnNameValue(iRow).ColumnName)
                End If
                InsertDataIntoXMLNode(xInsertList, listColumnNameValue(iRow).List, ColNameLCase)
                'Type attribute for the banker date list
                If listColumnNameValue(iRow).ColumnName = "BASICBANKERSDATE.LIST" Then
                    ' The name test is case-sensitive and uses the entry's original name. It
                    ' therefore matches the same entries whether or not ColNameLCase lowercases
                    ' the element name.
                    xInsertList.Add(New XAttribute("TYPE", "Date"))
                End If
                xInsert = New XElement(xInsertList)
            Else

                If ColNameLCase = True Then
                    xInsert = New XElement(listColumnNameValue(iRow).ColumnName.ToLower, listColumnNameValue(iRow).ColumnValue)
                Else
                    xInsert = New XElement(listColumnNameValue(iRow).ColumnName, listColumnNameValue(iRow).ColumnValue)
                End If

                If listColumnNameValue(iRow).FKey = True Then
                    xInsert.Add(New XAttribute("FKey", "Y"))
                End If
                If listColumnNameValue(iRow).ColumnUserData <> "" Then
                    xInsert.Add(New XAttribute("UserData", listColumnNameValue(iRow).ColumnUserData))
                End If
                If listColumnNameValue(iRow).Base <> 0 Then
                    xInsert.Add(New XAttribute("Base", listColumnNameValue(iRow).Base))
                End If
                If listColumnNameValue(iRow).NoOfChar <> 0 Then
                    xInsert.Add(New XAttribute("NoOfChar", listColumnNameValue(iRow).NoOfChar))
                End If

                If listColumnNameValue(iRow).GenerateVchNumber = True Then
                    xInsert.Add(New XAttribute("GenerateVchNumber", listColumnNameValue(iRow).VoucherID))
                    xInsert.Add(New XAttribute("VourcherDate", listColumnNameValue(iRow).VoucherDate))
                    xInsert.Add(New XAttribute("VchYMD", listColumnNameValue(iRow).VoucherYMD))
                    xInsert.Add(New XAttribute("StartDate", listColumnNameValue(iRow).StartDate))
                    xInsert.Add(New XAttribute("EndDate", listColumnNameValue(iRow).EndDate))
                End If

                If listColumnNameValue(iRow).Prefix <> "" Or listColumnNameValue(iRow).Suffix <> "" Then
                    xInsert.Add(New XAttribute("Prefix", listColumnNameValue(iRow).Prefix))
                    xInsert.Add(New XAttribute("Suffix", listColumnNameValue(iRow).Suffix))
                End If

                If listColumnNameValue(iRow).IsList Then
                    InsertDataIntoXMLNode(xElementNodeInsert, listColumnNameValue(iRow).List)
                End If

            End If

            xElementNodeInsert.Add(xInsert)
        Next
    End Sub

#Region "Function which add a XElement for sql command"

    ''' <summary>
    ''' Creates the "Sql" root when the caller passes Nothing. The parameter is ByRef, so the caller
    ''' receives the new root and later calls keep appending to it. The table name is stored in
    ''' lower case.
    ''' </summary>
    Public Shared Sub AddXmlForInsert(ByRef xElement As XElement, ByVal sTableName As String, ByRef listColumnNameValue As IList(Of ColumnName.ColumnNameValue))
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If
        Dim xInsert As New XElement("Insert", New XAttribute("Table", sTableName.ToLower))
        InsertDataIntoXMLNode(xInsert, listColumnNameValue, True)
        ' The caller's list is emptied after use so it can be refilled for the next statement on
        ' the same root.
        listColumnNameValue.Clear()
        xElement.Add(xInsert)

    End Sub

    ''' <summary>
    ''' IDColumnName and KeyName are written only when non-empty. GenID8Remote="Yes" makes
    ''' AddAllFieldToXML skip the ID column when it reloads the row.
    ''' </summary>
    Public Shared Sub AddXmlForInsert(ByRef xElement As XElement, ByVal sTableName As String, ByVal sIDColumnName As String, ByVal sKeyName As String, ByVal bGenerateGenID8RemoteLocation As Boolean, ByRef listColumnNameValue As IList(Of ColumnName.ColumnNameValue))
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If
        Dim xInsert As New XElement("Insert", New XAttribute("Table", sTableName.ToLower))
        If String.IsNullOrEmpty(sIDColumnName) = False Then
            xInsert.Add(New XAttribute("IDColumnName", sIDColumnName))
        End If
        If String.IsNullOrEmpty(sKeyName) = False Then
            xInsert.Add(New XAttribute("KeyName", sKeyName))
        End If
        If bGenerateGenID8RemoteLocation = True Then
            xInsert.Add(New XAttribute("GenID8Remote", "Yes"))
        End If

        InsertDataIntoXMLNode(xInsert, listColumnNameValue, True)
        listColumnNameValue.Clear()
        xElement.Add(xInsert)
    End Sub


    ''' <summary>
    ''' Unlike the previous overload, IDColumnName is always written, even when empty.
    ''' GenerateID="Yes" is set on the Insert element itself.
    ''' </summary>
    Public Shared Sub AddXmlForInsert(ByRef xElement As XElement, ByVal sTableName As String, ByVal sIDColumnName As String, ByVal sKeyName As String, ByVal flgGenerateID As Boolean, ByVal bGenerateID8RemoteLocation As Boolean, ByRef listColumnNameValue As IList(Of ColumnName.ColumnNameValue))
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If
        Dim xInsert As New XElement("Insert", New XAttribute("Table", sTableName.ToLower), New XAttribute("IDColumnName", sIDColumnName))
        If String.IsNullOrEmpty(sKeyName) = False Then
            xInsert.Add(New XAttribute("KeyName", sKeyName))
        End If
        If flgGenerateID = True Then
            xInsert.Add(New XAttribute("GenerateID", "Yes"))
        End If
        If bGenerateID8RemoteLocation = True Then
            xInsert.Add(New XAttribute("GenID8Remote", "Yes"))
        End If
        InsertDataIntoXMLNode(xInsert, listColumnNameValue, True)
        listColumnNameValue.Clear()
        xElement.Add(xInsert)
    End Sub

    ''' <summary>
    ''' Adds NoOfChar and Base attributes on the Insert element when the enum values are positive.
    ''' </summary>
    Public Shared Sub AddXmlForInsert(ByRef xElement As XElement, ByVal sTableName As String, ByVal sIDColumnName As String, ByVal sKeyName As String, ByVal flgGenerateID As Boolean, ByVal iNoOfChar As NoOfChar, ByVal iBase As Base, ByRef listColumnNameValue As IList(Of ColumnName.ColumnNameValue))
        ''This function add xml for insert
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If
        Dim xInsert As New XElement("Insert", New XAttribute("Table", sTableName.ToLower), New XAttribute("IDColumnName", sIDColumnName))
        If String.IsNullOrEmpty(sKeyName) = False Then
            xInsert.Add(New XAttribute("KeyName", sKeyName))
        End If
        If flgGenerateID = True Then
            xInsert.Add(New XAttribute("GenerateID", "Yes"))
        End If
        If iNoOfChar > 0 Then
            ' For these Integer-based enums, GetHashCode yields the underlying value, so FourDigit
            ' is written as "4" and ThirtySix as "36".
            Dim i = iNoOfChar.GetHashCode
            xInsert.Add(New XAttribute("NoOfChar", i))
        End If
        If iBase > 0 Then
            Dim i = iBase.GetHashCode
            xInsert.Add(New XAttribute("Base", i))
        End If
        InsertDataIntoXMLNode(xInsert, listColumnNameValue, True)
        listColumnNameValue.Clear()
        xElement.Add(xInsert)

    End Sub

    ''' <summary>
    ''' Carries the inputs GenerateChildID takes as attributes: WhereCond, ProductID and
    ''' LocationCode. strWhere, strProductID and strLocationCode must not be Nothing, because
    ''' .Length is read on each; an empty string skips its attribute.
    ''' </summary>
    Public Shared Sub AddXmlForInsert(ByRef xElement As XElement, ByVal sTableName As String, ByVal sIDColumnName As String, ByVal sKeyName As String, ByVal flgGenerateChildID As Boolean, ByVal strWhere As String, ByVal iNoOfChar As NoOfChar, ByVal iBase As Base, ByVal strProductID As String, ByVal strLocationCode As String, ByRef listColumnNameValue As IList(Of ColumnName.ColumnNameValue))

        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If
        Dim xInsert As New XElement("Insert", New XAttribute("Table", sTableName.ToLower), New XAttribute("IDColumnName", sIDColumnName))
        If String.IsNullOrEmpty(sKeyName) = False Then
            xInsert.Add(New XAttribute("KeyName", sKeyName))
        End If
        If flgGenerateChildID = True Then
            xInsert.Add(New XAttribute("GenerateChildID", "Yes"))
        End If
        If iNoOfChar > 0 Then
            Dim i = iNoOfChar.GetHashCode
            xInsert.Add(New XAttribute("NoOfChar", i))
        End If
        If iBase > 0 Then
            Dim i = iBase.GetHashCode
            xInsert.Add(New XAttribute("Base", i))
        End If
        If strWhere.Length > 0 Then
            xInsert.Add(New XAttribute("WhereCond", strWhere))
        End If
        If strProductID.Length > 0 Then
            xInsert.Add(New XAttribute("ProductID", strProductID))
        End If
        If strLocationCode.Length > 0 Then
            xInsert.Add(New XAttribute("LocationCode", strLocationCode))
        End If
        InsertDataIntoXMLNode(xInsert, listColumnNameValue, True)
        listColumnNameValue.Clear()
        xElement.Add(xInsert)

    End Sub

    ''' <summary>
    ''' Builds an Update element whose column children come first and whose Where CDATA comes last.
    ''' GetUpdateCommand depends on that order to close its SET list.
    ''' </summary>
    Public Shared Sub AddXmlForUpdate(ByRef xElement As XElement, ByVal sTableName As String, ByRef listColumnNameValue As IList(Of ColumnName.ColumnNameValue), ByVal sWhereClause As String, ByVal IDColumnName As String, Optional ByVal flgGenerateGenID8Remote As Boolean = False)
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If
        Dim xUpdate As New XElement("Update", New XAttribute("Table", sTableName.ToLower))
        If IDColumnName <> "" Then
            xUpdate.Add(New XAttribute("IDColumnName", IDColumnName))
        End If
        If flgGenerateGenID8Remote = True Then
            xUpdate.Add(New XAttribute("GenID8Remote", "Yes"))
        End If

        Dim iRowCount As Integer = listColumnNameValue.Count
        InsertDataIntoXMLNode(xUpdate, listColumnNameValue, True)
        listColumnNameValue.Clear()
        ' The clause is wrapped in CDATA, so characters such as < or & in the condition are kept
        ' verbatim.
        xUpdate.Add(New XElement("Where", New XCData(sWhereClause)))
        xElement.Add(xUpdate)
        listColumnNameValue.Clear()
    End Sub
    ''' <summary>
    ''' A Delete element holds only the Where child, which is the text GetDeleteCommand reads
    ''' through Value.
    ''' </summary>
    Public Shared Sub AddXmlForDelete(ByRef xElement As XElement, ByVal sTableName As String, ByVal sWhereClause As String)
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If
        Dim xUpdate As New XElement("Delete", New XAttribute("Table", sTableName.ToLower))
        xUpdate.Add(New XElement("Where", New XCData(sWhereClause)))
        xElement.Add(xUpdate)

    End Sub
    Public Shared Sub AddXmlForQuery(ByRef xElement As XElement, ByVal sQuery As String)
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If
        ' The lower-case "sql" name keeps a raw query distinct from the "Sql" root, because XML
        ' names are case-sensitive.
        Dim xUpdate As New XElement("sql", sQuery)
        xElement.Add(xUpdate)
    End Sub
#End Region

#Region "Function for AutoNumber Generation"
    ''' <summary>
    ''' Increments the AutoNumber counter for the table and field, then appends the location ID
    ''' padded to four digits as a fractional part. Example: counter 57 and location 3 give "0003",
    ''' so the result is 57.0003.
    ''' </summary>
    Public Shared Function GenerateSerialNumber(ByVal SQLConnection As SqlClient.SqlConnection, ByVal strTableName As String, ByVal strFieldName As String, ByVal iLocationID As Integer, ByVal mytransaction As SqlTransaction) As Double
        Dim strSql As String
        Dim sqlCommand As SqlCommand = Nothing
        Dim iParentLastNumber As Integer = 0
        Dim iResult As Double = 0.0
        Dim strLocationID As String = ""
        Dim strLastLocationNumber As String
        strLocationID = iLocationID
        Dim MyStringBuilder As New StringBuilder

        ' The UPDATE and the SELECT run as one batch in the caller's transaction. ExecuteScalar
        ' takes the first value of the first result set, which is the SELECT, because the UPDATE
        ' returns no rows.
        MyStringBuilder.Append("UPDATE AutoNumber SET LastNumber = LastNumber + 1 WHERE TableName = @TableName AND FieldName = @FieldName")
        MyStringBuilder.Append(" SELECT LastNumber FROM AutoNumber WHERE TableName = @TableName AND FieldName = @FieldName")
        sqlCommand = New SqlCommand(MyStringBuilder.ToString, SQLConnection)
        sqlCommand.Parameters.AddWithValue("@TableName", If(strTableName, ""))
        sqlCommand.Parameters.AddWithValue("@FieldName", If(strFieldName, ""))
        sqlCommand.CommandTimeout = 600
        sqlCommand.Transaction = mytransaction
        ' If no AutoNumber row matches, ExecuteScalar returns Nothing and CInt turns it into 0.
        iParentLastNumber = CInt(sqlCommand.ExecuteScalar())
        ' Pads the location to four digits. IDs of four or more digits are used unchanged, so
        ' location 12345 gives .12345.
        Select Case strLocationID.Length
            Case Is = 1
                strLocationID = "000" & strLocationID
            Case Is = 2
                strLocationID = "00" & strLocationID
            Case Is = 3
                strLocationID = "0" & strLocationID
        End Select
        iResult = iParentLastNumber + ("." & strLocationID)

        GenerateSerialNumber = iResult
    End Function

    ''' <summary>
    ''' Returns the next voucher number: the largest VchNumber in the current numbering period for
    ''' this voucher type and the local server location, plus one, but never below the voucher's
    ''' starting number.
    ''' </summary>
    Public Shared Function GenerateMemoID(ByVal SQLConnection As SqlClient.SqlConnection, ByVal strTableName As String, ByVal iVoucherID As Integer, ByVal dtVoucherDate As String, ByVal strYMD As String, ByVal mytransaction As SqlTransaction, ByVal dtStartDate As String, ByVal dtEndDate As String) As Integer
        Dim strSql As String
        Dim iStartingNumberVal As Integer
        Dim sqlCommand As SqlCommand = Nothing
        Dim iParentLastNumber As Integer = 0
        Dim strPrefix As String = ""
        Dim strType As String = ""
        Dim MyStringBuilder As StringBuilder
        'Get The Starting Number From VoucherMaster
        MyStringBuilder = New StringBuilder
        MyStringBuilder.Append("SELECT VM.StartingNumber, VM.Prefix, FM.FormatType FROM VoucherMaster AS VM INNER JOIN FormatMaster AS FM ON VM.NumberSystemID = FM.FormatID WHERE VoucherID = " & iVoucherID)
        sqlCommand = New SqlCommand(MyStringBuilder.ToString, SQLConnection)
        sqlCommand.Transaction = mytransaction
        ' If several rows come back, the last one read wins. If none come back, the starting
        ' number stays 0 and the type stays empty, which selects the "1 = 1" period.
        Using oReader As SqlDataReader = sqlCommand.ExecuteReader
            While oReader.Read
                iStartingNumberVal = CInt(oReader.GetValue(0))
                strPrefix = oReader.GetString(1)
                strType = oReader.GetString(2)
            End While
        End Using

        'Get the MAX By YMD
        Dim strWhereValueValue As String = ""
        Select Case strType
            Case "Yearly"
                ' Style 102 renders dates as yyyy.mm.dd, so comparing the strings with BETWEEN
                ' follows calendar order.
                strWhereValueValue = "CONVERT(Char(10), VoucherDate, 102) BETWEEN CONVERT(char(10), convert(datetime, @StartDate), 102) AND CONVERT(char(10), convert(datetime, @EndDate), 102) "
            Case "Monthly"
                strWhereValueValue = "Month(VoucherDate) = Month(@VoucherDate) AND Year(VoucherDate) = Year(@VoucherDate)"
            Case "Daily"
                strWhereValueValue = "CONVERT(Char(10), VoucherDate, 102) = CONVERT(char(10), convert(datetime, @VoucherDate), 102) "
            Case Else
                strWhereValueValue = "1 = 1"
        End Select
        MyStringBuilder = New StringBuilder
        If strType = "Yearly" Then
            MyStringBuilder.Append("SELECT ISNULL(MAX(VchNumber), 0) AS VchNumber FROM " & strTableName & " WHERE " & strWhereValueValue & " AND VoucherID = " & iVoucherID & " AND CreateLocationID = (SELECT LocationID FROM Server)")
        Else
            ' For the types other than Yearly, rows whose VCHIDYMD equals the supplied YMD value
            ' also count toward the maximum.
            MyStringBuilder.Append("SELECT ISNULL(MAX(VchNumber), 0) AS VchNumber FROM " & strTableName & " WHERE ((" & strWhereValueValue & ") OR VCHIDYMD = @YMD) AND VoucherID = " & iVoucherID & " AND CreateLocationID = (SELECT LocationID FROM Server)")
        End If

        sqlCommand = New SqlCommand(MyStringBuilder.ToString, SQLConnection)
        sqlCommand.Parameters.AddWithValue("@StartDate", If(dtStartDate, ""))
        sqlCommand.Parameters.AddWithValue("@EndDate", If(dtEndDate, ""))
        sqlCommand.Parameters.AddWithValue("@VoucherDate", If(dtVoucherDate, ""))
        sqlCommand.Parameters.AddWithValue("@YMD", If(strYMD, ""))
        sqlCommand.Transaction = mytransaction
        ' ISNULL makes an empty period give 0, so the first number in a period is 1 before the
        ' starting-number check.
        iParentLastNumber = CInt(sqlCommand.ExecuteScalar()) + 1

        ' Example: starting number 1001 with no vouchers yet gives 1001; once 1050 exists, the
        ' next call gives 1051.
        If iParentLastNumber < iStartingNumberVal Then
            iParentLastNumber = iStartingNumberVal
        End If
        GenerateMemoID = iParentLastNumber

    End Function

    ''' <summary>
    ''' Returns an existing ChildID with "Old" appended when the where text matches a row. Otherwise
    ''' it returns the next ID after the largest ChildID for the product and location, counting in
    ''' the given base.
    ''' </summary>
    Public Shared Function GenerateChildID(ByVal SQLConnection As SqlClient.SqlConnection, ByVal strTableName As String, ByVal strColumnName As String, ByVal strWhere As String, ByVal iNoOfChar As NoOfChar, ByVal iBase As Base, ByVal strProductID As String, ByVal strLocationCode As String, ByVal mytransaction As SqlTransaction) As String

        'Get the MAX child id
        Dim sqlCommand As SqlCommand = Nothing
        Dim strLastNumber As String = ""
        Dim strNewNumber As String = ""
        Dim MyStringBuilder As New Text.StringBuilder

        MyStringBuilder.Append("SELECT ChildID FROM ProductChildMaster WHERE  " & strWhere)
        sqlCommand = New SqlCommand(MyStringBuilder.ToString, SQLConnection)
        sqlCommand.Transaction = mytransaction
        ' CStr turns the Nothing returned for no match into "", which is how the branch below
        ' detects that no row matched.
        strLastNumber = CStr(sqlCommand.ExecuteScalar())
        If strLastNumber = "" Then
            'No Matching ChildID Exist
            'Get the MAX Childid For Particular ProductID and LocationCode
            MyStringBuilder = New Text.StringBuilder
            MyStringBuilder.Append("SELECT ISNULL(MAX(ChildID), '') FROM ProductChildMaster WHERE ProductID = @ProductID AND LocationCode = @LocationCode")
            sqlCommand = New SqlCommand(MyStringBuilder.ToString, SQLConnection)
            sqlCommand.Parameters.AddWithValue("@ProductID", If(strProductID, ""))
            sqlCommand.Parameters.AddWithValue("@LocationCode", If(strLocationCode, ""))
            sqlCommand.Transaction = mytransaction
            strLastNumber = CStr(sqlCommand.ExecuteScalar())

            ' When the product and location have no ChildID yet, the seed is iNoOfChar zeros, so
            ' FourDigit in base 10 yields "0001".
            If strLastNumber = "" Then
                Select Case iNoOfChar
                    Case clsXmlUtility.NoOfChar.OneDigit
                        strLastNumber = "0"
                    Case clsXmlUtility.NoOfChar.TwoDigit
                        strLastNumber = "00"
                    Case clsXmlUtility.NoOfChar.ThreeDigit
                        strLastNumber = "000"
                    Case clsXmlUtility.NoOfChar.FourDigit
                        strLastNumber = "0000"
                    Case clsXmlUtility.NoOfChar.FiveDigit
                        strLastNumber = "00000"
                    Case clsXmlUtility.NoOfChar.SixDigit
                        strLastNumber = "000000"
                    Case clsXmlUtility.NoOfChar.SevenDigit
                        strLastNumber = "0000000"
                    Case clsXmlUtility.NoOfChar.EightDigit
                        strLastNumber = "00000000"
                    Case clsXmlUtility.NoOfChar.NineDigit
                        strLastNumber = "000000000"
                    Case clsXmlUtility.NoOfChar.TenDigit
                        strLastNumber = "0000000000"
                End Select
            End If

            ' Example: largest ChildID "00A9" in base ThirtySix gives "00AA".
            strNewNumber = ClsPrint.clsXmlUtility.ReturnNewNumber(strLastNumber, iBase)
        Else
            ' The suffix marks the value as an already existing ChildID rather than a new one.
            strNewNumber = strLastNumber & "Old"
        End If
        GenerateChildID = strNewNumber
    End Function
    ''' <summary>
    ''' Returns the next ID after the current maximum of strField over the whole of strTable. The
    ''' string MAX only matches numeric order while all IDs share the same width and digit set.
    ''' </summary>
    Public Shared Function GenerateCharID(ByVal SQLConnection As SqlClient.SqlConnection, ByVal strTable As String, ByVal strField As String, ByVal iNoOfChar As NoOfChar, ByVal iBase As Base, ByVal mytransaction As SqlTransaction) As String

        Dim sqlCommand As SqlCommand = Nothing
        Dim strLastNumber As String = ""
        Dim strNewNumber As String = ""
        Dim MyStringBuilder As Text.StringBuilder

        MyStringBuilder = New Text.StringBuilder
        ' ISNULL turns an empty table into "", which triggers the zero-filled seed below.
        MyStringBuilder.Append("SELECT ISNULL(MAX(" & strField & "), '') AS LastNumber FROM " & strTable)
        sqlCommand = New SqlCommand(MyStringBuilder.ToString, SQLConnection)
        sqlCommand.Transaction = mytransaction
        strLastNumber = CStr(sqlCommand.ExecuteScalar())
        If strLastNumber = "" Then
            Select Case iNoOfChar
                Case clsXmlUtility.NoOfChar.OneDigit
                    strLastNumber = "0"
                Case clsXmlUtility.NoOfChar.TwoDigit
                    strLastNumber = "00"
                Case clsXmlUtility.NoOfChar.ThreeDigit
                    strLastNumber = "000"
                Case clsXmlUtility.NoOfChar.FourDigit
                    strLastNumber = "0000"
                Case clsXmlUtility.NoOfChar.FiveDigit
                    strLastNumber = "00000"
                Case clsXmlUtility.NoOfChar.SixDigit
                    strLastNumber = "000000"
                Case clsXmlUtility.NoOfChar.SevenDigit
                    strLastNumber = "0000000"
                Case clsXmlUtility.NoOfChar.EightDigit
                    strLastNumber = "00000000"
                Case clsXmlUtility.NoOfChar.NineDigit
                    strLastNumber = "000000000"
                Case clsXmlUtility.NoOfChar.TenDigit
                    strLastNumber = "0000000000"
            End Select
        End If
        ' Example: FourDigit in base Ten on an empty table starts from "0000" and returns "0001";
        ' a maximum of "0009" returns "0010".
        strNewNumber = ClsPrint.clsXmlUtility.ReturnNewNumber(strLastNumber, iBase)
        GenerateCharID = strNewNumber
        Return GenerateCharID
    End Function

    ''' <summary>
    ''' Increments a fixed-width string number by one in the given base. The carry is handled by
    ''' recursion on the string without its last character. The result keeps the input's width.
    ''' </summary>
    Public Shared Function ReturnNewNumber(strLastNumber As String, ibase As Base) As String
        Dim strResult As String
        Dim iCounter As Integer
        Dim strNewNumber As String = ""
        iCounter = 0
        strResult = ""
        ' The digit order 0-9 then A-Z follows character-code order, which lets the string
        ' comparison below stand in for a numeric comparison of one digit.
        Dim strDigit() As String = {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"}
        'Check the Last char need to increment or not
        'If not then get the index from array.Increment it and return back
        'If yes it means found 0 then Left the string 1 char less and call same function
        strNewNumber = strLastNumber
        strLastNumber = Right(strLastNumber, 1)
        ' A last character at or above the highest digit of the base needs a carry. In base Ten
        ' that is "9", in TwentySix it is "P".
        If strLastNumber >= strDigit(ibase - 1) Then
            ' A single top digit cannot carry further, so an input made only of top digits, such
            ' as "99" in base Ten, raises this error instead of growing wider.
            If strNewNumber.Length <= 1 Then
                Throw New InvalidOperationException("No further ID is available for the configured number of characters.")
            End If
            ' Example: "0P" in base TwentySix recurses on "0", giving "1", and appends "0", so the
            ' result is "10".
            strResult = ReturnNewNumber(Left(strNewNumber, strNewNumber.Length - 1), ibase) & strDigit(0)
        Else
            ' Finds the index of the last character in the digit table. The result then takes the
            ' character at the next index.
            Do While strDigit(iCounter) <> strLastNumber And iCounter < UBound(strDigit)
                iCounter = iCounter + 1
            Loop
            ' Keeps iCounter + 1 within the digit table. If the loop ran to its last entry, the
            ' result stays an empty string.
            If iCounter < UBound(strDigit) Then
                strResult = Left(strNewNumber, strNewNumber.Length - 1) & strDigit(iCounter + 1)
            End If
        End If

        ReturnNewNumber = strResult

    End Function
#End Region

End Class

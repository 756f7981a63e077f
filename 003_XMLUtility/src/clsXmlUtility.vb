Imports System.Text
Imports System.Data.SqlClient
Imports System.Xml
Imports Microsoft.SqlServer.Server

''' <summary>
''' Shared helpers in two groups: AddXmlFor* and InsertDataIntoXMLNode build a root Sql element
''' whose children are Insert, Update, Delete and sql nodes, and the SqlProcedure methods replay
''' such XML against the database. SaveXmlData executes the nodes in document order inside one
''' transaction, and SendDataToOutBox copies the resulting XML into an outbox table.
''' </summary>
Public Class clsXmlUtility
    ''' <summary>
    ''' Only Update changes AddParValue's behaviour: in that mode the column named as the ID is left
    ''' out of the parameters. Insert is the default, and Delete is passed by SaveXmlData's delete
    ''' branch.
    ''' </summary>
    Private Enum IUD
        Insert = 0
        Update = 1
        Delete = 2
    End Enum

    ''' <summary>
    ''' Width of a generated character ID. GenerateCharID and GenerateChildID seed an all-zero
    ''' string of this length when the table has no earlier ID. AddXmlForInsert writes the enum's
    ''' GetHashCode, which for an Integer-backed enum is its numeric value, into the NoOfChar
    ''' attribute.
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

    ''' <summary>
    ''' Radix for ReturnNewNumber. smallBase(value - 1) is the highest digit: Ten gives '9',
    ''' TwentySix gives 'P' (digits 0-9 then A-P), and ThirtySix gives 'Z'.
    ''' </summary>
    Public Enum Base
        Ten = 10
        TwentySix = 26
        ThirtySix = 36
    End Enum

    ''' <summary>
    ''' XElement.Value joins the text of all descendants. For a node built by AddXmlForDelete, whose
    ''' only child is the Where CDATA, this is exactly the where clause.
    ''' </summary>
    Private Shared Function GetDeleteCommand(ByVal xElement As XElement) As String
        GetDeleteCommand = " WHERE " + xElement.Value
    End Function

    Private Shared Function GetUpdateCommand(ByVal xElement As XElement, ByVal sIDColumnName As String) As String
        Dim e As XElement
        GetUpdateCommand = " set "
        For Each e In xElement.Elements
            If e.Name.LocalName.ToLower = "where" Then
                GetUpdateCommand = GetUpdateCommand.Remove(GetUpdateCommand.Length - 1)
                GetUpdateCommand = GetUpdateCommand + " where " + e.Value
            Else
                If e.Name.LocalName.ToLower = sIDColumnName.ToLower Then ' skip idcolumnname in update statement

                Else
                    GetUpdateCommand = GetUpdateCommand + e.Name.LocalName + "=@" + e.Name.LocalName + ","
                End If

            End If
        Next
    End Function


    ''' <summary>
    ''' Returns " where &lt;text&gt;" from the first Where child, or an empty string when there is
    ''' none. SaveXmlData uses the empty result to skip its pre-insert delete.
    ''' </summary>
    Private Shared Function GetWhereCondFromXmlNode(ByVal xElement As XElement) As String
        Dim e As XElement
        GetWhereCondFromXmlNode = ""
        For Each e In xElement.Elements
            If e.Name.LocalName.ToLower = "where" Then
                GetWhereCondFromXmlNode = GetWhereCondFromXmlNode + " where " + e.Value
                Exit For
            End If
        Next
    End Function

    Private Shared Function GetColumnNameFromXmlNode(ByVal xElement As XElement) As String
        Dim sb As New StringBuilder
        Dim e As XElement
        For Each e In xElement.Elements
            If e.Name.LocalName.ToLower <> "where" Then
                sb.Append(e.Name.LocalName + ",")
            End If
        Next
        Return sb.ToString.Remove(sb.Length - 1)
    End Function

    ''' <summary>
    ''' Twin of GetColumnNameFromXmlNode: the same filter and order, with each name prefixed by @.
    ''' The same trailing-comma removal applies, with the same need for at least one column.
    ''' </summary>
    Private Shared Function GetParmFromXml(ByVal xElement As XElement) As String
        Dim sb As New StringBuilder
        Dim e As XElement
        For Each e In xElement.Elements

            If e.Name.LocalName.ToLower <> "where" Then
                sb.Append("@" + e.Name.LocalName + ",")
            End If
        Next
        Return sb.ToString.Remove(sb.Length - 1)
    End Function


    ''' <summary>
    ''' Binds one parameter per column child and resolves the instruction attributes left by
    ''' InsertDataIntoXMLNode or by SaveXmlData. FKey looks up a key generated earlier in this run.
    ''' GenerateVchNumber, GenerateID or NoOfChar generate a new value. Each resolved value is
    ''' written back into the element and its attributes are stripped, so the XML later serialized
    ''' by the caller carries concrete values. Calling it twice on the same node therefore binds the
    ''' first call's values rather than generating again.
    ''' </summary>
    Private Shared Sub AddParValue(ByRef xElement As XElement, ByVal sqlCommand As SqlCommand, ByVal sqlConnection As SqlConnection, ByVal strTableName As String, ByVal mytransaction As SqlTransaction, ByVal hashTable As Hashtable, Optional ByVal sIDColumnName As String = "", Optional ByVal iInsertUpdateDelete As IUD = IUD.Insert)
        Dim e As XElement
        ' The command may be reused across calls, so any parameters left from an earlier call are
        ' dropped.
        sqlCommand.Parameters.Clear()

        For Each e In xElement.Elements
            ' This comparison is case-sensitive, unlike the one in GetUpdateCommand. Callers that
            ' want the ID skipped must pass the name in the same case as the element.
            If iInsertUpdateDelete = IUD.Update AndAlso e.Name.LocalName = sIDColumnName Then
                Continue For
            End If
            ' An FKey element's text is not the value itself but a KeyName that an earlier Insert
            ' node stored in hashTable with its generated ID. The parent node must therefore come
            ' earlier in the document than this child.
            If e.Attributes("FKey").Any = True Then
                ' InsertDataIntoXMLNode writes Prefix and Suffix together, so the Suffix lookup
                ' here relies on that pairing. Example: Prefix "INV-", hashTable("K1") = 42 and
                ' Suffix "" give "INV-42".
                If e.Attributes("Prefix").Any = True Then
                    sqlCommand.Parameters.AddWithValue("@" + e.Name.LocalName, e.Attribute("Prefix").Value + hashTable(e.Value).ToString + e.Attribute("Suffix").Value)

                    e.SetValue(e.Attribute("Prefix").Value + hashTable(e.Value).ToString + e.Attribute("Suffix").Value)
                    ' Once the attributes are stripped, a later pass over this element, such as
                    ' the insert after SaveXmlData's pre-delete or a replay of the outbox copy,
                    ' treats it as a plain value.
                    e.RemoveAttributes()
                Else
                    sqlCommand.Parameters.AddWithValue("@" + e.Name.LocalName, hashTable(e.Value))
                    e.SetValue(hashTable(e.Value).ToString)
                    e.RemoveAttributes()
                End If
            ElseIf e.Attributes("GenerateVchNumber").Any = True Then

                Dim iVoucherID As Integer = 0
                ' The attribute values are strings and are converted implicitly to
                ' GenerateMemoID's parameter types. The next voucher number is computed within the
                ' same transaction as the insert that uses it.
                iVoucherID = GenerateMemoID(sqlConnection, strTableName, e.Attribute("GenerateVchNumber").Value, e.Attribute("VourcherDate").Value, e.Attribute("VchYMD").Value, mytransaction, e.Attribute("StartDate").Value, e.Attribute("EndDate").Value)
                sqlCommand.Parameters.AddWithValue("@" + e.Name.LocalName, iVoucherID)
                e.SetValue(iVoucherID)
                e.RemoveAttributes()
            ElseIf e.Attributes("GenerateID").Any = True Then
                Dim strID As String = ""
                ' The element's own name is the column whose MAX is read in strTableName. NoOfChar
                ' and Base must both be present, because their values are read unconditionally.
                strID = GenerateCharID(sqlConnection, strTableName, e.Name.LocalName, e.Attribute("NoOfChar").Value, e.Attribute("Base").Value, mytransaction)
                sqlCommand.Parameters.AddWithValue("@" + e.Name.LocalName, strID)
                e.SetValue(strID)
                e.RemoveAttributes()
            ElseIf e.Attributes("NoOfChar").Any = True Then
                Dim strID As String = ""
                strID = GenerateCharID(sqlConnection, strTableName, e.Name.LocalName, e.Attribute("NoOfChar").Value, e.Attribute("Base").Value, mytransaction)
                sqlCommand.Parameters.AddWithValue("@" + e.Name.LocalName, strID)

                e.SetValue(strID)
                e.RemoveAttributes()

            ElseIf e.Name.LocalName.ToLower <> "where" Then
                sqlCommand.Parameters.AddWithValue("@" + e.Name.LocalName, e.Value)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Replaces an Update node's children with every current column of the matching row, so the XML
    ''' later sent to the outbox carries the whole row instead of only the changed columns. The
    ''' Table attribute and Where text are kept. Computed columns are skipped because they cannot be
    ''' inserted on replay.
    ''' </summary>
    Private Shared Sub AddAllFieldToXML(ByRef xElement As XElement, ByVal sqlConnection As SqlConnection, ByVal myTransaction As SqlTransaction)
        Dim sqlCommand As SqlCommand = Nothing
        ' The array starts with two slots. Each read grows it by one and writes into the
        ' second-to-last slot, so index 0 and the last index stay Nothing. Once sorted, these two
        ' Nothing entries come first.
        Dim arColumnNames(1) As String
        Dim j, i As Integer
        i = 0
        j = 0
        Dim sbObjectAttabute As StringBuilder
        Dim strTableName As String = ""
        Dim strWhere As String = ""
        strTableName = xElement.Attribute("Table").Value

        For Each e As XElement In xElement.Elements
            If e.Name.LocalName.ToLower = "where" Then
                strWhere = e.Value
            End If
        Next
        ' RemoveNodes clears the children only, which keeps Table and other attributes on the node
        ' for the rebuild below.
        xElement.RemoveNodes()

        sbObjectAttabute = New StringBuilder()
        ' Names the table's computed columns from the system catalog views, with the table name
        ' passed as a parameter.
        sbObjectAttabute.Append("SELECT SC.name FROM sysobjects SO INNER JOIN syscolumns SC ON SO.id = SC.id WHERE SO.Name = @TableName AND SC.IsComputed = 1")

        sqlCommand = New SqlCommand(sbObjectAttabute.ToString, sqlConnection)
        sqlCommand.Transaction = myTransaction
        sqlCommand.Parameters.AddWithValue("@TableName", strTableName)
        Using dr As SqlDataReader = sqlCommand.ExecuteReader

            While dr.Read
                For i = 0 To dr.FieldCount - 1
                    ReDim Preserve arColumnNames(UBound(arColumnNames) + 1)
                    arColumnNames(UBound(arColumnNames) - 1) = dr.GetValue(i) 'Get value into that
                Next
            End While

        End Using
        ' Array.BinarySearch below needs sorted input. Nothing sorts before any string, so real
        ' names begin at index 2.
        System.Array.Sort(arColumnNames)

        sbObjectAttabute = New StringBuilder()
        ' The where text comes from the node's own Where child, as captured before the children
        ' were cleared.
        sbObjectAttabute.Append("SELECT * FROM " & strTableName & " WHERE " & strWhere)
        Dim xNode As XElement
        sqlCommand = New SqlCommand(sbObjectAttabute.ToString, sqlConnection)
        sqlCommand.Transaction = myTransaction
        Using dr As SqlDataReader = sqlCommand.ExecuteReader
            While dr.Read
                For i = 0 To dr.FieldCount - 1
                    ' With GenID8Remote, the ID column is not written into the XML, so the outbox
                    ' copy carries no value for it.
                    If xElement.Attributes("GenID8Remote").Any AndAlso xElement.Attribute("IDColumnName").Value = dr.GetName(i) Then Continue For
                    ' A match lands at index 2 or later, because the two Nothing slots sort first,
                    ' while a miss returns a negative complement. The test j > 0 therefore means
                    ' the column is computed.
                    j = Array.BinarySearch(arColumnNames, dr.GetName(i))
                    If j > 0 Then Continue For
                    xNode = New XElement(dr.GetName(i).ToLower, dr.GetValue(i))
                    ' AddFirst puts each column in front of the previous one, so the rebuilt
                    ' children come out in reverse column order. Insert and update both pair names
                    ' with parameters, so the order does not affect them.
                    xElement.AddFirst(xNode)
                Next
            End While

        End Using
        ' When no row matched, RemoveAll drops the attributes as well, leaving an empty element.
        ' SendDataToOutBox then finds no Table attribute on it and leaves it out of every group.
        If xElement.HasElements = False Then
            xElement.RemoveAll()
        Else
            If strWhere.Length > 0 Then
                ' The Where is re-added last, so GetUpdateCommand strips the trailing comma before
                ' the clause when this node is replayed as an update.
                xElement.Add(New XElement("Where", New XCData(strWhere)))
            End If
        End If


    End Sub
    ''' <summary>
    ''' Decides between update and insert for replicated Update nodes. It returns True only when a
    ''' Where child exists and the table already has a row matching it. With no Where child it
    ''' returns False.
    ''' </summary>
    Private Shared Function CheckForUpdate(ByVal xElement As XElement, ByVal sqlConnection As SqlConnection, ByVal myTransaction As SqlTransaction) As Boolean
        Dim sqlCommand As SqlCommand = Nothing
        Dim sbCheckData As New System.Text.StringBuilder
        CheckForUpdate = False
        For Each e As XElement In xElement.Elements
            If e.Name.LocalName.ToLower = "where" Then
                sbCheckData.Append("SELECT * FROM " & xElement.Attribute("Table").Value & " WHERE " & e.Value)
                Exit For
            End If
        Next
        ' The builder is empty unless a Where child was found, so this only asks whether there is
        ' a query to run.
        If sbCheckData.Length > 1 Then
            sqlCommand = New SqlCommand(sbCheckData.ToString, sqlConnection)
            sqlCommand.CommandTimeout = 0
            sqlCommand.Transaction = myTransaction


            Using dr As SqlDataReader = sqlCommand.ExecuteReader
                If dr.HasRows = True Then
                    CheckForUpdate = True
                End If
            End Using
        End If
    End Function

    ''' <summary>
    ''' SQL CLR procedure that records an incoming message in InboxData once per ID. For a first
    ''' delivery from a known location, it queues an acknowledgement back to that location in
    ''' OutBoxData. The acknowledgement sets IsResponse and IsUploaded on the sender's outbox row.
    ''' The work uses the context connection in a single named transaction, so the caller's session
    ''' performs it.
    ''' </summary>
    <SqlProcedure()> _
    Public Shared Sub SaveDataToInbox(ByVal iCurrentLocationID As Integer, ByVal strXML As String, ByVal iOutboxID As Decimal, ByVal iFromLocationID As Integer)

        Dim strConnection As String = "context connection=true"
        Dim sb As StringBuilder
        Dim e As XElement = Nothing
        Dim strID As String = ""
        Dim sqlConnection As SqlConnection = Nothing
        Dim mytransaction As SqlTransaction = Nothing
        Dim sqlCommand As SqlCommand = Nothing
        Dim listCorole As New List(Of ColumnNameValue)
        Dim sWhereClasue As String
        sqlConnection = New SqlConnection(strConnection)
        sqlConnection.Open()
        mytransaction = sqlConnection.BeginTransaction("MyTransaction")

        Try

            sb = New StringBuilder
            ' The ID is concatenated directly into the text. iOutboxID is a Decimal, so the text
            ' holds only a number.
            sb.Append("Select ID from InBoxData where ID=" & iOutboxID)
            sqlCommand = New SqlCommand(sb.ToString, sqlConnection)
            sqlCommand.CommandTimeout = 0
            sqlCommand.Transaction = mytransaction

            ' With no matching row, ExecuteScalar returns Nothing. In VB, Nothing compares equal
            ' to "", so strID = "" means the message has not been stored yet.
            strID = sqlCommand.ExecuteScalar

            If strID = "" Then
                sb = New StringBuilder
                sb.Append("insert into InboxData(ID,InboxXML) values(@ID, @InboxXml)")
                sqlCommand = New SqlCommand(sb.ToString, sqlConnection)
                sqlCommand.CommandTimeout = 0
                sqlCommand.Transaction = mytransaction
                sqlCommand.Parameters.AddWithValue("@ID", iOutboxID)
                sqlCommand.Parameters.AddWithValue("@InboxXml", strXML)
                sqlCommand.ExecuteNonQuery()
            End If
            ' The acknowledgement built below contains both "<IsResponse>1</IsResponse>" and the
            ' lowercased table name outboxdata. When such an acknowledgement arrives at the other
            ' side, it is stored and committed here without being acknowledged again.
            If InStr(strXML, "<IsResponse>1</IsResponse>") > 0 And InStr(strXML, "outboxdata") > 0 Then
                ' The Finally block closes the connection again after this early exit. Closing an
                ' already closed SqlConnection has no effect.
                mytransaction.Commit()
                sqlConnection.Close()
                Exit Sub
            End If

            ' Checking strID = "" means a redelivered message, already present in InboxData,
            ' produces no second acknowledgement.
            If strID = "" And iFromLocationID > 0 Then
                sWhereClasue = " ID = " & iOutboxID
                listCorole.Add(New ColumnNameValue("IsResponse", 1))
                listCorole.Add(New ColumnNameValue("IsUploaded", 1))
                ' e starts as Nothing, and AddXmlForUpdate creates the Sql root through its ByRef
                ' parameter. The resulting node updates OutBoxData where ID equals the incoming
                ' ID.
                AddXmlForUpdate(e, "OutBoxData", listCorole, sWhereClasue, "")
                listCorole.Clear()
                Dim iDBVersion As Double
                Dim strGUID As String
                Dim sOutboxID As String
                sb = New StringBuilder
                sb.Append("SELECT DatabaseVersion FROM Server")
                sqlCommand = New SqlCommand(sb.ToString, sqlConnection)
                sqlCommand.CommandTimeout = 600
                sqlCommand.Transaction = mytransaction
                ' The values of DatabaseVersion and MLGUID are stamped on the root below, as
                ' SendDataToOutBox does for its own messages.
                iDBVersion = sqlCommand.ExecuteScalar

                sb = New StringBuilder
                sb.Append("SELECT MLGUID FROM Server")
                sqlCommand = New SqlCommand(sb.ToString, sqlConnection)
                sqlCommand.CommandTimeout = 600
                sqlCommand.Transaction = mytransaction
                strGUID = sqlCommand.ExecuteScalar

                'Add version and GUID to Outbox Node
                If e.HasElements Then
                    ' The update node was added just above, so HasElements is true here. The
                    ' attribute checks only guard against stamping the same attribute twice.
                    If e.Attributes("Version").Any = False Then
                        e.Add(New XAttribute("Version", iDBVersion))
                    End If
                    If e.Attributes("GUID").Any = False Then
                        e.Add(New XAttribute("GUID", strGUID))
                    End If
                End If

                ' The Integer location becomes a String here and is converted back to Integer by
                ' GenerateSerialNumber's parameter type.
                sOutboxID = iCurrentLocationID

                ' Example: when the AutoNumber counter for OutboxData.ID becomes 57 at location
                ' 12, the new ID is 57.0012.
                Dim dOutBoxEntityID As Double = GenerateSerialNumber(sqlConnection, "OutboxData", "ID", sOutboxID, mytransaction)
                sb = New StringBuilder
                sb.Append("insert into OutBoxData(ID, OutBoxXML, LocationID,IsResponse) values(@ID, @OutboxXML,@LocationId, @IsResponse)")

                sqlCommand = New SqlCommand(sb.ToString, sqlConnection)
                sqlCommand.CommandTimeout = 0
                sqlCommand.Transaction = mytransaction
                sqlCommand.Parameters.AddWithValue("@ID", dOutBoxEntityID)
                sqlCommand.Parameters.AddWithValue("@OutboxXML", e.ToString())
                sqlCommand.Parameters.AddWithValue("@IsResponse", 1)

                ' The acknowledgement is addressed to the location the message came from.
                ' Parameter names match case-insensitively against the @LocationId in the
                ' statement text.
                sqlCommand.Parameters.AddWithValue("@LocationID", iFromLocationID)
                sqlCommand.ExecuteNonQuery()

            End If
            mytransaction.Commit()
            sqlConnection.Close()
        Catch ex As SqlException
            Dim message As String
            ' Rolls back the named transaction, sends the message to the calling client through
            ' the SqlContext pipe, and rethrows so the caller also sees the failure.
            mytransaction.Rollback("MyTransaction")
            message = "Error" + ex.Message
            SqlContext.Pipe.Send(message)
            Throw ex
        Finally
            If sqlConnection IsNot Nothing Then
                sqlConnection.Close()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' SQL CLR procedure that replays a Sql XML document inside one transaction. Child nodes are
    ''' processed in document order. hashTable carries generated keys from each node that names a
    ''' KeyName to later FKey columns, and Output1 returns one of those keys. For front-end calls,
    ''' the XML, now holding the generated IDs and resolved values, is then copied to the outbox by
    ''' SendDataToOutBox. bFromFrontEnd False switches Insert and Update to replay behaviour:
    ''' explicit identities and update-or-insert.
    ''' </summary>
    <SqlProcedure()> _
    Public Shared Sub SaveXmlData(ByVal sXML As String, ByVal sExportTableName As String, ByVal sExportTableColumnName As String, ByVal sEndPointColumnName As String, ByVal bFromFrontEnd As Boolean, ByVal iMLDataType As Integer, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer, ByVal strReturnKey As String, ByRef Output1 As Object)
        ' bFromFrontEnd False:- from Online Mode, True:- from Buffer Table
        Dim strConnection As String = "context connection=true"
        Dim sqlConnection As SqlConnection = Nothing
        Dim mytransaction As SqlTransaction = Nothing
        ' Declared outside the loop and set only on the non-front-end Update path. In front-end
        ' calls it stays False, so AddParValue gets no ID column to skip.
        Dim flgIsUpdate As Boolean = False
        Dim flgIsReplicationSP As Boolean = False

        Try
            Dim xEle As XElement
            Dim iOutBoxEntityID As Double = 0.0
            Dim hashTable As New Hashtable
            Dim sExporOutBoxTableName As String = String.Empty
            Dim sOLDTableName As String = String.Empty
            Dim strID As String = String.Empty
            Dim strGUID As String
            Dim LocationID As String = String.Empty
            Dim strBuilder As StringBuilder
            sqlConnection = New SqlConnection(strConnection)
            sqlConnection.Open()
            mytransaction = sqlConnection.BeginTransaction("MyTransaction")
            Dim command As SqlCommand = Nothing
            ' Only the root's direct children are processed. Element names are matched
            ' case-insensitively, so <Insert> and <insert> both select the same branch.
            xEle = XElement.Parse(sXML)

            For Each e As XElement In xEle.Elements
                strBuilder = New StringBuilder
                Select Case e.Name.LocalName.ToLower

                    Case "insert"
                        sExporOutBoxTableName = e.Attribute("Table").Value
                        ' strID holds the ID column name until a branch below resets it. A
                        ' non-empty value later means the identity must be set explicitly or read
                        ' back with @@IDENTITY.
                        If e.Attributes("IDColumnName").Any = True Then
                            strID = e.Attribute("IDColumnName").Value
                        Else
                            strID = ""
                        End If
                        If e.Attributes("GenerateID").Any = True Then
                            ' Character-ID path: the next ID after the table's current MAX is
                            ' added as a new column element. Its KeyName is recorded, and the
                            ' generation attributes are removed so the outbox copy carries the ID
                            ' as a plain value. Clearing strID keeps the identity logic below out
                            ' of this case.
                            If e.Attributes("NoOfChar").Any = True Then
                                strGUID = ""
                                strGUID = GenerateCharID(sqlConnection, sExporOutBoxTableName, strID, e.Attribute("NoOfChar").Value, e.Attribute("Base").Value, mytransaction)

                                e.Add(New XElement(strID, strGUID))

                                If e.Attributes("KeyName").Any Then
                                    hashTable.Add(e.Attribute("KeyName").Value, strGUID)
                                End If

                                e.Attribute("IDColumnName").Remove()
                                e.Attributes("KeyName").Remove()
                                e.Attribute("GenerateID").Remove()
                                e.Attribute("NoOfChar").Remove()
                                e.Attribute("Base").Remove()
                                strID = ""

                            Else
                                ' Serial-ID path: the value comes from the AutoNumber counter plus
                                ' the modifying location, for example 57.0012. With GenID8Remote
                                ' the generation attributes stay on the node, so the ID is
                                ' generated again wherever the outbox copy is replayed.
                                iOutBoxEntityID = GenerateSerialNumber(sqlConnection, sExporOutBoxTableName, strID, iModifyLocationID, mytransaction)

                                e.Add(New XElement(strID, iOutBoxEntityID))

                                If e.Attributes("KeyName").Any Then
                                    ' Hashtable.Add throws on a key that already exists, so each
                                    ' KeyName must be unique within one document.
                                    hashTable.Add(e.Attribute("KeyName").Value, iOutBoxEntityID)
                                End If
                                If e.Attributes("GenID8Remote").Any = False Then
                                    e.Attribute("IDColumnName").Remove()
                                    e.Attributes("KeyName").Remove()
                                    e.Attribute("GenerateID").Remove()
                                End If
                                strID = ""
                            End If
                        ElseIf e.Attributes("GenerateChildID").Any = True Then
                            Dim str As String

                            str = e.Attribute("ProductID").Value
                            ' GenerateChildID returns a new four-character ID, or the existing
                            ' ChildID with "Old" appended when the WhereCond already matches a
                            ' row. The first four characters are the ID in both cases.
                            ' ProductChildID is ProductID + ID + LocationCode, for example "P100"
                            ' + "0A1B" + "L01".
                            str = GenerateChildID(sqlConnection, sExporOutBoxTableName, strID, e.Attribute("WhereCond").Value, e.Attribute("NoOfChar").Value, e.Attribute("Base").Value, e.Attribute("ProductID").Value, e.Attribute("LocationCode").Value, mytransaction)
                            e.Add(New XElement(strID, str.Substring(0, 4)))
                            Dim strComb As String = e.Attribute("ProductID").Value + str.Substring(0, 4) + e.Attribute("LocationCode").Value
                            e.Add(New XElement("ProductChildID", strComb))

                            If e.Attributes("KeyName").Any Then
                                hashTable.Add(e.Attribute("KeyName").Value, str.Substring(0, 4))
                            End If

                            e.Attribute("IDColumnName").Remove()
                            e.Attributes("KeyName").Remove()
                            e.Attribute("GenerateChildID").Remove()
                            e.Attribute("NoOfChar").Remove()
                            e.Attribute("Base").Remove()
                            e.Attribute("WhereCond").Remove()
                            e.Attribute("ProductID").Remove()
                            e.Attribute("LocationCode").Remove()
                            strID = ""

                            ' A result longer than four characters means the row already existed.
                            ' The local insert is skipped, and a Where on ProductChildID is added
                            ' to the node so the outbox copy can find the row. Continue For also
                            ' skips the sOLDTableName update at the end of the loop.
                            If str.Length > 4 Then ' No need, if productid field is exist
                                e.Add(New XElement("Where", New XCData(" ProductChildID = '" & strComb & "'")))
                                Continue For
                            End If

                        End If

                        If bFromFrontEnd = False Then
                            ' For replication data delete and selective statement end condition
                            Dim sDeleteCond As String = GetWhereCondFromXmlNode(e)
                            ' A replicated Insert that carries a Where deletes the matching rows
                            ' first, so replaying the same message replaces the row instead of
                            ' duplicating it. AddParValue is called here and resolves FKey and
                            ' generated values in the node. The insert below then binds those
                            ' already-resolved values.
                            If sDeleteCond.Length > 0 Then
                                strBuilder.Append("delete from " + sExporOutBoxTableName + " " + sDeleteCond + ";")
                                command = New SqlCommand(strBuilder.ToString, sqlConnection)
                                command.Transaction = mytransaction
                                AddParValue(e, command, sqlConnection, sExporOutBoxTableName, mytransaction, hashTable, , IUD.Update)
                                command.ExecuteNonQuery()

                            End If
                        End If

                        ' A replicated insert that names an ID column without GenID8Remote brings
                        ' the source's identity value, so IDENTITY_INSERT is switched on around
                        ' that single statement. The statement may follow the delete text already
                        ' in strBuilder, and both are sent as one batch.
                        If bFromFrontEnd = False And e.Attributes("GenID8Remote").Any = False And strID <> "" Then


                            strBuilder.Append("SET IDENTITY_INSERT " & sExporOutBoxTableName & " ON; ")
                        End If
                        strBuilder.Append("insert into " & sExporOutBoxTableName & "(" & GetColumnNameFromXmlNode(e) & ") values (" & GetParmFromXml(e) & ");")
                        If bFromFrontEnd = False And e.Attributes("GenID8Remote").Any = False And strID <> "" Then

                            strBuilder.Append("SET IDENTITY_INSERT " & sExporOutBoxTableName & " OFF; ")
                        End If

                        ' Clearing strID for replicated inserts stops the @@IDENTITY read below.
                        ' That read applies only to front-end inserts with an ID column and no
                        ' generated ID.
                        If bFromFrontEnd = False Then
                            strID = ""
                        End If

                        command = New SqlCommand(strBuilder.ToString, sqlConnection)
                        command.CommandTimeout = 0
                        command.Transaction = mytransaction
                        AddParValue(e, command, sqlConnection, sExporOutBoxTableName, mytransaction, hashTable)

                        command.Transaction = mytransaction
                        command.ExecuteNonQuery()

                        If strID <> "" Then
                            strBuilder = New StringBuilder
                            strBuilder.Append("SELECT @@IDENTITY")
                            command = New SqlCommand(strBuilder.ToString, sqlConnection)
                            command.CommandTimeout = 0
                            command.Transaction = mytransaction
                            ' @@IDENTITY is read on the same connection right after the insert,
                            ' giving the identity just assigned. The value is added to the node so
                            ' the outbox copy carries it, and it is stored under KeyName for FKey
                            ' columns in later nodes.
                            LocationID = command.ExecuteScalar.ToString
                            If e.Attributes("GenID8Remote").Any = False Then
                                e.Add(New XElement(strID, LocationID))
                            End If

                            If e.Attributes("KeyName").Any Then
                                hashTable.Add(e.Attribute("KeyName").Value, LocationID)
                                e.Attributes("KeyName").Remove()
                            End If
                        End If


                    Case "update"
                        sExporOutBoxTableName = e.Attribute("Table").Value

                        ' Front-end updates run as written, and no ID column is skipped.
                        ' Replicated updates check for the row first: they update it when found,
                        ' and otherwise insert it.
                        If bFromFrontEnd = True Then

                            strBuilder.Append("UPDATE " & sExporOutBoxTableName & " " & GetUpdateCommand(e, "") & ";")

                        Else
                            'Find update based on condition not based on ID
                            If e.Attributes("IDColumnName").Any = True Then
                                strID = e.Attribute("IDColumnName").Value
                            Else
                                strID = ""
                            End If

                            flgIsUpdate = CheckForUpdate(e, sqlConnection, mytransaction)

                            If flgIsUpdate = True Then
                                strBuilder.Append("UPDATE " & sExporOutBoxTableName & " " & GetUpdateCommand(e, strID) & ";")

                            Else

                                ' Table names are lowercased by AddXmlForUpdate, so this test
                                ' matches there. A missing outbox or inbox row, such as one named
                                ' by an acknowledgement from SaveDataToInbox, is skipped instead
                                ' of being inserted.
                                If sExporOutBoxTableName = "outboxdata" Or sExporOutBoxTableName = "inboxdata" Then
                                    Continue For
                                End If

                                If e.Attributes("GenID8Remote").Any = False And strID <> "" Then
                                    strBuilder.Append("SET IDENTITY_INSERT " & sExporOutBoxTableName & " ON; ")
                                End If
                                strBuilder.Append("INSERT INTO " & sExporOutBoxTableName & "(" & GetColumnNameFromXmlNode(e) & ") values (" & GetParmFromXml(e) & ");")
                                If e.Attributes("GenID8Remote").Any = False And strID <> "" Then
                                    strBuilder.Append("SET IDENTITY_INSERT " & sExporOutBoxTableName & " OFF; ")
                                End If
                            End If
                        End If

                        command = New SqlCommand(strBuilder.ToString, sqlConnection)
                        command.CommandTimeout = 0
                        command.Transaction = mytransaction
                        ' The ID column is skipped only when an UPDATE was built. In the insert
                        ' path the ID must be bound as a parameter because it is listed as a
                        ' column.
                        AddParValue(e, command, sqlConnection, sExporOutBoxTableName, mytransaction, hashTable, IIf(flgIsUpdate = True, strID, ""), IUD.Update)

                        command.ExecuteNonQuery()

                        ' And binds tighter than Or. The node is widened to the full row when a
                        ' front-end call changes table and is not "Multi_Record Update", or
                        ' whenever strReturnKey is "From Display". With consecutive Update nodes
                        ' on one table, only the first is widened.
                        If bFromFrontEnd = True And sOLDTableName <> sExporOutBoxTableName And strReturnKey <> "Multi_Record Update" Or strReturnKey = "From Display" Then
                            AddAllFieldToXML(e, sqlConnection, mytransaction)
                        End If

                    Case "delete"
                        sExporOutBoxTableName = e.Attribute("Table").Value

                        strBuilder.Append("delete from " & sExporOutBoxTableName & " " & GetDeleteCommand(e) & ";")
                        command = New SqlCommand(strBuilder.ToString, sqlConnection)
                        command.CommandTimeout = 0
                        command.Transaction = mytransaction
                        ' The delete text comes from the Where child. IUD.Delete has no special
                        ' handling in AddParValue, so other column children would still be bound.
                        AddParValue(e, command, sqlConnection, sExporOutBoxTableName, mytransaction, hashTable, , IUD.Delete)
                        command.ExecuteNonQuery()

                    Case "sp"
                        ' For an sp node, the Table attribute holds the procedure name and each
                        ' child becomes a parameter named after the element. The replication flag
                        ' makes SendDataToOutBox send the whole document.
                        sExporOutBoxTableName = e.Attribute("Table").Value
                        command = sqlConnection.CreateCommand()
                        command.CommandType = CommandType.StoredProcedure
                        command.CommandTimeout = 0
                        command.CommandText = sExporOutBoxTableName
                        command.Transaction = mytransaction
                        AddParValue(e, command, sqlConnection, sExporOutBoxTableName, mytransaction, hashTable)
                        command.ExecuteNonQuery()
                        flgIsReplicationSP = True

                    Case "sql"

                        ' The element text is executed as written. AddXmlForQuery creates these
                        ' nodes, and they carry no Table attribute.
                        strBuilder.Append(e.Value + ";")

                        command = New SqlCommand(strBuilder.ToString, sqlConnection)

                        command.Transaction = mytransaction
                        command.ExecuteNonQuery()
                        flgIsReplicationSP = True

                End Select

                ' Remembers the table of this node for the AddAllFieldToXML test on the next
                ' Update. Branches that use Continue For leave it unchanged.
                sOLDTableName = sExporOutBoxTableName

            Next

            If strReturnKey <> "" And strReturnKey <> "From Display" Then
                ' Hashtable returns Nothing for a missing key, so an unknown strReturnKey yields
                ' Nothing rather than 0.
                Output1 = hashTable(strReturnKey)
            Else
                Output1 = 0
            End If

            'insert data in replication outbox
            If bFromFrontEnd = True And String.IsNullOrEmpty(sExportTableName) = False And String.IsNullOrEmpty(sExportTableColumnName) = False And String.IsNullOrEmpty(sEndPointColumnName) = False Then
                ' xEle.ToString serializes the document after all changes above: generated IDs
                ' added, FKeys resolved, attributes stripped and updates widened. Replicated runs
                ' (bFromFrontEnd False) never reach this call, so a replayed message is not
                ' forwarded again.
                SendDataToOutBox(xEle.ToString, iMLDataType, sExportTableName, sExportTableColumnName, sEndPointColumnName, mytransaction, sqlConnection, iCreateLocationID, iModifyLocationID, iForOrToLocationID, iFromLocationID, flgIsReplicationSP)
            End If
            mytransaction.Commit()
            sqlConnection.Close()
        Catch ex As SqlException
            Dim message As String
            mytransaction.Rollback("MyTransaction")
            message = ex.Message
            SqlContext.Pipe.Send(message)
            Throw ex
        Catch ex As XmlException
            Dim message As String
            mytransaction.Rollback("MyTransaction")
            message = "Error XML" + ex.Message
            SqlContext.Pipe.Send(message)
            Throw ex
        Finally
            If sqlConnection IsNot Nothing Then
                sqlConnection.Close()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Writes one outbox row per recipient location for a Sql XML document. Nodes are split by
    ''' Table attribute into productchildmaster, crmpointredeemdata and everything else. Each
    ''' group's root is stamped with the server's DatabaseVersion and MLGUID. The first two groups
    ''' go to every other active location, while the rest goes to locations chosen by iMLDataType
    ''' and the create, modify, for or to, and from locations. Row IDs come from
    ''' GenerateSerialNumber with the server location.
    ''' </summary>
    Public Shared Sub SendDataToOutBox(ByVal strXMLData As String, ByVal iMLDataType As Integer, ByVal sExportTableName As String, ByVal sExportTableColumnName As String, ByVal sEndPointColumnName As String, ByVal myTransaction As SqlTransaction, ByVal sqlConnection As SqlConnection, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer, Optional ByVal bSQLFound As Boolean = False)

        Dim iOutBoxEntityID As Double
        Dim i As Integer
        Dim iLocationID As Integer = 0
        Dim lValue As Integer = 0
        Dim strGUID As String
        Dim sbql As StringBuilder
        Dim sqlCommand As SqlCommand = Nothing
        Dim bFlag As Boolean = False
        Dim dbversion As Double = 0.0

        ' For Common Data
        Dim arCommon(1) As String

        ' For Selective Data
        Dim arSelective(1) As String

        Dim xElement As XElement = XElement.Parse(strXMLData)
        Dim Q As IEnumerable(Of XElement)
        Dim qCommon As IEnumerable(Of XElement)
        Dim qSelective As IEnumerable(Of XElement)

        ' Q is a lazy query, and each group below re-evaluates it. Nodes without a Table
        ' attribute, such as sql nodes and rows emptied by AddAllFieldToXML, belong to no group.
        Q = From X In xElement.Elements Where Not X.Attribute("Table") Is Nothing Select X

        qCommon = From X In Q Where X.Attribute("Table").Value = "productchildmaster" Select X
        qSelective = From X In Q Where X.Attribute("Table").Value = "crmpointredeemdata" Select X

        ' Elements that already have a parent are cloned when added to a new XElement, so each
        ' group holds copies and the parsed source is left unchanged.
        Dim OutBoxDataCommon As New XElement("Sql", qCommon)
        Dim OutBoxDataSelective As New XElement("Sql", qSelective)
        Dim OutBoxDataSQL As XElement = New XElement("Sql", (From X In Q Where X.Attribute("Table").Value <> "productchildmaster" And X.Attribute("Table").Value <> "crmpointredeemdata" Select X))

        If bSQLFound = True Then
            ' When SaveXmlData ran an sp or sql node, the general message is the whole original
            ' document, including the nodes otherwise sent separately and the nodes without a
            ' Table attribute.
            OutBoxDataSQL = XElement.Parse(strXMLData)
        End If

        sbql = New StringBuilder
        sbql.Append("SELECT DatabaseVersion FROM Server")
        sqlCommand = New SqlCommand(sbql.ToString, sqlConnection)
        sqlCommand.CommandTimeout = 600
        sqlCommand.Transaction = myTransaction
        dbversion = sqlCommand.ExecuteScalar

        sbql = New StringBuilder
        sbql.Append("SELECT MLGUID FROM Server")
        sqlCommand = New SqlCommand(sbql.ToString, sqlConnection)
        sqlCommand.CommandTimeout = 600
        sqlCommand.Transaction = myTransaction
        strGUID = sqlCommand.ExecuteScalar

        If OutBoxDataSQL.HasElements = True Then
            ' A Version already on the parsed root, possible when bSQLFound is set, is kept rather
            ' than added a second time.
            If OutBoxDataSQL.Attributes("Version").Any = False Then
                OutBoxDataSQL.Add(New XAttribute("Version", dbversion))
            End If
        End If


        If OutBoxDataCommon.HasElements = True Then
            If OutBoxDataCommon.Attributes("Version").Any = False Then
                OutBoxDataCommon.Add(New XAttribute("Version", dbversion))
            End If
        End If
        If OutBoxDataSelective.HasElements = True Then
            If OutBoxDataSelective.Attributes("Version").Any = False Then
                OutBoxDataSelective.Add(New XAttribute("Version", dbversion))
            End If
        End If


        If OutBoxDataSQL.HasElements = True Then
            If OutBoxDataSQL.Attributes("GUID").Any = False Then
                OutBoxDataSQL.Add(New XAttribute("GUID", strGUID))
            End If
        End If


        If OutBoxDataCommon.HasElements = True Then
            If OutBoxDataCommon.Attributes("GUID").Any = False Then
                OutBoxDataCommon.Add(New XAttribute("GUID", strGUID))
            End If
        End If
        If OutBoxDataSelective.HasElements = True Then
            If OutBoxDataSelective.Attributes("GUID").Any = False Then
                OutBoxDataSelective.Add(New XAttribute("GUID", strGUID))
            End If
        End If

        If String.IsNullOrEmpty(sExportTableName) = False Then

            sbql = New StringBuilder
            ' -1 selects every active location except this server. Otherwise locations listed in
            ' DataSendChild for this data type with SyncData 1 are returned with SyncData 1. All
            ' other active locations come with SyncData 0. Parent is this server's LocationID on
            ' every row. Rows are ordered by LocationID and then SyncData descending, so a
            ' location appearing twice shows its SyncData 1 row first.
            If iMLDataType = -1 Then
                sbql.Append("SELECT L.LocationID, 0 AS SyncData, S.LocationID AS Parent FROM  LocationMaster AS L , Server AS S WHERE S.LocationID <> L.LocationID AND L.IsActive = 1 ORDER BY L.LocationID")
            Else
                sbql.Append("SELECT LocationID, SyncData, Parent FROM (SELECT L.LocationID, 0 AS SyncData, S.LocationID AS Parent FROM LocationMaster AS L LEFT JOIN (SELECT DS.LocationID FROM Server AS S INNER JOIN (DataSendChild AS DS INNER JOIN LocationMaster AS L ON DS.DataSendID = L.DataSendID) ON S.LocationID = L.LocationID WHERE SyncData = 0 AND DataID = " & iMLDataType & ") AS D ON L.LocationID = D.LocationID, Server AS S WHERE D.LocationID IS NULL AND L.LocationID <> S.LocationID AND L.IsActive = 1 UNION ALL SELECT DS.LocationID, 1 AS SyncData, S.LocationID AS Parent FROM Server AS S INNER JOIN (DataSendChild AS DS INNER JOIN LocationMaster AS L ON DS.DataSendID = L.DataSendID) ON S.LocationID = L.LocationID WHERE SyncData = 1 AND DataID = " & iMLDataType & " AND DS.LocationID <> S.LocationID AND L.IsActive = 1) AS X ORDER BY LocationID, SyncData DESC")
            End If

            sqlCommand = New SqlCommand(sbql.ToString, sqlConnection)
            sqlCommand.Transaction = myTransaction

            Using dr As SqlDataReader = sqlCommand.ExecuteReader
                Dim bSyncAble As Boolean
                While dr.Read

                    bFlag = False

                    ' Only the first row for each LocationID is evaluated. Because of the SyncData
                    ' DESC order, that is the SyncData 1 row whenever one exists.
                    If iLocationID <> dr.GetValue(0) Then
                        ' If change found in locationID field
                        iLocationID = dr.GetValue(0)
                        bSyncAble = dr.GetValue(1)
                        lValue = dr.GetValue(2)

                        Select Case iMLDataType
                            ' For types 0 to 15, a SyncData 1 location receives the data only if
                            ' this server is the create or modify location. A SyncData 0 location
                            ' receives it only if it is itself the for/to or from location.
                            ' Example: with server 3, create location 3 and SyncData 1, the row is
                            ' sent. With create location 5 and modify location 5, it is not.
                            Case 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15
                                If bSyncAble Then
                                    If lValue = iCreateLocationID Or lValue = iModifyLocationID Then
                                        bFlag = True
                                    End If
                                Else
                                    If iLocationID = iForOrToLocationID Or iLocationID = iFromLocationID Then
                                        bFlag = True
                                    End If
                                End If
                            Case 16, 17, 18 ' Sales Promotion, Setup Change
                                bFlag = True
                            Case Else
                                bFlag = True

                        End Select
                        If bFlag = True Then
                            arCommon(UBound(arCommon) - 1) = iLocationID 'Get value into that
                            ReDim Preserve arCommon(UBound(arCommon) + 1)
                        End If

                    End If
                End While
            End Using


            ' The recipient list for the productchildmaster and crmpointredeemdata groups ignores
            ' iMLDataType: every active location other than this server gets them.
            If OutBoxDataCommon.HasElements = True Or OutBoxDataSelective.HasElements = True Then

                iLocationID = 0
                sbql = New StringBuilder
                sbql.Append("SELECT L.LocationID, 0 AS SyncData, S.LocationID AS Parent FROM  LocationMaster AS L , Server AS S WHERE S.LocationID <> L.LocationID AND L.IsActive = 1 ORDER BY L.LocationID")

                sqlCommand = New SqlCommand(sbql.ToString, sqlConnection)
                sqlCommand.Transaction = myTransaction
                Using dr As SqlDataReader = sqlCommand.ExecuteReader
                    Dim bSyncAble As Boolean

                    While dr.Read

                        bFlag = False

                        If iLocationID <> dr.GetValue(0) Then
                            ' If change found in locationID field
                            iLocationID = dr.GetValue(0)
                            bSyncAble = dr.GetValue(1)
                            lValue = dr.GetValue(2)
                            arSelective(UBound(arSelective) - 1) = iLocationID
                            ReDim Preserve arSelective(UBound(arSelective) + 1)
                        End If
                    End While
                End Using

                'Insert into repliaction outbox table for common XML
                If OutBoxDataCommon.HasElements Then
                    For i = 0 To UBound(arSelective) - 1

                        ' Unfilled slots hold Nothing, and in VB Nothing = "" is True, so those
                        ' slots are skipped.
                        If arSelective(i) = "" Then
                            Continue For
                        Else
                            ' lValue is the Parent column, which is this server's LocationID on
                            ' every row. IDs are therefore numbered with the sending location, for
                            ' example 57.0003.
                            iOutBoxEntityID = GenerateSerialNumber(sqlConnection, "OutboxData", "ID", lValue, myTransaction)

                            ' Table and column names come from the caller and are concatenated
                            ' into the statement. The ID, XML and location are passed as
                            ' parameters.
                            sqlCommand = New SqlCommand("insert into " & sExportTableName & " (ID, " & sExportTableColumnName & ", LocationID) values(@ID, @sXml, @LocationID)", sqlConnection)
                            sqlCommand.Parameters.AddWithValue("@ID", iOutBoxEntityID)
                            sqlCommand.Parameters.AddWithValue("@sXml", OutBoxDataCommon.ToString)
                            sqlCommand.Parameters.AddWithValue("@LocationID", arSelective(i))
                            sqlCommand.Transaction = myTransaction
                            sqlCommand.ExecuteNonQuery()
                        End If

                    Next
                End If

                'Insert into repliaction outbox table for selective XML
                If OutBoxDataSelective.HasElements Then
                    For i = 0 To UBound(arSelective) - 1
                        If arSelective(i) = "" Then
                            Continue For
                        Else
                            iOutBoxEntityID = GenerateSerialNumber(sqlConnection, "OutboxData", "ID", lValue, myTransaction)

                            sqlCommand = New SqlCommand("insert into " & sExportTableName & " (ID, " & sExportTableColumnName & ", LocationID) values(@ID, @sXml, @LocationID)", sqlConnection)
                            sqlCommand.Parameters.AddWithValue("@ID", iOutBoxEntityID)
                            sqlCommand.Parameters.AddWithValue("@sXml", OutBoxDataSelective.ToString)
                            sqlCommand.Parameters.AddWithValue("@LocationID", arSelective(i))
                            sqlCommand.Transaction = myTransaction
                            sqlCommand.ExecuteNonQuery()
                        End If
                    Next
                End If
            End If


            ' The general group, or the whole document when bSQLFound is set, goes to the
            ' locations chosen into arCommon by the iMLDataType rules above.
            For i = 0 To UBound(arCommon) - 1
                If arCommon(i) = "" Then
                    Continue For
                End If
                iOutBoxEntityID = GenerateSerialNumber(sqlConnection, "OutboxData", "ID", lValue, myTransaction)

                sqlCommand = New SqlCommand("insert into " & sExportTableName & " (ID, " & sExportTableColumnName & ", LocationID) values(@ID, @sXml, @LocationID)", sqlConnection)
                sqlCommand.Parameters.AddWithValue("@ID", iOutBoxEntityID)
                sqlCommand.Parameters.AddWithValue("@sXml", OutBoxDataSQL.ToString)
                sqlCommand.Parameters.AddWithValue("@LocationID", arCommon(i))
                sqlCommand.Transaction = myTransaction
                sqlCommand.ExecuteNonQuery()
            Next

        End If
    End Sub

    ''' <summary>
    ''' Returns the first Sql element of an XmlDocument. If there is none, it first appends an XML
    ''' declaration and an empty Sql element to the document, and returns that element.
    ''' </summary>
    Private Shared Function GetRootNode(ByVal xDoc As XmlDocument) As XmlNode
        Dim xmlNode As XmlNode


        If xDoc.GetElementsByTagName("Sql").Count = 0 Then
            Dim XmlDeclaration As XmlDeclaration

            XmlDeclaration = xDoc.CreateXmlDeclaration("1.0", "utf-8", "")
            xDoc.AppendChild(XmlDeclaration)
            xmlNode = xDoc.CreateNode(XmlNodeType.Element, "Sql", "")
            xDoc.AppendChild(xmlNode)

        Else
            xmlNode = xDoc.GetElementsByTagName("Sql").Item(0)
        End If
        Return xmlNode
    End Function

    ''' <summary>
    ''' Turns each ColumnNameValue into a lowercase-named child element. Attributes are attached as
    ''' instructions that AddParValue later resolves: FKey, NoOfChar/Base, voucher numbering and
    ''' Prefix/Suffix. UserData is written but not read by AddParValue. The list is cleared at the
    ''' end, so the caller can refill the same list for the next node.
    ''' </summary>
    Public Shared Sub InsertDataIntoXMLNode(ByRef xElementNodeInsert As XElement, ByRef listColumnNameValue As IList(Of ColumnNameValue))
        Dim i As Integer
        Dim iCount As Integer
        Dim xEle As XElement
        iCount = listColumnNameValue.Count
        For i = 0 To iCount - 1
            xEle = New XElement(listColumnNameValue(i).ColumnName.ToLower, listColumnNameValue(i).ColumnValue)
            If listColumnNameValue(i).FKey = True Then
                xEle.Add(New XAttribute("FKey", "Y"))
            End If

            If listColumnNameValue(i).ColumnUserData <> "" Then
                xEle.Add(New XAttribute("UserData", listColumnNameValue(i).ColumnUserData))
            End If
            ' Comparing with Nothing compares with the property type's default value, so a
            ' property left at its default adds no attribute.
            If listColumnNameValue(i).Base <> Nothing Then
                xEle.Add(New XAttribute("Base", listColumnNameValue(i).Base))
            End If
            If listColumnNameValue(i).NoOfChar <> Nothing Then
                xEle.Add(New XAttribute("NoOfChar", listColumnNameValue(i).NoOfChar))
            End If
            If listColumnNameValue(i).GenerateVchNumber = True Then
                ' All five voucher attributes are written together because AddParValue reads every
                ' one of them whenever GenerateVchNumber is present.
                xEle.Add(New XAttribute("GenerateVchNumber", listColumnNameValue(i).VoucherID))
                xEle.Add(New XAttribute("VourcherDate", listColumnNameValue(i).VoucherDate))
                xEle.Add(New XAttribute("VchYMD", listColumnNameValue(i).VoucherYMD))
                xEle.Add(New XAttribute("StartDate", listColumnNameValue(i).StartDate))
                xEle.Add(New XAttribute("EndDate", listColumnNameValue(i).EndDate))

            End If
            ' Both attributes are written when either one is set, because AddParValue reads Suffix
            ' whenever Prefix exists. An unset side is written as its current value.
            If listColumnNameValue(i).Prefix <> "" Or listColumnNameValue(i).Suffix <> "" Then
                xEle.Add(New XAttribute("Prefix", listColumnNameValue(i).Prefix))
                xEle.Add(New XAttribute("Suffix", listColumnNameValue(i).Suffix))
            End If
            xElementNodeInsert.Add(xEle)

        Next
        listColumnNameValue.Clear()
    End Sub

    ''' <summary>
    ''' Each AddXmlFor* method creates the Sql root when the caller passes Nothing, returned through
    ''' ByRef, and appends one node. Table names are lowercased, which the literal table comparisons
    ''' in SaveXmlData and SendDataToOutBox depend on.
    ''' </summary>
    Public Shared Sub AddXmlForInsert(ByRef xElement As XElement, ByVal sTableName As String, ByRef listColumnNameValue As IList(Of ColumnNameValue))
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If

        Dim xElementNodeInsert As New XElement("Insert", New XAttribute("Table", sTableName.ToLower))
        InsertDataIntoXMLNode(xElementNodeInsert, listColumnNameValue)
        xElement.Add(xElementNodeInsert)

    End Sub
    Public Shared Sub AddXmlForInsert(ByRef xElement As XElement, ByVal sTableName As String, ByVal sIDColumnName As String, ByVal sKeyName As String, ByVal bGenerateGenID8RemoteLocation As Boolean, ByRef listColumnNameValue As IList(Of ColumnNameValue))
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If

        Dim xElementNodeInsert As New XElement("Insert", New XAttribute("Table", sTableName.ToLower))
        If String.IsNullOrEmpty(sIDColumnName) = False Then
            xElementNodeInsert.Add(New XAttribute("IDColumnName", sIDColumnName))
        End If
        If String.IsNullOrEmpty(sKeyName) = False Then
            xElementNodeInsert.Add(New XAttribute("KeyName", sKeyName))
        End If
        If bGenerateGenID8RemoteLocation = True Then
            xElementNodeInsert.Add(New XAttribute("GenID8Remote", "Yes"))
        End If
        InsertDataIntoXMLNode(xElementNodeInsert, listColumnNameValue)
        xElement.Add(xElementNodeInsert)

    End Sub
    ''' <summary>
    ''' Unlike the previous overload, IDColumnName is written even when empty. With flgGenerateID
    ''' but no NoOfChar, SaveXmlData takes the AutoNumber serial path, and it needs the ID column
    ''' name for the new element.
    ''' </summary>
    Public Shared Sub AddXmlForInsert(ByRef xElement As XElement, ByVal sTableName As String, ByVal sIDColumnName As String, ByVal sKeyName As String, ByVal flgGenerateID As Boolean, ByVal bGenerateID8RemoteLocation As Boolean, ByRef listColumnNameValue As IList(Of ColumnNameValue))
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If
        Dim xElementNodeInsert As New XElement("Insert", New XAttribute("Table", sTableName.ToLower), New XAttribute("IDColumnName", sIDColumnName))


        If String.IsNullOrEmpty(sKeyName) = False Then
            xElementNodeInsert.Add(New XAttribute("KeyName", sKeyName))
        End If

        If flgGenerateID = True Then
            xElementNodeInsert.Add(New XAttribute("GenerateID", "Yes"))
        End If
        If bGenerateID8RemoteLocation = True Then
            xElementNodeInsert.Add(New XAttribute("GenID8Remote", "Yes"))
        End If
        InsertDataIntoXMLNode(xElementNodeInsert, listColumnNameValue)
        xElement.Add(xElementNodeInsert)

    End Sub
    ''' <summary>
    ''' NoOfChar together with GenerateID selects SaveXmlData's character-ID path. That path also
    ''' reads Base, so both enum values must be non-zero.
    ''' </summary>
    Public Shared Sub AddXmlForInsert(ByRef xElement As XElement, ByVal sTableName As String, ByVal sIDColumnName As String, ByVal sKeyName As String, ByVal flgGenerateID As Boolean, ByVal iNoOfChar As NoOfChar, ByVal iBase As Base, ByRef listColumnNameValue As IList(Of ColumnNameValue))
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If

        Dim xElementNodeInsert As New XElement("Insert", New XAttribute("Table", sTableName.ToLower), New XAttribute("IDColumnName", sIDColumnName))

        If String.IsNullOrEmpty(sKeyName) = False Then
            xElementNodeInsert.Add(New XAttribute("KeyName", sKeyName))
        End If

        If flgGenerateID = True Then
            xElementNodeInsert.Add(New XAttribute("GenerateID", "Yes"))
        End If

        If iNoOfChar > 0 Then
            xElementNodeInsert.Add(New XAttribute("NoOfChar", iNoOfChar.GetHashCode))
        End If

        If iBase > 0 Then
            xElementNodeInsert.Add(New XAttribute("Base", iBase.GetHashCode))
        End If

        InsertDataIntoXMLNode(xElementNodeInsert, listColumnNameValue)
        xElement.Add(xElementNodeInsert)

    End Sub

    ''' <summary>
    ''' Child-ID insert. SaveXmlData reads WhereCond, NoOfChar, Base, ProductID and LocationCode
    ''' unconditionally when GenerateChildID is set, so every one of them must be supplied.
    ''' strWhere, strProductID and strLocationCode must not be Nothing, because Length is read on
    ''' each.
    ''' </summary>
    Public Shared Sub AddXmlForInsert(ByRef xElement As XElement, ByVal sTableName As String, ByVal sIDColumnName As String, ByVal sKeyName As String, ByVal flgGenerateChildID As Boolean, ByVal strWhere As String, ByVal iNoOfChar As NoOfChar, ByVal iBase As Base, ByVal strProductID As String, ByVal strLocationCode As String, ByRef listColumnNameValue As IList(Of ColumnNameValue))
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If

        Dim xElementNodeInsert As New XElement("Insert", New XAttribute("Table", sTableName.ToLower), New XAttribute("IDColumnName", sIDColumnName))

        If String.IsNullOrEmpty(sKeyName) = False Then
            xElementNodeInsert.Add(New XAttribute("KeyName", sKeyName))
        End If

        If flgGenerateChildID = True Then
            xElementNodeInsert.Add(New XAttribute("GenerateChildID", "Yes"))
        End If

        If iNoOfChar > 0 Then
            xElementNodeInsert.Add(New XAttribute("NoOfChar", iNoOfChar.GetHashCode))
        End If

        If iBase > 0 Then
            xElementNodeInsert.Add(New XAttribute("Base", iBase.GetHashCode))
        End If

        If strWhere.Length > 0 Then
            xElementNodeInsert.Add(New XAttribute("WhereCond", strWhere))
        End If

        If strProductID.Length > 0 Then
            xElementNodeInsert.Add(New XAttribute("ProductID", strProductID))
        End If

        If strLocationCode.Length > 0 Then
            xElementNodeInsert.Add(New XAttribute("LocationCode", strLocationCode))
        End If

        InsertDataIntoXMLNode(xElementNodeInsert, listColumnNameValue)
        xElement.Add(xElementNodeInsert)

    End Sub
    Public Shared Sub AddXmlForUpdate(ByRef xElement As XElement, ByVal sTableName As String, ByRef listColumnNameValue As IList(Of ColumnNameValue), ByVal sWhereClause As String, ByVal IDColumnName As String, Optional ByVal flgGenerateGenID8Remote As Boolean = False)
        Dim i As Integer
        Dim iCount As Integer
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If

        Dim xElementNodeUpdate As New XElement("Update", New XAttribute("Table", sTableName.ToLower))

        If IDColumnName <> "" Then
            xElementNodeUpdate.Add(New XAttribute("IDColumnName", IDColumnName))
        End If

        If flgGenerateGenID8Remote = True Then
            xElementNodeUpdate.Add(New XAttribute("GenID8Remote", "Yes"))
        End If


        iCount = listColumnNameValue.Count
        For i = 0 To iCount - 1
            xElementNodeUpdate.Add(New XElement(listColumnNameValue(i).ColumnName, listColumnNameValue(i).ColumnValue))
        Next
        xElementNodeUpdate.Add(New XElement("Where", New XCData(sWhereClause)))

        xElement.Add(xElementNodeUpdate)
        listColumnNameValue.Clear()
    End Sub

    ''' <summary>
    ''' The Where CDATA is the node's only child, so GetDeleteCommand can use the node's full text
    ''' as the clause.
    ''' </summary>
    Public Shared Sub AddXmlForDelete(ByRef xElement As XElement, ByVal sTableName As String, ByVal sWhereClause As String)
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If

        Dim xElementNodeDelete As New XElement("Delete", New XAttribute("Table", sTableName.ToLower))
        xElementNodeDelete.Add(New XElement("Where", New XCData(sWhereClause)))
        xElement.Add(xElementNodeDelete)
    End Sub

    Public Shared Sub AddXmlForQuery(ByRef xElement As XElement, ByVal sQuery As String)
        If xElement Is Nothing = True Then
            xElement = New XElement("Sql")
        End If
        ' The lowercase "sql" child is executed verbatim by SaveXmlData and, having no Table
        ' attribute, is sent on only when SendDataToOutBox receives bSQLFound.
        Dim xQuery As New XElement("sql", sQuery)
        xElement.Add(xQuery)

    End Sub

    ''' <summary>
    ''' Returns the table's next counter value with the location as a four-digit fraction. The
    ''' increment and the read run as one batch in the caller's transaction, so the value read is
    ''' the one this call wrote. With no matching AutoNumber row, ExecuteScalar returns Nothing,
    ''' which converts to 0, giving 0.0012 for location 12.
    ''' </summary>
    Public Shared Function GenerateSerialNumber(ByVal SQLConnection As SqlConnection, ByVal strTableName As String, ByVal strFieldName As String, ByVal iLocationID As Integer, ByVal mytransaction As SqlTransaction) As Double
        Dim sqlCommand As SqlCommand = Nothing
        Dim iLastNos As Integer = 0
        Dim strLocationID As String = ""
        Dim strBuilder As StringBuilder
        Dim dNOs As Double = 0.0

        strLocationID = iLocationID

        strBuilder = New StringBuilder
        ' Update Counter

        strBuilder.Append("UPDATE AutoNumber SET LastNumber = LastNumber + 1 WHERE TableName = @TableName AND FieldName = @FieldName ")
        strBuilder.Append("SELECT LastNumber FROM AutoNumber WHERE TableName = @TableName AND FieldName = @FieldName")
        sqlCommand = New SqlCommand(strBuilder.ToString, SQLConnection)
        sqlCommand.CommandTimeout = 600
        sqlCommand.Transaction = mytransaction
        sqlCommand.Parameters.AddWithValue("@TableName", If(strTableName, ""))
        sqlCommand.Parameters.AddWithValue("@FieldName", If(strFieldName, ""))
        iLastNos = sqlCommand.ExecuteScalar

        ' Pads to four digits so each location of up to four digits gets its own fraction.
        ' Example: 5 becomes "0005", so 57 becomes 57.0005. Longer IDs are left unpadded.
        Select Case strLocationID.Length
            Case 1
                strLocationID = "000" & strLocationID
            Case 2
                strLocationID = "00" & strLocationID
            Case 3
                strLocationID = "0" & strLocationID
            Case Else

        End Select

        ' VB converts the string ".0012" to Double when it is added to an Integer, so the result
        ' is 57.0012.
        dNOs = iLastNos + ("." + strLocationID)
        Return dNOs

    End Function

    Public Shared Function GenerateMemoID(ByVal SQLConnection As SqlConnection, ByVal strTableName As String, ByVal iVoucherID As Integer, ByVal dtVoucherDate As String, ByVal strYMD As String, ByVal mytransaction As SqlTransaction, ByVal dtStartDate As String, ByVal dtEndDate As String) As Integer
        Dim sqlCommand As SqlCommand = Nothing
        Dim iLastNos As Integer = 0
        Dim iVchNum As Integer
        Dim strVchNum As String = ""
        Dim strBuilder As StringBuilder
        Dim FormatType As String = ""


        strBuilder = New StringBuilder
        ' If several rows match, the last one read wins. With no row, StartingNumber stays 0 and
        ' FormatType stays "", so the period filter falls to "1 = 1".
        strBuilder.Append("SELECT VM.StartingNumber, VM.Prefix, FM.FormatType FROM VoucherMaster AS VM INNER JOIN FormatMaster AS FM ON VM.NumberSystemID = FM.FormatID WHERE VoucherID = " & iVoucherID)

        sqlCommand = New SqlCommand(strBuilder.ToString, SQLConnection)
        sqlCommand.CommandTimeout = 0
        sqlCommand.Transaction = mytransaction


        Using dr As SqlDataReader = sqlCommand.ExecuteReader

            While dr.Read
                iLastNos = dr.GetValue(0)
                strVchNum = dr.GetString(1)
                FormatType = dr.GetString(2)

            End While
        End Using

        Dim strMonthYear As String = ""

        Select Case FormatType
            Case "Yearly"
                ' Style 102 renders dates as yyyy.mm.dd, so comparing the text with BETWEEN
                ' follows date order within the year range given by StartDate and EndDate.
                strMonthYear = "CONVERT(Char(10), VoucherDate, 102) BETWEEN CONVERT(char(10), convert(datetime, @StartDate), 102) AND CONVERT(char(10), convert(datetime, @EndDate), 102) "
            Case "Monthly"
                strMonthYear = "Month(VoucherDate) = Month(@VoucherDate) AND Year(VoucherDate) = Year(@VoucherDate)"
            Case "Daily"
                strMonthYear = "CONVERT(Char(10), VoucherDate, 101) = CONVERT(char(10), convert(datetime, @VoucherDate), 101) "
            Case Else
                strMonthYear = "1 = 1"
        End Select

        strBuilder = New StringBuilder

        If FormatType = "Yearly" Then
            strBuilder.Append("SELECT ISNULL(MAX(VchNumber), 0) AS VchNumber FROM " & strTableName & " WHERE " & strMonthYear & " AND VoucherID = " & iVoucherID & " AND CreateLocationID = (SELECT LocationID FROM Server)")
        Else
            ' Non-yearly formats also count rows whose VCHIDYMD equals @YMD. All variants look
            ' only at vouchers created by this server's location.
            strBuilder.Append("SELECT ISNULL(MAX(VchNumber), 0) AS VchNumber FROM " & strTableName & " WHERE ((" & strMonthYear & ") OR VCHIDYMD = @YMD) AND VoucherID = " & iVoucherID & " AND CreateLocationID = (SELECT LocationID FROM Server)")
        End If
        sqlCommand = New SqlCommand(strBuilder.ToString, SQLConnection)
        sqlCommand.CommandTimeout = 0
        sqlCommand.Transaction = mytransaction
        sqlCommand.Parameters.AddWithValue("@StartDate", If(dtStartDate, ""))
        sqlCommand.Parameters.AddWithValue("@EndDate", If(dtEndDate, ""))
        sqlCommand.Parameters.AddWithValue("@VoucherDate", If(dtVoucherDate, ""))
        sqlCommand.Parameters.AddWithValue("@YMD", If(strYMD, ""))
        ' ISNULL gives 0 when no voucher exists yet in the period, so numbering starts at 1.
        ' StartingNumber then raises it. Example: with StartingNumber 1000, the first voucher is
        ' 1000, and after 1005 the next is 1006.
        iVchNum = sqlCommand.ExecuteScalar + 1

        If iVchNum < iLastNos Then
            iVchNum = iLastNos
        End If
        Return iVchNum
    End Function

    ''' <summary>
    ''' Returns the existing ChildID with "Old" appended when strWhere matches a row. Otherwise it
    ''' returns the next ID after the largest ChildID for the product and location. Callers tell the
    ''' two apart by length. Example: with FourDigit and ThirtySix and no earlier child, "0000"
    ''' becomes "0001". A maximum of "000Z" gives "0010".
    ''' </summary>
    Public Shared Function GenerateChildID(ByVal SQLConnection As SqlConnection, ByVal strTableName As String, ByVal strColumnName As String, ByVal strWhere As String, ByVal iNoOfChar As NoOfChar, ByVal iBase As Base, ByVal strProductId As String, ByVal strLocationCode As String, ByVal mytransaction As SqlTransaction) As String
        Dim sqlCommand As SqlCommand = Nothing
        Dim strID As String = ""
        Dim strBuilder As StringBuilder
        Dim strChildID As String


        strBuilder = New StringBuilder
        strBuilder.Append("SELECT ChildID FROM ProductChildMaster WHERE  " & strWhere)
        sqlCommand = New SqlCommand(strBuilder.ToString, SQLConnection)
        sqlCommand.CommandTimeout = 0
        sqlCommand.Transaction = mytransaction
        ' Nothing from an empty result compares equal to "" in VB, which sends the code to the
        ' new-ID path.
        strID = sqlCommand.ExecuteScalar

        If strID = "" Then
            ' If not found then create a new ID
            strBuilder = New StringBuilder
            strBuilder.Append("SELECT ISNULL(MAX(ChildID), '') FROM ProductChildMaster WHERE ProductID = @ProductID AND LocationCode = @LocationCode")
            sqlCommand = New SqlCommand(strBuilder.ToString, SQLConnection)
            sqlCommand.CommandTimeout = 0
            sqlCommand.Transaction = mytransaction
            sqlCommand.Parameters.AddWithValue("@ProductID", If(strProductId, ""))
            sqlCommand.Parameters.AddWithValue("@LocationCode", If(strLocationCode, ""))
            strID = sqlCommand.ExecuteScalar

            If strID = "" Then
                Select Case iNoOfChar
                    Case NoOfChar.OneDigit
                        strID = "0"
                    Case NoOfChar.TwoDigit
                        strID = "00"
                    Case NoOfChar.ThreeDigit
                        strID = "000"
                    Case NoOfChar.FourDigit
                        strID = "0000"
                    Case NoOfChar.FiveDigit
                        strID = "00000"
                    Case NoOfChar.SixDigit
                        strID = "000000"
                    Case NoOfChar.SevenDigit
                        strID = "0000000"
                    Case NoOfChar.EightDigit
                        strID = "00000000"
                    Case NoOfChar.NineDigit
                        strID = "000000000"
                    Case NoOfChar.TenDigit
                        strID = "0000000000"
                End Select
            End If
            ' ReturnNewNumber keeps the width of its input, so an existing maximum fixes the width
            ' and iNoOfChar only sets the width of the first ID.
            strChildID = ReturnNewNumber(strID, iBase)
        Else
            strChildID = strID + "Old"
        End If
        Return strChildID

    End Function

    ''' <summary>
    ''' Returns the next ID after MAX(strField) over the whole table. It relies on the text MAX
    ''' being the highest ID, which holds when stored IDs share one width and character set. The
    ''' table and column names are concatenated into the query.
    ''' </summary>
    Public Shared Function GenerateCharID(ByVal SQLConnection As SqlConnection, ByVal strTable As String, ByVal strField As String, ByVal iNoOfChar As NoOfChar, ByVal iBase As Base, ByVal mytransaction As SqlTransaction) As String
        Dim sqlCommand As SqlCommand = Nothing
        Dim strLastNumber As String = ""
        Dim strBuilder As StringBuilder

        strBuilder = New StringBuilder
        strBuilder.Append("SELECT ISNULL(MAX(" + strField + "), '') AS LastNumber FROM " + strTable)
        sqlCommand = New SqlCommand(strBuilder.ToString, SQLConnection)
        sqlCommand.CommandTimeout = 0
        sqlCommand.Transaction = mytransaction
        ' ISNULL turns an empty table's NULL MAX into "", which selects seeding an all-zero string
        ' of the requested width.
        strLastNumber = sqlCommand.ExecuteScalar

        If strLastNumber = "" Then
            Select Case iNoOfChar
                Case NoOfChar.OneDigit
                    strLastNumber = "0"
                Case NoOfChar.TwoDigit
                    strLastNumber = "00"
                Case NoOfChar.ThreeDigit
                    strLastNumber = "000"
                Case NoOfChar.FourDigit
                    strLastNumber = "0000"
                Case NoOfChar.FiveDigit
                    strLastNumber = "00000"
                Case NoOfChar.SixDigit
                    strLastNumber = "000000"
                Case NoOfChar.SevenDigit
                    strLastNumber = "0000000"
                Case NoOfChar.EightDigit
                    strLastNumber = "00000000"
                Case NoOfChar.NineDigit
                    strLastNumber = "000000000"
                Case NoOfChar.TenDigit
                    strLastNumber = "0000000000"
            End Select
        End If
        Return ReturnNewNumber(strLastNumber, iBase)
    End Function

    ''' <summary>
    ''' Increments a digit string in the given base while keeping its width. If the last character
    ''' is already the base's top digit, the prefix is incremented recursively and "0" is appended.
    ''' Otherwise the last character is replaced by the next digit. Example: "0009" in base 10
    ''' becomes "0010", "00ZZ" in base 36 becomes "0100", and "00P" in base 26 becomes "010".
    ''' </summary>
    Public Shared Function ReturnNewNumber(ByVal strLastNumber As String, ByVal ibase As Base) As String
        Dim newValue As String = ""
        Dim i As Integer = 0
        Dim smallBase As String()
        Dim strLeftValue As String = ""

        smallBase = New String() {"0", _
              "1", _
              "2", _
              "3", _
              "4", _
              "5", _
              "6", _
              "7", _
              "8", _
              "9", _
              "A", _
              "B", _
              "C", _
              "D", _
              "E", _
              "F", _
              "G", _
              "H", _
              "I", _
              "J", _
              "K", _
              "L", _
              "M", _
              "N", _
              "O", _
              "P", _
              "Q", _
              "R", _
              "S", _
              "T", _
              "U", _
              "V", _
              "W", _
              "X", _
              "Y", _
              "Z"}
        strLeftValue = strLastNumber 'Value for last number
        strLastNumber = Right(strLastNumber, 1)
        ' The top digit is smallBase(ibase - 1), for example "9" for Ten. Digits are compared as
        ' strings, which orders 0-9 before A-Z.
        If strLastNumber >= smallBase(ibase - 1) Then
            ' A carry out of the leftmost position means every position already holds the top
            ' digit. Example: "ZZ" in base 36 ends up here and throws.
            If strLeftValue.Length <= 1 Then
                Throw New InvalidOperationException("No further ID is available for the configured number of characters.")
            End If
            newValue = ReturnNewNumber(Left(strLeftValue, strLeftValue.Length - 1), ibase) & smallBase(0)
        Else
            ' The scan stops at the last index, so a character that is not in the table leaves i
            ' at 35 and the test below leaves newValue empty.
            While (smallBase(i) <> strLastNumber) And (i < UBound(smallBase))
                i = i + 1
            End While

            If i < UBound(smallBase) Then
                newValue = Left(strLeftValue, strLeftValue.Length - 1) & smallBase(i + 1)
            End If
        End If
        Return newValue
    End Function

End Class

' The key generators and the outbox on a real SqlConnection and SqlTransaction opened on the SQL Server stand-in.
Public Class GeneratorOutboxTests

    ' Runs set-up SQL on the caller's connection and transaction
    Private Shared Sub Run(con As SqlConnection, tr As SqlTransaction, sql As String)
        ' The command must carry tr, because SqlClient refuses a command on a connection that has
        ' a pending local transaction unless the command is given that transaction.
        Using cmd As New SqlCommand(sql, con, tr)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Reads inside the same transaction, so rows written by earlier uncommitted steps are visible.
    ''' </summary>
    Private Shared Function Rows(con As SqlConnection, tr As SqlTransaction, sql As String) As DataTable
        Dim t As New DataTable
        Using cmd As New SqlCommand(sql, con, tr), da As New SqlDataAdapter(cmd)
            da.Fill(t)
        End Using
        Return t
    End Function

    <Fact>
    Public Sub GeneratorsNumberOnFromTheRowsAndARollbackKeepsNothing()
        ' Committed set-up on its own connection, so it survives the rollback. Only voucher IDs
        ' 901 to 904, products XP1 and XP2, and the SaleHeader counter are touched, apart from the
        ' Server table, which is replaced. The counter starts at 41, so the first serial number is
        ' 42.
        TestDb.Exec("DELETE FROM AutoNumber WHERE TableName = N'SaleHeader'; INSERT INTO AutoNumber (TableName, FieldName, LastNumber) VALUES (N'SaleHeader', N'SerialNumber', 41);" &
            " DELETE FROM Server; INSERT INTO Server (LocationID, DatabaseVersion, MLGUID) VALUES (1, 3, N'G1');" &
            " DELETE FROM VoucherMaster WHERE VoucherID BETWEEN 901 AND 904; DELETE FROM FormatMaster WHERE FormatID BETWEEN 901 AND 904;" &
            " INSERT INTO VoucherMaster (VoucherID, Prefix, StartingNumber, NumberSystemID) VALUES (901, N'Y', 100, 901), (902, N'M', 1, 902), (903, N'D', 1, 903), (904, N'C', 1, 904);" &
            " INSERT INTO FormatMaster (FormatID, FormatType) VALUES (901, N'Yearly'), (902, N'Monthly'), (903, N'Daily'), (904, N'Continuous');" &
            " DELETE FROM SaleHeader WHERE VoucherID BETWEEN 901 AND 904;" &
            " INSERT INTO SaleHeader (SerialNumber, VoucherID, VoucherDate, VchNumber, VchIDYMD, CreateLocationID) VALUES" &
            " (1.0001, 901, '2024-05-01', 100, N'', 1), (2.0002, 901, '2024-05-01', 300, N'', 2), (3.0001, 901, '2024-03-31', 250, N'', 1)," &
            " (4.0001, 902, '2024-06-10', 7, N'', 1), (5.0001, 902, '2024-05-31', 9, N'', 1), (6.0001, 903, '2024-06-20 09:30', 3, N'', 1), (7.0001, 903, '2024-06-21', 5, N'', 1), (8.0001, 904, '2023-01-05', 60, N'', 1);" &
            " DELETE FROM ProductChildMaster WHERE ProductID IN (N'XP1', N'XP2');" &
            " INSERT INTO ProductChildMaster (ProductChildID, ProductID, ChildID, LocationCode, Field1) VALUES (N'XP10009L1', N'XP1', N'0009', N'L1', N'red')")
        Using con As New SqlConnection(TestDb.ConnectionString)
            con.Open()
            ' Every generator call gets tr. The counter updates and inserts stay uncommitted, and
            ' the final rollback removes them.
            Dim tr = con.BeginTransaction()
            ' AutoNumber's counter . four-digit location
            Assert.Equal(42.0001, clsXmlUtility.GenerateSerialNumber(con, "SaleHeader", "SerialNumber", 1, tr))
            ' The second call gives 43 because the first call raised the counter within the
            ' transaction. Location 12 fills the four decimal places as .0012.
            Assert.Equal(43.0012, clsXmlUtility.GenerateSerialNumber(con, "SaleHeader", "SerialNumber", 12, tr))
            ' Memo numbers: this location's highest in the year / month / day (or VoucherMaster's starting number) + 1
            Dim memo = Function(v As Integer) clsXmlUtility.GenerateMemoID(con, "SaleHeader", v, "2024-06-20", "2024-06-20", tr, "2024-04-01", "2025-03-31")
            ' Yearly 901: location 1's rows are 100 and 250, but 250 is dated 2024-03-31, before
            ' the year starts, and 300 belongs to location 2, so the result is 100+1=101. Monthly
            ' 902: June has 7 (May's 9 is excluded), so 8. Daily 903: the 09:30 row still counts
            ' as the 20th, so 3+1=4. Continuous 904 takes the 2023 row's 60, so 61.
            Assert.Equal({101, 8, 4}, {memo(901), memo(902), memo(903)})
            ' Any other format type numbers on from every earlier voucher, whatever its date
            Assert.Equal(61, memo(904))
            ' Adding 101 inside the transaction moves the next yearly number to 102, so the
            ' generator reads the current rows on each call.
            Run(con, tr, "INSERT INTO SaleHeader (SerialNumber, VoucherID, VoucherDate, VchNumber, CreateLocationID) VALUES (42.0001, 901, '2024-06-20', 101, 1)")
            Assert.Equal(102, memo(901))
            ' Child IDs: the matching row's ID marked Old, else the product's highest at the location + 1
            Dim child = Function(where As String, product As String) clsXmlUtility.GenerateChildID(con, "ProductChildMaster", "ChildID", where,
                clsXmlUtility.NoOfChar.FourDigit, clsXmlUtility.Base.Ten, product, "L1", tr)
            ' The red row exists, so its ID 0009 is returned with Old appended. Blue matches
            ' nothing, so XP1's highest child at L1, 0009, plus one gives 0010. XP2 has no rows,
            ' so it starts at 0001.
            Assert.Equal({"0009Old", "0010", "0001"}, {child("ProductID = 'XP1' AND Field1 = 'red'", "XP1"), child("Field1 = 'blue'", "XP1"), child("ProductID = 'XP2'", "XP2")})
            ' Character IDs: the column's highest + 1 in the base, from zeros on an empty table
            Dim charID = Function() clsXmlUtility.GenerateCharID(con, "CustomerMaster", "CustomerID", clsXmlUtility.NoOfChar.ThreeDigit, clsXmlUtility.Base.ThirtySix, tr)
            ' The delete is inside the transaction, so the rollback brings the customers back.
            Run(con, tr, "DELETE FROM CustomerMaster")
            Assert.Equal("001", charID())
            Run(con, tr, "INSERT INTO CustomerMaster (CustomerID) VALUES (N'0AZ')")
            ' 0AZ plus one carries in base 36 to 0B0.
            Assert.Equal("0B0", charID())
            tr.Rollback()
        End Using
        ' Two serials were issued, but after the rollback the counter is 41 again and the row with
        ' 101 is gone.
        Assert.Equal(41, TestDb.Query("SELECT LastNumber FROM AutoNumber WHERE TableName = N'SaleHeader'").Rows(0)(0))
        Assert.Equal(0, TestDb.Query("SELECT * FROM SaleHeader WHERE VoucherID = 901 AND VchNumber = 101").Rows.Count)
    End Sub

    <Fact>
    Public Sub SendDataToOutBoxWritesOneRowPerTargetLocation()
        Using con As New SqlConnection(TestDb.ConnectionString)
            con.Open()
            Dim tr = con.BeginTransaction()
            ' All set-up is inside the transaction this time. The outbox counter is 6, so IDs run
            ' from 7. Locations 2, 3 and 5 are active, 4 is not, and 1 is this server.
            ' DataSendChild for send ID 5 lists data kind 2 for location 2 with SyncData 0 and for
            ' location 3 with SyncData 1.
            Run(con, tr, "DELETE FROM AutoNumber WHERE TableName = N'OutboxData'; INSERT INTO AutoNumber (TableName, FieldName, LastNumber) VALUES (N'OutboxData', N'ID', 6);" &
                " DELETE FROM Server; INSERT INTO Server (LocationID, DatabaseVersion, MLGUID) VALUES (1, 3, N'G1'); DELETE FROM OutBoxData;" &
                " DELETE FROM LocationMaster; INSERT INTO LocationMaster (LocationID, IsActive, DataSendID) VALUES (1, 1, 5), (2, 1, 0), (3, 1, 0), (4, 0, 0), (5, 1, 0);" &
                " DELETE FROM DataSendChild; INSERT INTO DataSendChild (DataSendID, DataID, LocationID, SyncData) VALUES (5, 2, 2, 0), (5, 2, 3, 1)")
            ' One Sql root holding an Insert, an Update and a Delete, sent whole on each call.
            Dim x As XElement = Nothing
            clsXmlUtility.AddXmlForInsert(x, "UnitMaster", New List(Of ColumnNameValue) From {New ColumnNameValue("UnitID", "7"), New ColumnNameValue("UnitName", "Box")})
            clsXmlUtility.AddXmlForUpdate(x, "UnitMaster", New List(Of ColumnNameValue) From {New ColumnNameValue("UnitName", "Crate")}, "UnitID = 7", "")
            clsXmlUtility.AddXmlForDelete(x, "UnitMaster", "UnitID = 8")
            ' Every other active location
            clsXmlUtility.SendDataToOutBox(x.ToString, -1, "OutBoxData", "OutBoxXML", "LocationID", tr, con, 1, 1, 0, 0)
            ' Data kind 2: location 2 never gets it, 3 syncs what this location made or changed, 5 only what is for or from it
            clsXmlUtility.SendDataToOutBox(x.ToString, 2, "OutBoxData", "OutBoxXML", "LocationID", tr, con, 1, 1, 5, 0)
            ' The expected rows show that this call adds nothing.
            clsXmlUtility.SendDataToOutBox(x.ToString, 2, "OutBoxData", "OutBoxXML", "LocationID", tr, con, 2, 2, 0, 0) ' made elsewhere, for no one: none
            Dim t = Rows(con, tr, "SELECT ID, LocationID, OutBoxXML FROM OutBoxData ORDER BY ID")
            ' Rows 7 to 9 come from the first call (every active location except 1 and the
            ' inactive 4). Rows 10 and 11 come from the second (3 and 5, not 2). Each ID is the
            ' counter plus one, followed by location 1 as .0001.
            Assert.Equal({"7.0001 2", "8.0001 3", "9.0001 5", "10.0001 3", "11.0001 5"}, t.Rows.Cast(Of DataRow).Select(Function(r) CDec(r(0)).ToString("0.0000") & " " & r(1)))
            ' The stored XML is the change set with Version and GUID attributes matching the
            ' Server row (3, G1). Changing x now cannot touch the rows, which already hold
            ' strings.
            x.Add(New XAttribute("Version", 3), New XAttribute("GUID", "G1"))
            Assert.Equal(x.ToString, t.Rows(0)(2))
            tr.Rollback()
        End Using
    End Sub
End Class

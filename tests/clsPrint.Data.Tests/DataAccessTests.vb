''' <summary>
''' clsDataAccess on the direct path (Printing.DirectServicePath empty: clsDataAccess talks to the SQL Server stand-in itself)
''' and mdlStandard's database helpers. The queries are the print files' own text with test values put in.
''' </summary>
Public Class DataAccessTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so this is read once per test.
    ''' </summary>
    Private ReadOnly con As String = TestDb.ConnectionString

    ''' <summary>The columns named in cols ("a,b") of one result table: a row per entry ("a b"), sorted.</summary>
    Private Shared Function Rows(t As DataTable, cols As String) As String
        ' Uses invariant culture so decimals print with a point (-30.000), and sorts ordinally so
        ' the expected text does not depend on the query's row order. Column names are split on
        ' commas, so a name containing a comma cannot be given.
        Return String.Join("; ", t.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(" ", cols.Split(","c).Select(Function(c) Convert.ToString(r(c), CultureInfo.InvariantCulture)))).OrderBy(Function(s) s, StringComparer.Ordinal))
    End Function

    <Fact>
    Public Sub ExecuteNonQueryWritesAndExecuteDataSetReadsBackEveryTSqlFormThePrintFilesUse()
        ' DirectServicePath is set through the type, not an instance, so each test that needs the
        ' direct path sets it first.
        Printing.DirectServicePath = ""
        ' The old rows are cleared and committed first, so a rerun starts from the same data. The
        ' keys use 338 so that no other rows are touched.
        TestDb.Exec("DELETE FROM SaleHeader WHERE SerialNumber BETWEEN 338 AND 339; DELETE FROM SaleDetail WHERE SerialNumber BETWEEN 338 AND 339; DELETE FROM SalePayment WHERE SerialNumber BETWEEN 338 AND 339;" &
            " DELETE FROM ModeOfPayment WHERE MOPID IN (3381, 3382); DELETE FROM CustomerDetail WHERE CustomerID = 'C338'; DELETE FROM UserMaster WHERE UserID = 338;" &
            " DELETE FROM GroupMaster WHERE GroupID IN (8, 23, 3381, 3382, 3383, 3384); DELETE FROM RestMenuChild WHERE MenuID = 338; DELETE FROM MatrixListMaster WHERE DataID = 3382")
        ' 23 is the total number of rows affected by the nine INSERTs: 4+3+3+2+1+1+6+2+1.
        Assert.Equal(23, clsDataAccess.ExecuteNonQuery(con,
            "INSERT INTO [SaleHeader] ([SerialNumber], [VoucherDate], [VchIDPrefix], [VchIDYMD], [VchNumber], [UserID], [CustomerID], [TableName]) VALUES (338.0001, '2024-03-05 09:15', 'TB', '2403', 17, 338, 'C338', 'T5')," &
            "  (338.0002, '2024-03-05 12:00', '', '', 18, 338, 'C338', 'T6'), (338.0003, '2024-03-04 20:00', '', '', 16, 338, 'C338', 'T2'), (338.0004, '2024-03-01 10:00', '', '', 9, 338, 'C338', 'T1');" &
            " INSERT INTO SaleDetail (SerialNumber, SrlNo, ProductID, Quantity, KOTNumber, CancellationReasonID, IsPrinted) VALUES (338.0001, 1, 'P338', 2, 41, 0, 0), (338.0001, 2, 'Q338', 1.5, 42, 0, 0), (338.0001, 3, 'P338', 1, 40, 0, 1);" &
            " INSERT INTO SalePayment (SerialNumber, MOPID, Amount, ReturnAmount, CardSerial, IsTIP) VALUES (338.0001, 3381, 100, 0, 0, 0), (338.0001, 3382, 50.5, 0, 0, 0), (338.0002, 3381, 30, 10, 0, 0);" &
            " INSERT INTO ModeOfPayment (MOPID, MOPName) VALUES (3381, N'Cash'), (3382, N'Visa [Card]'); INSERT INTO CustomerDetail (CustomerID, CardID, CustomerName) VALUES ('C338', 'CARD338', N'Asha Rao');" &
            " INSERT INTO UserMaster (UserID, UserName, PrintName) VALUES (338, N'asha', N'Asha'); INSERT INTO GroupMaster (GroupID, ParentGroupID) VALUES (8, 0), (23, 0), (3381, 23), (3382, 3381), (3383, 8), (3384, 0);" &
            " INSERT INTO RestMenuChild (MenuID, ProductID, SubMenu) VALUES (338, 'P338', '3,3382'), (338, 'Q338', NULL); INSERT INTO MatrixListMaster (DataID, DataName) VALUES (3382, N'Large')"))

        ' query (from the file named), result table, columns, rows expected
        Dim cases = {
            ({"Printing.CreateCustStatement.vb: [names], ISNULL, CONVERT, string +",
              "SELECT H.VchIDPrefix + (CASE WHEN H.VchIDPrefix <> '' THEN '/' ELSE '' END) + H.VchIDYMD + (CASE WHEN H.VchIDYMD <> '' THEN '/' ELSE '' END) + CONVERT(NVARCHAR,H.VchNumber) + '/' + CONVERT(NVARCHAR,H.SerialNumber) AS ChkVchNumber, " &
              "P.Amount * -1 AS Amount, 'Sale' AS [FormatType], ISNULL(MOP.MOPName, '') AS [MOPName] FROM (SaleHeader AS H INNER JOIN SalePayment AS P ON H.SerialNumber = P.SerialNumber) INNER JOIN [ModeOfPayment] AS MOP ON P.MOPID=MOP.MOPID WHERE H.CustomerID = 'C338'",
              "0", "ChkVchNumber,Amount,FormatType,MOPName", "18/338.0002 -30.000 Sale Cash; TB/2403/17/338.0001 -100.000 Sale Cash; TB/2403/17/338.0001 -50.500 Sale Visa [Card]"}),
            ({"Printing.ServiceTicketAndOrderPrint.vb: TOP",
              "SELECT TOP 3 H.VoucherDate, H.SerialNumber, Cu.CustomerName, Cu.CardID FROM SaleHeader AS H INNER JOIN CustomerDetail AS Cu ON H.CustomerID = Cu.CustomerID WHERE H.CustomerID='C338' AND H.TableName<>'' ORDER BY H.VoucherDate DESC",
              "0", "SerialNumber,CardID", "338.0001 CARD338; 338.0002 CARD338; 338.0003 CARD338"}),
            ({"Printing.VoucherPosPrint.vb: recursive WITH into ## tables, read by the Balance CASE",
              "IF  EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'##Temp') AND type in (N'U')) DROP TABLE ##Temp; IF  EXISTS (SELECT * FROM tempdb..sysObjects WHERE Name = N'##Temp') DROP TABLE Tempdb..##Temp; " &
              "WITH Hier (MainID, ParentID) AS (SELECT DISTINCT GroupID, ParentGroupID FROM GroupMaster WHERE GroupID = 23 UNION ALL SELECT GroupID, ParentGroupID FROM GroupMaster AS G JOIN Hier AS H ON H.MainID = ParentGroupID WHERE GroupID <> 23) SELECT * INTO ##Temp FROM Hier ; " &
              "IF  EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'##Temp2') AND type in (N'U')) DROP TABLE ##Temp2; IF  EXISTS (SELECT * FROM tempdb..sysObjects WHERE Name = N'##Temp2') DROP TABLE Tempdb..##Temp2; " &
              "WITH Hier (MainID, ParentID) AS (SELECT DISTINCT GroupID, ParentGroupID FROM GroupMaster WHERE GroupID = 8 UNION ALL SELECT GroupID, ParentGroupID FROM GroupMaster AS G JOIN Hier AS H ON H.MainID = ParentGroupID WHERE GroupID <> 8) SELECT * INTO ##Temp2 FROM Hier; " &
              "SELECT GroupID, (CASE WHEN GroupID IN (SELECT MainID FROM ##Temp UNION ALL SELECT MainID FROM ##Temp2) THEN 1 ELSE 0 END) AS Balance FROM GroupMaster WHERE GroupID > 3380",
              "0", "GroupID,Balance", "3381 1; 3382 1; 3383 1; 3384 0"}),
            ({"Printing.MOPSummary.vb: PIVOT of MOPSummary",
              "SELECT UserName, ISNULL([Cash], 0) AS [Cash], ISNULL([Visa [Card]]], 0) AS [Visa [Card]]] FROM (SELECT U.UserName, U.UserID, M.MOPName, SUM(P.Amount - P.ReturnAmount) AS MOPAmount FROM (SaleHeader AS H LEFT JOIN UserMaster AS U ON U.UserID = H.UserID) " &
              "INNER JOIN (SalePayment AS P INNER JOIN ModeOfPayment AS M ON M.MOPID = P.MOPID) ON H.SerialNumber = P.SerialNumber WHERE CONVERT(DATETIME, CONVERT(VARCHAR, H.VoucherDate, 111), 102) = CONVERT(DateTime, '2024/03/05', 102) AND H.UserID = 338 AND P.IsTIP = 0 " &
              "GROUP BY U.UserName, U.[UserID], M.MOPName) AS X PIVOT (SUM (MOPAmount) FOR MOPName IN ( [Cash], [Visa [Card]]])) AS Pvt",
              "0", "UserName,Cash,Visa [Card]", "asha 120.000 50.500"}),
            ({"Printing.PrintingQuery.vb: sub-menu split of the KOT query",
              "SELECT RC1.ProductID, ISNULL(SM1.DataName, '') AS [SubMenu] FROM RestMenuChild AS RC1 LEFT JOIN (SELECT MenuID, ProductID, MAX(CONVERT(Int, SubMenu)) AS SubMenuID FROM (SELECT A.MenuID,  A.ProductID, Split.a.value('.', 'VARCHAR(10)') AS SubMenu FROM " &
              "(SELECT MenuID, ProductID, CAST ('<M>' + REPLACE(SubMenu, ',', '</M><M>') + '</M>' AS XML) AS SubMenu FROM RestMenuChild) AS A CROSS APPLY SubMenu.nodes ('/M') AS Split(a)) AS X GROUP BY MenuID, ProductID) AS WS ON WS.MenuID = " &
              "RC1.MenuId ANd WS.ProductID = RC1.ProductID LEFT JOIN MatrixListMaster AS SM1 ON SM1.DataID = WS.SubMenuID WHERE RC1.MenuID = 338",
              "0", "ProductID,SubMenu", "P338 Large; Q338 "}),
            ({"Printing.PrinterCommandsAndKOT.vb: SP_KOTPrinting, unprinted KOTs", "EXEC SP_KOTPrinting 78, 0, 0, 338.0001, 1, 0, ''", "1", "KOTNumber", "41.0000; 42.0000"}),
            ({"Printing.PrinterCommandsAndKOT.vb: SP_KOTPrinting, running table", "EXEC SP_KOTPrinting 78, 0, 0, 338.0001, 1, 0, ''", "2", "RunningTable", "Running Table"}),
            ({"Printing.ShowPreview.vb: sp_TouchPOSBillPrint, bill lines",
              "EXEC sp_TouchPOSBillPrint 'Head', '', 'Tax Invoice', 'Thanks' ,2, 3, 2, 2, 338.0001, 'dd/MM/yyyy', 'HH:mm' , 'srv\', 'S338'", "0", "ProductID,Quantity,DocumentTitle", "P338 1.000 Tax Invoice; P338 2.000 Tax Invoice; Q338 1.500 Tax Invoice"}),
            ({"Printing.ShowPreview.vb: sp_TouchPOSBillPrint, payments",
              "EXEC sp_TouchPOSBillPrint 'Head', '', 'Tax Invoice', 'Thanks' ,2, 3, 2, 2, 338.0001, 'dd/MM/yyyy', 'HH:mm' , 'srv\', 'S338'", "5", "MOPName,Amount", "Cash 100.000; Visa [Card] 50.500"})}
        ' Worked cases: an empty prefix or date part drops its slash (18/338.0002). TOP 3 by date,
        ' newest first, drops 338.0004. Groups below 23 (3381, 3382) and below 8 (3383) give
        ' Balance 1, and 3384 gives 0. Cash for the 5th is 100 plus 30-10, so 120. '3,3382' splits
        ' and its largest number 3382 names Large, while a NULL SubMenu gives ''. KOT 40 is
        ' already printed, so only 41 and 42 remain.
        For Each c In cases
            ' The description is put on both sides so a failure names its query. The third field
            ' picks which result set of a multi-result procedure is checked.
            Assert.Equal(c(0) & ": " & c(4), c(0) & ": " & Rows(clsDataAccess.ExecuteDataSet(con, c(1), 600, False, False).Tables(CInt(c(2))), c(3)))
        Next

        ' A failing statement comes back as the exception clsDataAccess throws, carrying the server's message.
        Dim e1 = Assert.Throws(Of Exception)(Sub() clsDataAccess.ExecuteDataSet(con, "SELECT * FROM NoSuchTable338"))
        ' Assert.Throws matches the exact type, so clsDataAccess raises a plain Exception rather
        ' than the SqlException itself.
        Dim e2 = Assert.Throws(Of Exception)(Sub() clsDataAccess.ExecuteNonQuery(con, "UPDATE SaleHeader SET NoSuchColumn = 1 WHERE SerialNumber = 338.0001"))
        ' The message carries the type name SqlException as well as the server's own text.
        Assert.Contains("SqlException", e1.Message) : Assert.Contains("Invalid object name", e1.Message)
        Assert.Contains("Invalid column name", e2.Message)
    End Sub

    <Fact>
    Public Sub CreateHashAndSqlParametersWorkAsTheirCallersUseThem()
        ' SaveData's user key: the MD5 of UserID & Password & MLGUID, as lower-case hex.
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", clsDataAccess.CreateHash("abc"))
        ' 1 & "pw" & "guid" turns the integer into text, so the hash input is the single string
        ' 1pwguid.
        Assert.Equal("12b2de0e868a1dccfb8628eef565c125", clsDataAccess.CreateHash(1 & "pw" & "guid"))

        ' The insert gives no column list, so the two values fill the table's first two columns in
        ' order.
        TestDb.Exec("DELETE FROM UnitMaster WHERE UnitID IN (3381, 3382); INSERT INTO UnitMaster VALUES (3381, N'Box')")
        ' The name is held as Object, which exercises the overload that takes it that way. The
        ' @Rows result below shows the parameter still bound.
        Dim prm As New List(Of SqlParameter), rowsName As Object = "@Rows"
        clsUtility.AddInputParameter(prm, "@UnitID", 3382)
        clsUtility.AddInputParameter(prm, "@UnitName", "Crate")
        ' The insert succeeds and stores Crate through ISNULL, so the Nothing reached the server
        ' as NULL. SqlClient rejects a parameter whose value is left as Nothing.
        clsUtility.AddInputParameter(prm, "@Note", Nothing)
        ' Four output forms: a name as Object, a name only, a name with a size of 50, and a name
        ' with an SqlDbType.
        clsUtility.AddOutputParameter(prm, rowsName)
        clsUtility.AddOutputParameter(prm, "@Count")
        clsUtility.AddOutputParameter(prm, "@Name", 50)
        clsUtility.AddOutputParameter(prm, "@Max", SqlDbType.Int)
        Using cn As New SqlConnection(con), cmd As New SqlCommand("INSERT INTO UnitMaster (UnitID, UnitName) VALUES (@UnitID, ISNULL(@Note, @UnitName)); SET @Rows = @@ROWCOUNT; " &
                                                                 "SELECT @Count = COUNT(*), @Name = MAX(UnitName), @Max = MAX(UnitID) FROM UnitMaster WHERE UnitID IN (3381, 3382)", cn)
            cn.Open()
            ' The same parameter objects go into the command, so the values the server writes back
            ' can be read through prm.
            cmd.Parameters.AddRange(prm.ToArray())
            cmd.ExecuteNonQuery()
        End Using
        ' Skip(3) drops the three inputs. @Rows is 1 because one row was inserted. @Count is 2
        ' (3381 and 3382). @Name is Crate, the larger of Box and Crate. @Max is 3382.
        Assert.Equal({"1", "2", "Crate", "3382"}, prm.Skip(3).Select(Function(p) Convert.ToString(p.Value, CultureInfo.InvariantCulture)))
    End Sub

    <Fact>
    Public Sub ReturnIDDescAndCheckDatabaseConnectionAskTheServer()
        Printing.DirectServicePath = ""
        ' The doubled quote stores Baker's dozen. The look-ups that follow pass it unescaped, so
        ' they pass only if ReturnIDDesc handles the apostrophe.
        TestDb.Exec("DELETE FROM UnitMaster WHERE UnitID IN (3383, 3384); INSERT INTO UnitMaster VALUES (3383, N'Baker''s dozen')")
        ' The same call works both ways: ID to name here, and name to ID on the next line.
        Assert.Equal("Baker's dozen", ReturnIDDesc(con, "UnitMaster", "UnitName", "UnitID", "3383"))
        Assert.Equal("3383", ReturnIDDesc(con, "UnitMaster", "UnitID", "UnitName", "Baker's dozen"))
        ' An aggregate in the field position counts the one matching row.
        Assert.Equal("1", ReturnIDDesc(con, "UnitMaster", "COUNT(*)", "UnitName", "Baker's dozen"))
        ' No matching row gives an empty string rather than Nothing or an exception.
        Assert.Equal("", ReturnIDDesc(con, "UnitMaster", "UnitName", "UnitID", "3384"))
        ' A column the table lacks is caught by the look-up in SysColumns before any query runs.
        Assert.Equal("", ReturnIDDesc(con, "UnitMaster", "NoSuchField", "UnitID", "3383"))
        ' A table that does not exist also gives an empty string.
        Assert.Equal("", ReturnIDDesc(con, "NoSuchTable", "UnitName", "UnitID", "3383"))

        ' Copies the working connection string, so each failing case changes one setting at a
        ' time.
        Dim b As New SqlConnectionStringBuilder(con)
        Assert.True(CheckDatabaseConnection(con))
        ' Server up but the database missing (no retry of the failed login), then nothing listening on the port.
        b.InitialCatalog = "no_such_database_338" : b.ConnectRetryCount = 0
        Assert.False(CheckDatabaseConnection(b.ConnectionString))
        ' Port 1 with a 2-second timeout keeps the unreachable-server case short.
        b.DataSource = "127.0.0.1,1" : b.ConnectTimeout = 2
        Assert.False(CheckDatabaseConnection(b.ConnectionString))
    End Sub
End Class

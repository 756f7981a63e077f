' Job 21 through the data service stand-in (stubs/DataService), which the test services start.
Public Class DataServiceTests
    Private Shared ReadOnly ConString As String = ConfigurationManager.AppSettings("ConnectionString")
    Private Shared ReadOnly Service As String = ConfigurationManager.AppSettings("DataService")

    Private Shared Function Units(where As String) As DataTable
        Return clsDataAccess.ExecuteDataSet(ConString, "SELECT UnitID, UnitName FROM UnitMaster WHERE " & where & " ORDER BY UnitID").Tables(0)
    End Function

    <Fact>
    Public Sub ExecuteNonQuerySendsTheCompressedSqlToTheService()
        Printing.DirectServicePath = ""
        clsDataAccess.ExecuteNonQuery(ConString, "DELETE FROM UnitMaster WHERE UnitID = 901; INSERT INTO UnitMaster (UnitID, UnitName) VALUES (901, N'Box')")
        Printing.DirectServicePath = Service
        Assert.Equal(1, clsDataAccess.ExecuteNonQuery(ConString, "UPDATE UnitMaster SET UnitName = N'Crème box' WHERE UnitID = 901"))
        Printing.DirectServicePath = ""
        Assert.Equal("Crème box", Units("UnitID = 901").Rows(0)("UnitName"))
    End Sub

    <Fact>
    Public Sub ExecuteDataSetBringsTheRowsBackFromTheService()
        Printing.DirectServicePath = ""
        clsDataAccess.ExecuteNonQuery(ConString, "DELETE FROM UnitMaster WHERE UnitID IN (902, 903); INSERT INTO UnitMaster (UnitID, UnitName) VALUES (902, N'Pallet'), (903, N'Sack')")
        Printing.DirectServicePath = Service
        Dim t = Units("UnitID IN (902, 903)")
        Assert.Equal({"902 Pallet", "903 Sack"}, t.Rows.Cast(Of DataRow)().Select(Function(r) r("UnitID") & " " & r("UnitName")))
        Assert.Equal(GetType(Integer), t.Columns("UnitID").DataType)
    End Sub

    <Fact>
    Public Sub InsertUpdateDeleteAppliesTheChangeSetInOneGo()
        Printing.DirectServicePath = Service
        Printing.ServicePath = Service
        clsDataAccess.ExecuteNonQuery(ConString, "DELETE FROM UnitMaster WHERE UnitID IN (904, 905);" &
            " INSERT INTO UserMaster (UserID, UserName, Password) SELECT 1, N'admin', N'pw' WHERE NOT EXISTS (SELECT 1 FROM UserMaster WHERE UserID = 1);" &
            " INSERT INTO Server (LocationID, DatabaseVersion, MLGUID) SELECT 1, 1, N'guid' WHERE NOT EXISTS (SELECT 1 FROM Server)")
        Dim x As XElement = Nothing
        clsXmlUtility.AddXmlForInsert(x, "UnitMaster", New List(Of ColumnNameValue) From {New ColumnNameValue("UnitID", "904"), New ColumnNameValue("UnitName", "Tray")})
        clsXmlUtility.AddXmlForInsert(x, "UnitMaster", New List(Of ColumnNameValue) From {New ColumnNameValue("UnitID", "905"), New ColumnNameValue("UnitName", "Tub")})
        clsXmlUtility.AddXmlForUpdate(x, "UnitMaster", New List(Of ColumnNameValue) From {New ColumnNameValue("UnitName", "Tray of 6")}, "UnitID = 904", "")
        clsXmlUtility.AddXmlForDelete(x, "UnitMaster", "UnitID = 905")
        Dim output1 As Object = ""
        Assert.True(clsDataAccess.InsertUpdateDelete(x, ConString, output1:=output1))
        Assert.Equal({"904 Tray of 6"}, Units("UnitID IN (904, 905)").Rows.Cast(Of DataRow)().Select(Function(r) r("UnitID") & " " & r("UnitName")))

        ' A failed statement: the service answers False with its message and keeps none of the change set.
        clsXmlUtility.AddXmlForInsert(x, "UnitMaster", New List(Of ColumnNameValue) From {New ColumnNameValue("UnitID", "905"), New ColumnNameValue("UnitName", "Tub")})
        clsXmlUtility.AddXmlForQuery(x, "UPDATE NoSuchTable SET UnitName = 'x'")
        Assert.False(clsDataAccess.InsertUpdateDelete(x, ConString))
        Assert.Equal(0, Units("UnitID = 905").Rows.Count)
        Assert.Null(clsDataAccess.ExecuteDataSet(ConString, "SELECT * FROM NoSuchTable"))
    End Sub
End Class

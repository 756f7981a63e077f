' XMLUtility's example: does a host's part. It opens a connection and a transaction, asks clsXmlUtility for
' a bill's keys, builds a change set and puts it in the outbox for the other locations, then prints the outbox.
Module Program
    Sub Main()
        Using con As New SqlConnection(ConfigurationManager.AppSettings("ConnectionString"))
            con.Open()
            ' The same transaction goes to every key generator and to SendDataToOutBox, so the
            ' generated keys and the outbox rows are committed together.
            Dim tr = con.BeginTransaction()
            Dim serial = clsXmlUtility.GenerateSerialNumber(con, "SaleHeader", "SerialNumber", 1, tr)
            Dim today = Date.Today.ToString("yyyy-MM-dd")
            ' Today's date, in yyyy-MM-dd form, is passed as both date arguments.
            Dim memo = clsXmlUtility.GenerateMemoID(con, "SaleHeader", 1, today, today, tr, "", "")
            Dim child = clsXmlUtility.GenerateChildID(con, "ProductChildMaster", "ChildID", "ProductID = 'TEA' AND Field1 = 'Black'",
                                                      clsXmlUtility.NoOfChar.FourDigit, clsXmlUtility.Base.Ten, "TEA", "HO", tr)
            Dim customer = clsXmlUtility.GenerateCharID(con, "CustomerMaster", "CustomerID", clsXmlUtility.NoOfChar.FiveDigit, clsXmlUtility.Base.ThirtySix, tr)
            Console.WriteLine("Serial number {0}, memo S{1}, child ID {2}, customer ID {3}", serial, memo, child, customer)

            ' The send below calls changes.ToString, so the Add calls are relied on to create this
            ' element and add to it.
            Dim changes As XElement = Nothing
            clsXmlUtility.AddXmlForInsert(changes, "CustomerMaster", New List(Of ColumnNameValue) From {
                New ColumnNameValue("CustomerID", customer), New ColumnNameValue("CustomerName", "Ravi Kumar")})
            clsXmlUtility.AddXmlForInsert(changes, "SaleHeader", New List(Of ColumnNameValue) From {
                New ColumnNameValue("SerialNumber", serial), New ColumnNameValue("VoucherID", 1), New ColumnNameValue("VchNumber", memo),
                New ColumnNameValue("CustomerID", customer), New ColumnNameValue("BillAmount", "145.50")})
            clsXmlUtility.AddXmlForUpdate(changes, "CustomerMaster", New List(Of ColumnNameValue) From {New ColumnNameValue("Mobile", "98450 12345")},
                                          "CustomerID = 'C0009'", "")
            clsXmlUtility.AddXmlForDelete(changes, "SaleHeader", "SerialNumber = 120.0001")
            clsXmlUtility.SendDataToOutBox(changes.ToString, -1, "OutBoxData", "OutBoxXML", "LocationID", tr, con, 1, 1, 0, 0)
            ' The commit comes only after the outbox write. If anything throws earlier, the Using
            ' block disposes the connection and the pending transaction is rolled back.
            tr.Commit()

            Dim xml = ""
            Using cmd As New SqlCommand("SELECT ID, LocationID, OutBoxXML FROM OutBoxData ORDER BY ID", con), dr = cmd.ExecuteReader()
                While dr.Read()
                    ' GetDecimal and GetInt32 throw unless ID is decimal and LocationID is int in
                    ' the table.
                    Console.WriteLine("Outbox {0} for location {1}", dr.GetDecimal(0), dr.GetInt32(1))
                    xml = dr.GetString(2)
                End While
            End Using
            ' Only the last row's XML is printed, because rows are ordered by ID. With no rows, an
            ' empty line is printed.
            Console.WriteLine(xml)
        End Using
    End Sub
End Module

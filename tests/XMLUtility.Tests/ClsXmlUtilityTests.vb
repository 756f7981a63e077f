''' <summary>
''' Checks clsXmlUtility's change-set builders and its ID counter by comparing what they produce
''' against literal expected values. Each builder gets the sql element by reference, starting from
''' Nothing, and appends one Insert, Update, Delete or sql child, so a run of calls builds a single
''' Sql root in call order. Each comparison is between the serialised text of the two trees, so
''' element names, attribute order and casing must match exactly. ReturnNewNumber is checked as a
''' fixed-width counter in bases ten, twenty-six and thirty-six.
''' </summary>
Public Class ClsXmlUtilityTests

    ''' <summary>
    ''' A fresh list for each call, because the builders empty the list they are given, as the
    ''' Assert.Empty checks show.
    ''' </summary>
    Private Shared Function Cols(ParamArray c() As ColumnNameValue) As IList(Of ColumnNameValue)
        Return New List(Of ColumnNameValue)(c)
    End Function

    <Fact>
    Public Sub AddXmlForInsertOverloadsBuildTheChangeSet()
        ' The first AddXmlForInsert creates the Sql root and later calls append to it, so the
        ' order of the calls fixes the order of the children in expected.
        Dim sql As XElement = Nothing
        ' Three forms of column: a plain name and value, a True flag that becomes FKey="Y", and a
        ' third string that becomes the UserData attribute. Insert lower-cases both the table name
        ' and the column names.
        Dim list = Cols(New ColumnNameValue("Name", "Tea"), New ColumnNameValue("BillID", "k1", True), New ColumnNameValue("Qty", "2", "ud"))
        clsXmlUtility.AddXmlForInsert(sql, "Product", list)
        ' The call has emptied the list, so passing it again would add no columns.
        Assert.Empty(list)
        ' With an ID column, a key name and True, the Insert gets IDColumnName, KeyName and
        ' GenID8Remote="Yes".
        clsXmlUtility.AddXmlForInsert(sql, "Bill", "BillID", "BillKey", True, Cols(New ColumnNameValue("BillID", "7")))
        ' With True then False this overload writes GenerateID="Yes" and no GenID8Remote. A column
        ' built from (name, 4, True, 36) is written with no value, carrying Base="36" and
        ' NoOfChar="4".
        clsXmlUtility.AddXmlForInsert(sql, "Item", "ItemID", "", True, False, Cols(New ColumnNameValue("ItemID", 4, True, 36)))
        ' FourDigit and ThirtySix come out on the Insert as NoOfChar="4" Base="36". The voucher
        ' column carries GenerateVchNumber="5", the date in ISO form, VchYMD="true", and the
        ' year's start and end dates.
        clsXmlUtility.AddXmlForInsert(sql, "Code", "CodeID", "K", False, clsXmlUtility.NoOfChar.FourDigit, clsXmlUtility.Base.ThirtySix,
                                      Cols(New ColumnNameValue("VchNumber", True, 5, New Date(2024, 1, 2), "1", "2024-04-01", "2025-03-31")))
        ' The child-ID overload puts GenerateChildID, the where condition, the product and the
        ' location on the Insert. ThreeDigit and Ten come out as 3 and 10 on both the Insert and
        ' the column.
        clsXmlUtility.AddXmlForInsert(sql, "ProductChildMaster", "ChildID", "", True, "ProductID = 1", clsXmlUtility.NoOfChar.ThreeDigit,
                                      clsXmlUtility.Base.Ten, "P1", "L1", Cols(New ColumnNameValue("CodeID", 3, 10)))
        Dim expected =
            <Sql>
                <Insert Table="product"><name>Tea</name><billid FKey="Y">k1</billid><qty UserData="ud">2</qty></Insert>
                <Insert Table="bill" IDColumnName="BillID" KeyName="BillKey" GenID8Remote="Yes"><billid>7</billid></Insert>
                <Insert Table="item" IDColumnName="ItemID" GenerateID="Yes"><itemid Base="36" NoOfChar="4"></itemid></Insert>
                <Insert Table="code" IDColumnName="CodeID" KeyName="K" NoOfChar="4" Base="36">
                    <vchnumber GenerateVchNumber="5" VourcherDate="2024-01-02T00:00:00" VchYMD="true" StartDate="2024-04-01" EndDate="2025-03-31"></vchnumber>
                </Insert>
                <Insert Table="productchildmaster" IDColumnName="ChildID" GenerateChildID="Yes" NoOfChar="3" Base="10" WhereCond="ProductID = 1" ProductID="P1" LocationCode="L1">
                    <codeid Base="10" NoOfChar="3"></codeid>
                </Insert>
            </Sql>
        Assert.Equal(expected.ToString(), sql.ToString())
    End Sub

    <Fact>
    Public Sub AddXmlForUpdateDeleteAndQueryAppendToTheChangeSet()
        Dim sql As XElement = Nothing
        Dim list = Cols(New ColumnNameValue("Rate", "10"))
        ' With an ID column and True, the Update gets IDColumnName and GenID8Remote="Yes". Unlike
        ' Insert, Update keeps the column's casing (Rate), and it writes the condition in CDATA
        ' inside a Where child after the columns.
        clsXmlUtility.AddXmlForUpdate(sql, "Product", list, "ProductID = 1", "ProductID", True)
        Assert.Empty(list)
        ' An empty ID column name leaves out both IDColumnName and GenID8Remote.
        clsXmlUtility.AddXmlForUpdate(sql, "Product", Cols(New ColumnNameValue("Qty", "3")), "ProductID = 2", "")
        clsXmlUtility.AddXmlForDelete(sql, "Bill", "BillID = 'a'")
        ' The raw statement is written as plain text in a lower-case sql element.
        clsXmlUtility.AddXmlForQuery(sql, "UPDATE Server SET LocationID = 1")
        Dim expected =
            <Sql>
                <Update Table="product" IDColumnName="ProductID" GenID8Remote="Yes"><Rate>10</Rate><Where><![CDATA[ProductID = 1]]></Where></Update>
                <Update Table="product"><Qty>3</Qty><Where><![CDATA[ProductID = 2]]></Where></Update>
                <Delete Table="bill"><Where><![CDATA[BillID = 'a']]></Where></Delete>
                <sql>UPDATE Server SET LocationID = 1</sql>
            </Sql>
        Assert.Equal(expected.ToString(), sql.ToString())
    End Sub

    <Fact>
    Public Sub InsertDataIntoXMLNodeAddsColumnsWithTheirPrefixAndSuffix()
        Dim node As New XElement("Insert")
        ' The (name, value, True, "A", "B") form adds FKey="Y", Prefix and Suffix, appended to the
        ' node that is passed in.
        clsXmlUtility.InsertDataIntoXMLNode(node, Cols(New ColumnNameValue("Amt", "5"), New ColumnNameValue("MemoID", "m", True, "A", "B")))
        Assert.Equal(<Insert><amt>5</amt><memoid FKey="Y" Prefix="A" Suffix="B">m</memoid></Insert>.ToString(), node.ToString())
    End Sub

    <Fact>
    Public Sub ReturnNewNumberCountsInItsBaseWithCarry()
        ' Adds one to the last digit and keeps the width, so leading zeros stay.
        Assert.Equal("0042", clsXmlUtility.ReturnNewNumber("0041", clsXmlUtility.Base.Ten))
        ' 0099: the last two digits each roll over to 0 and carry into the next, giving 0100.
        Assert.Equal("0100", clsXmlUtility.ReturnNewNumber("0099", clsXmlUtility.Base.Ten))
        Assert.Equal("00B", clsXmlUtility.ReturnNewNumber("00A", clsXmlUtility.Base.TwentySix))
        ' 00A to 00B and 0PP to 100 show that P is the highest base-26 digit (0 to 9 then A to P).
        ' Both P digits roll over and the carry lands on the leading 0.
        Assert.Equal("100", clsXmlUtility.ReturnNewNumber("0PP", clsXmlUtility.Base.TwentySix))
        Assert.Equal("0Z", clsXmlUtility.ReturnNewNumber("0Y", clsXmlUtility.Base.ThirtySix))
        ' In base 36 Z is the highest digit, so 1ZZ carries twice to 200.
        Assert.Equal("200", clsXmlUtility.ReturnNewNumber("1ZZ", clsXmlUtility.Base.ThirtySix))
        ' Past the highest ID of its width there is none left, rather than a repeat of the first.
        Assert.Throws(Of InvalidOperationException)(Function() clsXmlUtility.ReturnNewNumber("999", clsXmlUtility.Base.Ten))
    End Sub
End Class

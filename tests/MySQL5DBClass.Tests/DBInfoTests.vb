''' <summary>
''' Checks DBInfo's schema reading and SQL building on the FormTest table. AddUpdateQuery turns
''' posted form values into an insert or update string according to each column's type. AddUpdateDB
''' and CountRecord run against the table itself.
''' </summary>
Public Class DBInfoTests
    Inherits FormTableTest
    Private info As New DBInfo

    <Fact>
    Sub GetTableInfoDescribesTheColumns()
        Dim fields As New List(Of String)
        Dim reader = info.GetTableInfo("FormTest", cnn)
        While reader.Read()
            fields.Add(reader("Field") & " " & reader("Type"))
        End While
        reader.Close()
        Assert.Equal({"ID int(11)", "Name varchar(50)", "Note text", "Qty int(11)", "Price decimal(18,2)", "Active tinyint(1)", "Since datetime", "Deleted int(11)"}, fields)
    End Sub

    <Fact>
    Sub AddUpdateQueryBuildsTheInsertWithTheNextKeyAndTheUpdate()
        Dim form As New FormRequest("ID", "0", "Name", "O'Neil \ Co", "Note", "", "Qty", "1,234", "Price", "x", "Active", "on", "Since", "2026-03-05 10:00")
        ' Three rows make the next key 4. The quote is doubled and the backslash escaped, and
        ' empty text becomes NULL. "1,234" loses its separator, "x" in the decimal becomes 0, "on"
        ' becomes 1, and the extra pair adds Deleted=1.
        Assert.Equal("insert into FormTest (ID,Name,Note,Qty,Price,Active,Since,Deleted) values (4,'O''Neil \\ Co',NULL,1234,0,1,'2026-03-05 10:00',1)",
                     info.AddUpdateQuery("FormTest", "ID", form, {"Deleted", "1"}, "Add", cnn))
        ' An update sets only the posted columns and puts the key in the WHERE clause.
        Assert.Equal("update FormTest set Name='Tea',Active=0 where ID=1",
                     info.AddUpdateQuery("FormTest", "ID", New FormRequest("ID", "1", "Name", "Tea", "Active", "0"), {"", ""}, "Update", cnn))
    End Sub

    <Fact>
    Sub CheckboxValuesOnAndTrueStoreOneOnOneConnection()
        For Each value In {"on", "True", "0"}
            ' "on" and "True" both store 1 and "0" stores 0; the new rows take IDs 4 to 6.
            Assert.Equal("Success", db.AddUpdateTable(New FormRequest("ID", "0", "Name", value, "Active", value), {"", ""}, "FormTest", "ID", cnn))
        Next
        Assert.Equal("True,True,False", Col(db.List("SELECT Active FROM FormTest WHERE ID > 3 ORDER BY ID", cnn), "Active"))
    End Sub

    <Fact>
    Sub AddUpdateDBSavesWithoutATransaction()
        Assert.Equal("Success", info.AddUpdateDB(New FormRequest("ID", "0", "Name", "Salt", "Price", "2.50", "Since", "2026-03-05"), {"", ""}, "FormTest", "ID", cnn))
        Assert.Equal("Success", info.AddUpdateDB(New FormRequest("ID", "3", "Name", "Oat Milk"), {"", ""}, "FormTest", "ID", cnn))
        Assert.Equal("Tea,Rice,Oat Milk,Salt", Col(db.List("SELECT Name FROM FormTest ORDER BY ID", cnn), "Name"))
        ' Price and the date-only Since are stored as 2.50 and 2026-03-05.
        Assert.Equal("2.50 2026-03-05", Col(db.List("SELECT CONCAT(Price, ' ', DATE(Since)) AS P FROM FormTest WHERE ID = 4", cnn), "P"))
    End Sub

    <Fact>
    Sub CountRecordCountsAllOrByDeleted()
        db.DeleteItem("FormTest", "ID", 1, cnn)
        ' -1 counts every row, 0 the undeleted rows and 1 the deleted ones.
        Assert.Equal(3, info.CountRecord("FormTest", -1, cnn))
        Assert.Equal(2, info.CountRecord("FormTest", 0, cnn))
        Assert.Equal(1, info.CountRecord("FormTest", 1, cnn))
    End Sub
End Class

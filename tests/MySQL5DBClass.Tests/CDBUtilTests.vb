''' <summary>
''' Exercises CDBUtil's connection and statement helpers on the FormTest table, which FormTableTest
''' recreates with three rows (Tea, Rice, Milk) before each test. The save helpers answer "Success",
''' or on failure the SQL they tried. The tests then read the table back through List to see what
''' was actually stored.
''' </summary>
Public Class CDBUtilTests
    Inherits FormTableTest

    ''' <summary>
    ''' Reports which schema a connection is using, so each overload of EstablishConnection can be
    ''' checked against the configured promise database.
    ''' </summary>
    Private Function Database(c As MySqlConnection) As String
        Return db.List("SELECT DATABASE() AS Db", c).Rows(0)("Db")
    End Function

    <Fact>
    Sub EstablishConnectionOpensTheConfiguredAndNamedConnections()
        Assert.Equal("promise", Database(cnn))
        Assert.Equal("promise", Database(db.EstablishConnection("localhost")))
        Assert.Equal("promise", Database(db.EstablishConnection("127.0.0.1", "promise")))
    End Sub

    <Fact>
    Sub EstablishConnectionWithOwnUserOrTheRemoteString()
        Assert.Equal("promise", Database(db.EstablishConnection("127.0.0.1", "promise", "POSAdmin", "<password>")))
        ' The code's remote string, pointed at this machine.
        Dim remote As New MySqlConnectionStringBuilder(db.ConnectionStringRemote) With {.Server = "127.0.0.1", .Port = 3307, .Database = "promise"}
        ' The remote string keeps its own settings but is aimed at the local server; an empty host
        ' name then makes EstablishConnection open it.
        db.ConnectionStringRemote = remote.ConnectionString
        Assert.Equal("promise", Database(db.EstablishConnection("")))
    End Sub

    <Fact>
    Sub CloseConnectionClosesIt()
        db.CloseConnection(cnn)
        Assert.Equal(ConnectionState.Closed, cnn.State)
    End Sub

    <Fact>
    Sub SqlExecuteReturnsTheRowsAffectedAndKeepsToItsTransaction()
        ' The count is the number of rows matched by the WHERE clause: two for IDs 1 and 2, and
        ' zero for an absent ID.
        Assert.Equal(2, db.sqlExecute("UPDATE FormTest SET Qty=5 WHERE ID < 3", cnn))
        Assert.Equal(0, db.sqlExecute("UPDATE FormTest SET Qty=5 WHERE ID = 99", cnn))
        Dim trans = cnn.BeginTransaction()
        Assert.Equal(1, db.sqlExecute("DELETE FROM FormTest WHERE ID = 1", cnn, trans))
        ' Inside the transaction, ID 1 is already gone. After rollback it is back, and Qty reads
        ' "5,5," because ID 3 was never updated and its null becomes an empty string.
        Assert.Equal("2,3", Col(db.List("SELECT ID FROM FormTest ORDER BY ID", cnn, trans), "ID"))
        trans.Rollback()
        Assert.Equal("5,5,", Col(db.List("SELECT Qty FROM FormTest ORDER BY ID", cnn), "Qty"))
    End Sub

    <Fact>
    Sub SqlRetriveReadsTheRows()
        Dim names As New List(Of String)
        Dim reader = db.sqlRetrive("SELECT Name FROM FormTest ORDER BY Name", cnn)
        While reader.Read()
            names.Add(reader("Name"))
        End While
        ' The reader holds the connection until it is closed, so it is closed before Dispose
        ' closes the connection.
        reader.Close()
        Assert.Equal({"Milk", "Rice", "Tea"}, names)
    End Sub

    <Fact>
    Sub AddUpdateTableAddsOnKeyZeroAndAddUpdatePrinterOnKeyMinusOne()
        ' Key "0" inserts under the next free ID, so Salt becomes 4; any other key updates that
        ' row. AddUpdatePrinter inserts on "-1" instead, so Printer becomes 5.
        Assert.Equal("Success", db.AddUpdateTable(New FormRequest("ID", "0", "Name", "Salt"), {"", ""}, "FormTest", "ID", cnn))
        Assert.Equal("Success", db.AddUpdateTable(New FormRequest("ID", "2", "Name", "Brown Rice"), {"Deleted=0", ""}, "FormTest", "ID", cnn))
        Assert.Equal("Success", db.AddUpdatePrinter(New FormRequest("ID", "-1", "Name", "Printer"), {"", ""}, "FormTest", "ID", cnn))
        Assert.Equal("Success", db.AddUpdatePrinter(New FormRequest("ID", "1", "Name", "Green Tea"), {"", ""}, "FormTest", "ID", cnn))
        Assert.Equal("Green Tea,Brown Rice,Milk,Salt,Printer", Col(db.List("SELECT Name FROM FormTest ORDER BY ID", cnn), "Name"))
    End Sub

    <Fact>
    Sub AFailingSaveReturnsItsSqlAndStoresNothing()
        ' The empty Name becomes NULL, which the NOT NULL column rejects, so the statement comes
        ' back instead of "Success" and the row keeps Tea.
        Assert.Equal("update FormTest set Name=NULL where ID=1", db.AddUpdateTable(New FormRequest("ID", "1", "Name", ""), {"", ""}, "FormTest", "ID", cnn))
        Assert.Equal("Tea", Col(db.List("SELECT Name FROM FormTest WHERE ID=1", cnn), "Name"))
    End Sub

    <Fact>
    Sub DeleteItemSetsDeleted()
        Assert.Equal("Success", db.DeleteItem("FormTest", "ID", 2, cnn))
        Assert.Equal("0,1,0", Col(db.List("SELECT Deleted FROM FormTest ORDER BY ID", cnn), "Deleted"))
        ' A failing delete likewise returns its statement.
        Assert.Equal("UPDATE NoSuchTable SET Deleted=1 WHERE ID=2", db.DeleteItem("NoSuchTable", "ID", 2, cnn))
    End Sub

    <Fact>
    Sub GetDBListJoinsAColumnOrGivesZero()
        Assert.Equal("1,2,3", db.GetDBList("SELECT ID FROM FormTest ORDER BY ID", "ID", cnn))
        ' An empty result gives "0", not an empty string.
        Assert.Equal("0", db.GetDBList("SELECT ID FROM FormTest WHERE ID > 10", "ID", cnn))
    End Sub
End Class

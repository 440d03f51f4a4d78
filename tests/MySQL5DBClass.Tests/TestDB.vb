' The tests share one database: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The caller's web request, as the save jobs read it late-bound: Request.Form(key).
Public Class FormRequest
    Public Form As New Specialized.NameValueCollection

    Sub New(ParamArray pairs() As String)
        For i = 0 To pairs.Length - 1 Step 2
            Form(pairs(i)) = pairs(i + 1)
        Next
    End Sub
End Class

' Each test opens the configured connection, as the callers do, and closes it when done.
Public MustInherit Class DBTest
    Implements IDisposable
    Protected db As New CDBUtil
    Protected cnn As MySqlConnection = db.EstablishConnection()

    ' The values of one column of a table, joined with commas.
    Protected Function Col(dt As DataTable, column As String) As String
        Return String.Join(",", dt.AsEnumerable().Select(Function(r) r(column).ToString()))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        db.CloseConnection(cnn)
    End Sub
End Class

' A table of the tests' own, with a column of each kind that the save jobs handle.
Public MustInherit Class FormTableTest
    Inherits DBTest

    Sub New()
        db.sqlExecute("DROP TABLE IF EXISTS FormTest; CREATE TABLE FormTest (ID int PRIMARY KEY, Name varchar(50) NOT NULL, Note text, Qty int, Price decimal(18,2), Active tinyint(1), Since datetime, Deleted int DEFAULT 0);" &
                      "INSERT INTO FormTest (ID, Name) VALUES (1, 'Tea'), (2, 'Rice'), (3, 'Milk')", cnn)
    End Sub
End Class

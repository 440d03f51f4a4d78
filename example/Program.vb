Imports MySQL5DBClass.GlobalFunctions
Imports MySQL5DBClass.POSControl

' Opens the configured connection (App.config), writes a few rows of its own and prints what two jobs return for them.
Module Program
    Sub Main()
        Dim db As New CDBUtil
        Dim cnn = db.EstablishConnection()
        db.sqlExecute("REPLACE INTO MemberGroup VALUES (901, 'Example Gold', 0);" &
                      "DELETE FROM DocumentType WHERE DocumentTypeID=901; INSERT INTO DocumentType (DocumentTypeID, LangID, ShopID, DocumentTypeName, DocumentTypeHeader) VALUES (901, 1, 1, 'Example', 'EX')", cnn)
        For Each row As Data.DataRow In New CMembers().GetMemberInfo(4, 901, -1, -1, "", cnn).Rows
            Console.WriteLine("Member group: " & row("MemberGroupName"))
        Next
        Console.WriteLine("Next document number: " & New FormatText().DocumentNumber(901, 0, 1, 0, cnn))
        db.CloseConnection(cnn)
    End Sub
End Module

''' <summary>
''' Checks FormatText's document numbering, header and HTML table helpers, and MyDateTime's SQL date
''' literals and display formats. The document numbers come from seeded Document rows dated in the
''' current month, a year back, and a fixed March 2025, so each expected value is traced from those
''' rows.
''' </summary>
Public Class GlobalFunctionsTests
    Inherits DBTest
    Private text As New FormatText
    Private dates As New MyDateTime

    <Fact>
    Sub DocumentNumberNextInTheMonthOrRebuilt()
        db.sqlExecute("DELETE FROM DocumentType; INSERT INTO DocumentType (DocumentTypeID, LangID, ShopID, DocumentTypeName, DocumentTypeHeader) VALUES (20, 1, 2, 'Invoice', 'INV'), (21, 1, 2, 'Credit', 'CN');" &
                      "DELETE FROM Document; INSERT INTO Document VALUES (1, 20, 2, YEAR(NOW()), MONTH(NOW()), 5), (2, 20, 2, YEAR(NOW()), MONTH(NOW()), 7), (3, 20, 3, YEAR(NOW()), MONTH(NOW()), 9)," &
                      "(4, 20, 2, YEAR(NOW()) - 1, MONTH(NOW()), 30), (50, 20, 2, 2025, 3, 12)", cnn)
        Dim month = Now.ToString("MM") & Now.Year
        ' For shop 2, the highest current-month number is 7, so the next is 8. Without a shop, the
        ' highest over all shops (9) applies and last year's 30 is ignored. A type with no
        ' documents starts at 000001.
        Assert.Equal("INV" & month & "/000008", text.DocumentNumber(2, 20, 0, 1, 0, cnn))
        Assert.Equal("INV" & month & "/000010", text.DocumentNumber(20, 0, 1, 0, cnn))
        Assert.Equal("CN" & month & "/000001", text.DocumentNumber(21, 0, 1, 0, cnn))
        ' A final argument of 1 adds 543 to the year in the header.
        Assert.Equal("INV" & Now.ToString("MM") & (Now.Year + 543) & "/000010", text.DocumentNumber(20, 0, 1, 1, cnn))
        ' Given document 50, the number is rebuilt from that row's stored year, month and number
        ' instead of the next free one. For shop 3, which does not own that document, the result
        ' is empty.
        Assert.Equal("INV032025/000012", text.DocumentNumber(2, 20, 50, 1, 0, cnn))
        Assert.Equal("INV032568/000012", text.DocumentNumber(20, 50, 1, 1, cnn))
        Assert.Equal("", text.DocumentNumber(3, 20, 50, 1, 0, cnn))
    End Sub

    <Fact>
    Sub GetReceiptHeaderPadsMonthAndNumber()
        ' The month pads to two digits and the number to six; a longer number is kept whole.
        Assert.Equal("RC032026/000045", text.GetReceiptHeader("RC", 2026, 3, "45"))
        Assert.Equal("RC112026/1234567", text.GetReceiptHeader("RC", 2026, 11, "1234567"))
    End Sub

    <Fact>
    Sub ArrangeTableChecksListedIdsAndPadsTheLastRow()
        Dim dt As New DataTable
        dt.Columns.Add("ID")
        dt.Columns.Add("Name")
        ' An empty table yields an empty string.
        Assert.Equal("", text.ArrangeTable(dt, "ID", "Name", "Shop", ",2,", 2))
        dt.Rows.Add(1, "A")
        dt.Rows.Add(2, "B")
        dt.Rows.Add(3, "C & D")
        Dim cell = Function(id As Integer, check As String, name As String) "<td class=""text"" width=""50%""><input type=""Checkbox"" name=""Shop"" value=""" & id & """ " & check & ">" & name & "</td>"
        ' IDs are matched against the comma-wrapped list, so ",2,3," checks 2 and 3 but not 1.
        ' Names are HTML-encoded, two cells fill each row, and the odd last row gets a blank cell.
        Assert.Equal("<tr>" & cell(1, "", "A") & cell(2, "checked", "B") & "</tr><tr>" & cell(3, "checked", "C &amp; D") & "<td class=""text"" width=""50%"">&nbsp;</td></tr>",
                     text.ArrangeTable(dt, "ID", "Name", "Shop", ",2,3,", 2))
    End Sub

    <Fact>
    Sub SqlDateLiterals()
        ' CurrentDate is an SQL expression for today, and CurrentDateTime lands within five
        ' seconds of the server's NOW().
        Assert.Equal(Today, db.List("SELECT " & dates.CurrentDate() & " AS D", cnn).Rows(0)("D"))
        Assert.InRange(CInt(db.List("SELECT TIMESTAMPDIFF(SECOND, " & dates.CurrentDateTime() & ", NOW()) AS Diff", cnn).Rows(0)("Diff")), 0, 5)
        ' Day, month and year are padded into an ODBC date literal. An impossible or non-numeric
        ' date gives "InvalidDate", and all-blank parts give an empty string.
        Assert.Equal("{ d '2026-03-05' }", dates.FormatDate("5", "3", "2026"))
        Assert.Equal("InvalidDate", dates.FormatDate("31", "2", "2026"))
        Assert.Equal("InvalidDate", dates.FormatDate("x", "3", "2026"))
        Assert.Equal("", dates.FormatDate("", " ", ""))
    End Sub

    <Fact>
    Sub FormatDateTimeDisplayFormats()
        ' Invariant culture fixes the English month names the expected strings use.
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Dim moment As New DateTime(2026, 3, 5, 14, 7, 9)
        Assert.Equal("5 March 2026", dates.FormatDateTime(moment, "DateOnly"))
        Assert.Equal("5 March 2026 14:07:09", dates.FormatDateTime(moment, "DateAndTime"))
        ' "DayYear" gives month and year; an unknown format gives an empty string.
        Assert.Equal("March 2026", dates.FormatDateTime(moment, "DayYear"))
        Assert.Equal("14:07:09", dates.FormatDateTime(moment, "TimeOnly"))
        Assert.Equal("", dates.FormatDateTime(moment, "Other"))
    End Sub
End Class

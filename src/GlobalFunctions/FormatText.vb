Imports System
Imports System.Data
Imports System.Globalization
Imports MySql.Data.MySqlClient

Namespace GlobalFunctions
Public Class FormatText

    ''' <summary>
    ''' objDB runs the raw SQL text built below, and getInfo supplies the document-type row whose
    ''' DocumentTypeHeader column starts every number.
    ''' </summary>
    Private objDB As New MySQL5DBClass.POSControl.CDBUtil
    Private getInfo As New MySQL5DBClass.POSControl.CCategory

    ''' <summary>
    ''' Builds a number laid out as header + two-digit month + year + "/" + six-digit sequence.
    ''' DocumentID 0 predicts the next number for the current month of this shop and type. Any other
    ''' ID reformats the number already stored for that document. YearType 1 adds 543 to the year.
    ''' </summary>
    Public Function DocumentNumber(ByVal ShopID As Integer, ByVal DocumentTypeID As Integer, ByVal DocumentID As Integer, ByVal LangID As Integer, ByVal YearType As Integer, ByVal objCnn As MySqlConnection) As String
        '0:average calendar, 1:Thai year
        Dim FixDocNumber As Integer = 1000001
        ' Invariant culture makes "yyyy" give the Gregorian year even when the thread culture uses
        ' another calendar, so the 543 offset below is applied to the right base.
        Dim SelCurrentCulture As CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        Dim dtDocType As New DataTable
        ' The type row is read before branching and Rows(0) is read in both branches, so an
        ' unknown type or language raises an error rather than returning "".
        dtDocType = getInfo.GetDocumentType(ShopID, DocumentTypeID, LangID, objCnn)

        Dim dtDocID As New DataTable
        Dim ReturnValue As String
        Dim NewYear As Integer
        'New record
        Dim NewMonth As String
        If DocumentID = 0 Then
            'Thai Year
            dtDocID = objDB.List("SELECT MAX(DocumentNumber) AS MaxNumber FROM Document WHERE DocumentTypeID=" & DocumentTypeID.ToString & " AND ShopID=" & ShopID.ToString & " AND DocumentYear=" & System.DateTime.Now.ToString("yyyy", SelCurrentCulture) & " AND DocumentMonth=" & System.DateTime.Now.Month.ToString, objCnn)

            ' With no matching rows MAX gives NULL, so the default 1000001 stays and the sequence
            ' is "000001". With MaxNumber 41: 41 + 1 + 1000000 = 1000042, and Right(...,6) gives
            ' "000042". The extra million only supplies the leading zeros.
            If IsNumeric(dtDocID.Rows(0)("MaxNumber")) Then
                FixDocNumber = dtDocID.Rows(0)("MaxNumber") + 1 + 1000000
            End If

            NewYear = CInt(System.DateTime.Now.ToString("yyyy", SelCurrentCulture))
            If YearType = 1 Then
                NewYear = NewYear + 543
            End If

            If dtDocID.Rows.Count > 0 Then
                ' Example: header "H", month "05", YearType 1 and Gregorian year Y give "H05" &
                ' (Y+543) & "/000042".
                ReturnValue = dtDocType.Rows(0)("DocumentTypeHeader") + System.DateTime.Now.ToString("MM") + NewYear.ToString() + "/" + Right(FixDocNumber.ToString(), 6)
            Else
                ReturnValue = ""
            End If

        Else
            ' An existing document keeps its own number, year and month, so the result does not
            ' depend on the current date.
            dtDocID = objDB.List("SELECT DocumentNumber AS MaxNumber,DocumentYear,DocumentMonth FROM Document WHERE DocumentID=" & DocumentID.ToString & " AND ShopID=" & ShopID.ToString, objCnn)
            If dtDocID.Rows.Count > 0 Then
                If IsNumeric(dtDocID.Rows(0).Item("MaxNumber")) Then
                    ' No +1 here: the stored number itself is shown, padded the same way.
                    FixDocNumber = dtDocID.Rows(0).Item("MaxNumber") + 1000000
                End If
                NewYear = CType(dtDocID.Rows(0).Item("DocumentYear"), Integer)

                ' Pads by hand because the month is read as a plain number: 5 becomes "05", and 11
                ' stays "11".
                If dtDocID.Rows(0).Item("DocumentMonth") < 10 Then
                    NewMonth = "0" & dtDocID.Rows(0).Item("DocumentMonth").ToString
                Else
                    NewMonth = dtDocID.Rows(0).Item("DocumentMonth").ToString
                End If

                If YearType = 1 Then
                    NewYear = NewYear + 543
                End If
                ReturnValue = dtDocType.Rows(0).Item("DocumentTypeHeader") + NewMonth + NewYear.ToString + "/" + Right(FixDocNumber.ToString, 6)
            Else
                ReturnValue = ""
            End If
        End If

        Return ReturnValue
    End Function
    ''' <summary>
    ''' Same steps as the overload above, but the type lookup and both queries have no ShopID
    ''' filter, so the monthly sequence counts documents from every shop together.
    ''' </summary>
    Public Function DocumentNumber(ByVal DocumentTypeID As Integer, ByVal DocumentID As Integer, ByVal LangID As Integer, ByVal YearType As Integer, ByVal objCnn As MySqlConnection) As String
        '0:average calendar, 1:Thai year
        Dim FixDocNumber As Integer = 1000001
        Dim SelCurrentCulture As CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        Dim dtDocType As New DataTable
        dtDocType = getInfo.GetDocumentType(DocumentTypeID, LangID, objCnn)

        Dim dtDocID As New DataTable
        Dim ReturnValue As String
        Dim NewYear As Integer
        'New record
        Dim NewMonth As String
        If DocumentID = 0 Then
            'Thai Year
            dtDocID = objDB.List("SELECT MAX(DocumentNumber) AS MaxNumber FROM Document WHERE DocumentTypeID=" & DocumentTypeID.ToString & " AND DocumentYear=" & System.DateTime.Now.ToString("yyyy", SelCurrentCulture) & " AND DocumentMonth=" & System.DateTime.Now.Month.ToString, objCnn)

            If IsNumeric(dtDocID.Rows(0)("MaxNumber")) Then
                FixDocNumber = dtDocID.Rows(0)("MaxNumber") + 1 + 1000000
            End If

            NewYear = CInt(System.DateTime.Now.ToString("yyyy", SelCurrentCulture))
            If YearType = 1 Then
                NewYear = NewYear + 543
            End If

            If dtDocID.Rows.Count > 0 Then
                ReturnValue = dtDocType.Rows(0)("DocumentTypeHeader") + System.DateTime.Now.ToString("MM") + NewYear.ToString() + "/" + Right(FixDocNumber.ToString(), 6)
            Else
                ReturnValue = ""
            End If

        Else
            dtDocID = objDB.List("SELECT DocumentNumber AS MaxNumber,DocumentYear,DocumentMonth FROM Document WHERE DocumentID=" & DocumentID.ToString, objCnn)
            If dtDocID.Rows.Count > 0 Then
                If IsNumeric(dtDocID.Rows(0).Item("MaxNumber")) Then
                    FixDocNumber = dtDocID.Rows(0).Item("MaxNumber") + 1000000
                End If
                NewYear = CType(dtDocID.Rows(0).Item("DocumentYear"), Integer)

                If dtDocID.Rows(0).Item("DocumentMonth") < 10 Then
                    NewMonth = "0" & dtDocID.Rows(0).Item("DocumentMonth").ToString
                Else
                    NewMonth = dtDocID.Rows(0).Item("DocumentMonth").ToString
                End If

                If YearType = 1 Then
                    NewYear = NewYear + 543
                End If
                ReturnValue = dtDocType.Rows(0).Item("DocumentTypeHeader") + NewMonth + NewYear.ToString + "/" + Right(FixDocNumber.ToString, 6)
            Else
                ReturnValue = ""
            End If
        End If

        Return ReturnValue
    End Function
    ''' <summary>
    ''' Builds the same header/month/year/sequence layout from values the caller supplies. The year
    ''' is used as given, with no calendar offset.
    ''' </summary>
    Public Function GetReceiptHeader(ByVal strHeaderType As String, ByVal intYear As Integer, ByVal intMonth As Integer, ByVal strNumber As String) As String

        Dim strMonth, strTNumber As String

        ' The Integer converts implicitly to text, so a single-digit month has length 1 and gets a
        ' leading zero.
        strMonth = intMonth
        If Len(strMonth) = 1 Then
            strMonth = "0" & intMonth
        End If

        strTNumber = strNumber
        ' Left-pads with zeros until the length is six, so "42" becomes "000042". A number already
        ' six or more characters long passes through unchanged.
        Do While Len(strTNumber) <= 5
            strTNumber = "0" & strTNumber
        Loop

        GetReceiptHeader = strHeaderType & strMonth & intYear & "/" & strTNumber
    End Function

    ''' <summary>
    ''' Returns only &lt;tr&gt;/&lt;td&gt; markup: NumCol checkboxes per row, all sharing the name
    ''' FormName. A box is checked when ",id," occurs in CompareStringList, so that list needs
    ''' commas at both ends, e.g. ",3,7,". An empty table gives "".
    ''' </summary>
    Public Function ArrangeTable(ByVal dtTable As DataTable, ByVal IDKey As String, ByVal NameKey As String, ByVal FormName As String, ByVal CompareStringList As String, ByVal NumCol As Integer) As String
        'iAdjustCol for loop properly
        'iTdPercent for width percentage of td
        Dim i, CountRow, iAdjustCol, iTdPercent As Integer
        Dim TableHtml, CheckSelected As String
        TableHtml = ""

        ' The result is stored in an Integer, so NumCol 3 gives 33. NumCol 0 makes the division
        ' infinite, and the conversion then throws.
        iTdPercent = 100 / NumCol
        If dtTable.Rows.Count > 0 Then
            For i = 0 To dtTable.Rows.Count - 1
                If i Mod NumCol = 0 Then
                    TableHtml = TableHtml & "<tr>"
                End If

                CheckSelected = "," & dtTable.Rows(i)(IDKey).ToString & ","

                If CompareStringList.IndexOf(CheckSelected) <> -1 Then
                    CheckSelected = "checked"
                Else
                    CheckSelected = ""
                End If
                'add <td> end </td>
                TableHtml = TableHtml & "<td class=""text"" width=""" & iTdPercent.ToString & "%"">"
                ' The id and the display text are HTML-encoded before they go into the value
                ' attribute and the cell text.
                TableHtml = TableHtml + (("<input type=""Checkbox"" name=""" & FormName & """ value=""" & System.Net.WebUtility.HtmlEncode(dtTable.Rows(i)(IDKey).ToString) & """ " & CheckSelected & ">") + System.Net.WebUtility.HtmlEncode(dtTable.Rows(i)(NameKey).ToString) + "</td>")

                If i Mod NumCol = (NumCol - 1) Then
                    TableHtml = TableHtml & "</tr>"
                End If
            Next
            'finish loop and can be remain column
            iAdjustCol = NumCol - (i Mod NumCol)
            ' Stepping back to the last index lets the test below mirror the one inside the loop.
            ' With 5 rows, 4 Mod 3 = 1, which is not 2, so the open row is closed here.
            i = i - 1
            If iAdjustCol <> NumCol Then
                For CountRow = 1 To iAdjustCol
                    TableHtml = TableHtml & "<td class=""text"" width=""" & iTdPercent.ToString & "%"">&nbsp;</td>"
                Next
            End If

            If i Mod NumCol <> NumCol - 1 Then
                TableHtml = TableHtml & "</tr>"
            End If

            Return TableHtml
        Else
            Return ""
        End If
    End Function
End Class
End Namespace

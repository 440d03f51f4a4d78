Imports System
Imports System.Collections.Generic
Imports MySQL5DBClass.POSControl
Imports MySql.Data.MySqlClient
Imports MySQL5DBClass.POSControl.CDBUtil

Namespace POSControl
''' <summary>
''' Turns posted form values into MySQL INSERT or UPDATE statements for any table, runs them, and
''' counts table rows, all through one shared CDBUtil helper. AddUpdateDB decides between adding and
''' updating from the key field, AddUpdateQuery builds the full statement, and GenerateSQL supplies
''' its column and value lists. GenerateSQL reads the table's DESCRIBE output to decide which form
''' fields to use and how to quote each one, so only posted fields named like real columns reach the
''' SQL. CountRecord is separate from that path.
''' </summary>
Public Class DBInfo

    ''' <summary>
    ''' Single helper created in the constructor and used for every query and command in this class.
    ''' </summary>
    Dim objDB As CDBUtil

    Sub New()
        objDB = New CDBUtil
    End Sub

    ''' <summary>
    ''' The reader is returned unread, so the caller has to read and close it before the connection
    ''' can run another command.
    ''' </summary>
    Function GetTableInfo(ByVal TableName As String, ByVal objCnn As MySqlConnection) As MySqlDataReader
        Dim rs As MySqlDataReader

        rs = objDB.sqlRetrive("DESCRIBE " & TableName, objCnn)

        Return rs
    End Function

    ''' <summary>
    ''' Returns two strings. For "Add", element 0 is the comma-joined column names and element 1 the
    ''' values in the same order. For any other action, element 0 is "col=value" pairs for a SET
    ''' clause and element 1 is empty. The primary key and columns absent from the form are left
    ''' out.
    ''' </summary>
    Function GenerateSQL(ByVal Request As Object, ByVal PrimaryKey As String, ByVal TableName As String, ByVal Action As String, ByVal objCnn As MySqlConnection)

        Dim rs_TBLInfo As MySqlDataReader
        Dim objTBLArray() As String
        Dim objItemVal As String
        Dim objItemVal_Str As String

        Dim strTmp(1) As String

        Dim TBLField() As String
        Dim TBLValue() As String

        Dim i As Integer

        rs_TBLInfo = objDB.sqlRetrive("DESCRIBE " & TableName, objCnn)

        ' The first pass only counts matching columns so the arrays can be sized. With no matches,
        ' i stays 0, ReDim(-1) gives empty arrays, and the joins return "".
        i = 0
        While rs_TBLInfo.Read()
            If Not Request.Form(rs_TBLInfo.Item("Field")) Is Nothing And rs_TBLInfo.Item("Field") <> PrimaryKey Then
                i = i + 1
            End If
        End While

        rs_TBLInfo.Close()

        ReDim objTBLArray(i - 1)
        ReDim TBLField(i - 1)
        ReDim TBLValue(i - 1)


        rs_TBLInfo = objDB.sqlRetrive("DESCRIBE " & TableName, objCnn)

        i = 0
        While rs_TBLInfo.Read()

            objItemVal_Str = ""

            objItemVal = rs_TBLInfo.Item("Field")

            If Not Request.Form(objItemVal) Is Nothing And rs_TBLInfo.Item("Field") <> PrimaryKey Then

                ' The order of these checks matters: "tinyint(1)" must be tested before the
                ' general "int" test, which would also match it.
                If rs_TBLInfo.Item("Type").IndexOf("datetime") >= 0 Then
                    objItemVal_Str = "'" + Request.Form(objItemVal).Replace("'", "''") + "'"
                    objItemVal_Str = objItemVal_Str.Replace("\", "\\")

                ElseIf rs_TBLInfo.Item("Type").IndexOf("tinyint(1)") >= 0 Then

                    ' Checkbox-style input: "on", "True" or 1 become 1, and anything else becomes
                    ' 0.
                    If Request.Form(objItemVal) = "on" OrElse Request.Form(objItemVal) = "True" OrElse Request.Form(objItemVal) = 1 Then
                        objItemVal_Str = "1"
                    Else
                        objItemVal_Str = "0"
                    End If

                ElseIf rs_TBLInfo.Item("Type").IndexOf("int") >= 0 Or rs_TBLInfo.Item("Type").IndexOf("decimal") >= 0 Then
                    If IsNumeric(Request.Form(objItemVal)) Then
                        ' Thousands separators are stripped, so "1,234.50" becomes 1234.50.
                        ' Non-numeric input falls back to 0.
                        objItemVal_Str = Replace(Request.Form(objItemVal), ",", "")
                    Else
                        objItemVal_Str = 0
                    End If
                ElseIf rs_TBLInfo.Item("Type").IndexOf("varchar") >= 0 Or rs_TBLInfo.Item("Type").IndexOf("text") >= 0 Then
                    ' Single quotes are doubled and then backslashes doubled, so O'Brien becomes
                    ' 'O''Brien'.
                    objItemVal_Str = "'" + Request.Form(objItemVal).Replace("'", "''") + "'"
                    objItemVal_Str = objItemVal_Str.Replace("\", "\\")
                Else
                    objItemVal_Str = "'" + Request.Form(objItemVal).Replace("'", "''") + "'"
                    objItemVal_Str = objItemVal_Str.Replace("\", "\\")
                End If

                ' An empty posted string gives '' after quoting, and that is stored as NULL
                ' instead.
                If Trim(objItemVal_Str) = "" Or Trim(objItemVal_Str) = "''" Then
                    objItemVal_Str = "NULL"
                End If

                objTBLArray(i) = rs_TBLInfo.Item("Field") + "=" + objItemVal_Str
                TBLField(i) = rs_TBLInfo.Item("Field")
                TBLValue(i) = objItemVal_Str
                i = i + 1

            End If

        End While

        rs_TBLInfo.Close()

        If Action = "Add" Then
            strTmp(0) = String.Join(",", TBLField)
            strTmp(1) = String.Join(",", TBLValue)
        Else
            strTmp(0) = String.Join(",", objTBLArray)
            strTmp(1) = ""
        End If

        Return strTmp

    End Function


    Function AddUpdateQuery(ByVal TableName As String, ByVal TableKey As String, ByVal Request As Object, ByVal ExtraSQL() As String, ByVal Action As String, ByVal objCnn As MySqlConnection) As String
        Dim SQLStr As String
        Dim ResultQuery(1) As String

        ResultQuery = GenerateSQL(Request, TableKey, TableName, Action, objCnn)


        Try

            If Action = "Add" Then
                Dim MaxSQL As String
                Dim rs_MaxKey As DataTable
                Dim MaxKeyValue As Integer

                ' The new key is MAX+1. For example, MaxID 41 gives 42. On an empty table MAX
                ' returns a null, IsNumeric is false, and the key starts at 1.
                MaxSQL = "select MAX(" & TableKey & ") AS MaxID from " & TableName

                rs_MaxKey = objDB.List(MaxSQL, objCnn)

                If IsNumeric(rs_MaxKey.Rows(0).Item("MaxID")) Then
                    MaxKeyValue = rs_MaxKey.Rows(0).Item("MaxID") + 1
                Else
                    MaxKeyValue = 1
                End If

                ' ExtraSQL(0) holds extra column names and ExtraSQL(1) their values for an insert.
                ' An update uses only ExtraSQL(0), as extra SET assignments.
                If Trim(ExtraSQL(0)) = "" Then
                    SQLStr = "insert into " & TableName & " (" & TableKey & "," & ResultQuery(0) & ") " & "values (" & MaxKeyValue.ToString() & "," & ResultQuery(1) & ")"
                Else
                    SQLStr = "insert into " & TableName & " (" & TableKey & "," & ResultQuery(0) & "," & ExtraSQL(0) & ") " & "values (" & MaxKeyValue.ToString() & "," & ResultQuery(1) & "," & ExtraSQL(1) & ")"
                End If

            Else

                ' CLng turns the posted key into a whole number, and the invariant culture keeps
                ' its text free of locale separators. Non-numeric text throws here.
                Dim KeyValueStr As String = CLng(Request.Form(TableKey)).ToString(System.Globalization.CultureInfo.InvariantCulture)

                If Trim(ExtraSQL(0)) = "" Then
                    SQLStr = "update " + TableName + " set " + ResultQuery(0) + " where " + TableKey + "=" + KeyValueStr
                Else
                    SQLStr = "update " + TableName + " set " + ResultQuery(0) + "," + ExtraSQL(0) + " where " + TableKey + "=" + KeyValueStr
                End If

            End If

        Catch ex As Exception

            ' Any exception's text comes back in place of the SQL string.
            Return ex.ToString

        End Try

        Return SQLStr

    End Function

    Function AddUpdateDB(ByVal Request As Object, ByVal ExtraSQL() As String, ByVal TableName As String, ByVal TableKey As String, ByVal objCnn As MySqlConnection) As String

        Dim SQLStr As String

        Dim Action As String
        Dim ResultQuery(1) As String


        Action = "Update"
        ' A posted key of 0 marks a new record, and any other value means an update of that key.
        If Request.Form(TableKey) = 0 Then
            Action = "Add"
        End If


        SQLStr = AddUpdateQuery(TableName, TableKey, Request, ExtraSQL, Action, objCnn)

        Try

             objDB.sqlExecute(SQLStr, objCnn)

        Catch ex As Exception

            ' On failure the generated SQL is returned so the caller can see what was attempted.
            ' Otherwise the literal "Success" is returned.
            Return SQLStr

        End Try

        Return "Success"

    End Function

    Function CountRecord(ByVal TableName As String, ByVal Deleted As Integer, ByVal objCnn As MySqlConnection) As Integer

        Dim SQLStr As String
        Dim rs_tbl As DataTable

        ' Passing -1 counts every row. Any other value counts only rows whose Deleted column
        ' equals it.
        If Deleted = -1 Then
            SQLStr = "select count(*) AS totalNum from " & TableName
        Else
            SQLStr = "select count(*) AS totalNum from " & TableName & " where Deleted=" & Deleted.ToString()
        End If

        rs_tbl = objDB.List(SQLStr, objCnn)

        Return rs_tbl.Rows(0).Item("totalNum")


    End Function

End Class
End Namespace

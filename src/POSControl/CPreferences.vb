Imports MySql.Data.MySqlClient
Imports MySQL5DBClass.GlobalFunctions

Namespace POSControl
''' <summary>
''' Reads configuration rows through the CDBUtil instance on the caller's open connection. The three
''' lookups return one Property row by ID, the ProgramPropertyValue rows matching program type,
''' property and key together, and a permission item's name in one language. Each lookup is a single
''' SELECT returning a DataTable, which is empty when nothing matches.
''' </summary>
Public Class CPreferences
    Dim objDB As New CDBUtil
    Dim GlobalFunction As New MyDateTime
    Public Function PropertyInfo(ByVal ID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Dim SqlStr As String = ""
        SqlStr = "SELECT * FROM Property WHERE ID=" & ID.ToString
        Return objDB.List(SqlStr, objCnn)
    End Function
    Public Function PropertyValue(ByVal ProgramTypeID As Integer, ByVal PropertyID As Integer, ByVal KeyID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Dim SqlStr As String
        SqlStr = "select * from ProgramPropertyValue where ProgramTypeID=" & ProgramTypeID.ToString & " AND PropertyID=" & PropertyID.ToString & " AND KeyID=" & KeyID.ToString
        Return objDB.List(SqlStr, objCnn)
    End Function
    Public Function PermissionName(ByVal PermissionItemID As Integer, ByVal LangID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Return objDB.List("SELECT * FROM PermissionItemName where PermissionItemID=" & PermissionItemID.ToString & " AND LangID=" & LangID.ToString, objCnn)
    End Function
End Class
End Namespace

Imports MySql.Data.MySqlClient
Imports MySQL5DBClass.GlobalFunctions


Namespace POSControl

''' <summary>
''' Fetches localized text and names on the caller's open connection, each with a single SELECT
''' returning a DataTable. GetText and GetDefaultText join TextParamCategory, TextParam and
''' TextParamValue to return name/value pairs for one language, ordered by TextParamOrder. GetText
''' takes the category from PageID, while GetDefaultText always reads category 9999999. The other
''' two lookups return the Provinces row for an ID and language and the StaffRole row for an ID.
''' Each lookup yields an empty table when nothing matches.
''' </summary>
Public Class DefaultText
    Dim objDB As New CDBUtil
    Public Function GetText(ByVal PageID As Integer, ByVal LangID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Return objDB.List("select TextParamName,TextParamValue from TextParamCategory a, TextParam b, TextParamValue c where a.TextParamCatID=b.TextParamCatID AND b.TextParamID=c.TextParamID AND a.TextParamCatID = " & PageID.ToString & " AND LangID=" & LangID.ToString & " order by a.TextParamCatID,TextParamOrder", objCnn)
    End Function
    Public Function GetDefaultText(ByVal LangID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Return objDB.List("select TextParamName,TextParamValue from TextParamCategory a, TextParam b, TextParamValue c where a.TextParamCatID=b.TextParamCatID AND b.TextParamID=c.TextParamID AND a.TextParamCatID=9999999 AND LangID=" & LangID.ToString & " order by a.TextParamCatID,TextParamOrder", objCnn)
    End Function
    Public Function GetProvinceName(ByVal ProvinceID As Integer, ByVal LangID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Dim SqlStr As String = ""
        SqlStr = "select * from Provinces where ProvinceID=" & ProvinceID.ToString & " AND LangID=" & LangID.ToString
        Return objDB.List(SqlStr, objCnn)
    End Function
    Public Function GetStaffRoleName(ByVal StaffRoleID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Dim SqlStr As String = ""
        SqlStr = "select * from StaffRole where StaffRoleID=" & StaffRoleID.ToString
        Return objDB.List(SqlStr, objCnn)
    End Function
End Class

End Namespace

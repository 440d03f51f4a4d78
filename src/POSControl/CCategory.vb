Imports MySql.Data.MySqlClient
Imports MySQL5DBClass.GlobalFunctions

Namespace POSControl

''' <summary>
''' Builds SQL SELECT text for catalog lookups and runs each query through the CDBUtil instance
''' objDB on the caller's open MySqlConnection, returning a DataTable. The lookups cover document
''' types, shops and product levels, units, document type groups, and material and product groups
''' and departments. Filters are appended as " AND ..." fragments to a base clause such as "WHERE
''' 0=0", so each optional argument can be added or skipped on its own. Many methods treat zero or a
''' negative sentinel as "no filter" or as a named preset. The caller owns the connection, and the
''' two code-lookup methods rely on it staying open across their temporary-table steps.
''' </summary>
Public Class CCategory
    Dim objDB As New CDBUtil
    Dim getDB As New DBInfo
    Dim DateTimeUtil As New MyDateTime
    ''' <summary>
    ''' Each filter is added only when its argument is positive, so passing 0 for both returns every
    ''' document type row sorted by name.
    ''' </summary>
    Public Function GetDocumentType(ByVal DocumentTypeID As Integer, ByVal LangID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Dim SqlStr As String = ""
        If (DocumentTypeID > 0) And IsNumeric(DocumentTypeID) Then
            SqlStr = SqlStr & " AND DocumentTypeID=" & DocumentTypeID.ToString
        End If
        If (LangID > 0) And IsNumeric(LangID) Then
            SqlStr = SqlStr & " AND LangID=" & LangID.ToString
        End If
        Dim strSQL As String = "SELECT * FROM DocumentType WHERE 0=0 " & SqlStr & " ORDER BY DocumentTypeName"
        Return objDB.List(strSQL, objCnn)
    End Function
    ''' <summary>
    ''' Same as the two-filter overload, with an added ShopID filter; for example (0, 0, 2) returns
    ''' the document types for language 2 across all shops.
    ''' </summary>
    Public Function GetDocumentType(ByVal ShopID As Integer, ByVal DocumentTypeID As Integer, ByVal LangID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Dim SqlStr As String = ""
        If (DocumentTypeID > 0) And IsNumeric(DocumentTypeID) Then
            SqlStr = SqlStr & " AND DocumentTypeID=" & DocumentTypeID.ToString
        End If
        If (LangID > 0) And IsNumeric(LangID) Then
            SqlStr = SqlStr & " AND LangID=" & LangID.ToString
        End If
        If (ShopID > 0) And IsNumeric(ShopID) Then
            SqlStr = SqlStr & " AND ShopID=" & ShopID.ToString
        End If
        Dim strSQL As String = "SELECT * FROM DocumentType WHERE 0=0 " & SqlStr & " ORDER BY DocumentTypeName"
        Return objDB.List(strSQL, objCnn)
    End Function
    Public Function GetProductLevel(ByVal ProductLevelID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Dim strSQL As String
        Dim SqlStr As String = ""
        ' Reads the Property row with ID 1 on every call, and Rows(0) throws if that row is
        ' missing. When MultiBranch is set, the -999 and -9999 presets below are narrowed to rows
        ' with MasterShop=0.
        Dim dtData As DataTable = objDB.List("select * from Property where ID=1", objCnn)
        Dim ChkMaster As Boolean
        ChkMaster = False
        If dtData.Rows(0)("MultiBranch") = 1 Or dtData.Rows(0)("MultiBranch") = True Then
            ChkMaster = True
            SqlStr = SqlStr & " AND MasterShop=0"
        End If

        ' ProductLevelID selects a preset. 0 gives non-deleted levels except ID 1, and -1 gives
        ' every non-deleted level. -2 gives shops above ID 1 with MasterShop>0, -3 gives shops
        ' above ID 1, and -99 gives inventory levels (IsInv=1). -999 and -9999 give shops, with
        ' -9999 also keeping ID 1. Any other value fetches that one level.
        If (ProductLevelID = 0) Or (Not IsNumeric(ProductLevelID)) Then
            strSQL = "SELECT * FROM ProductLevel WHERE Deleted=0 AND ProductLevelID > 1 ORDER BY ProductLevelOrder,ProductLevelName"
        ElseIf ProductLevelID = -1 Then
            strSQL = "SELECT * FROM ProductLevel WHERE Deleted=0 ORDER BY ProductLevelOrder,ProductLevelName"
        ElseIf ProductLevelID = -2 Then
            strSQL = "SELECT * FROM ProductLevel WHERE Deleted=0 AND IsShop=1 AND ProductLevelID > 1 AND MasterShop>0 ORDER BY ProductLevelOrder,ProductLevelName"
        ElseIf ProductLevelID = -3 Then
            strSQL = "SELECT * FROM ProductLevel WHERE Deleted=0 AND IsShop=1 AND ProductLevelID > 1 ORDER BY ProductLevelOrder,ProductLevelName"
        ElseIf ProductLevelID = -99 Then
            strSQL = "SELECT * FROM ProductLevel WHERE Deleted=0 AND IsInv=1 ORDER BY ProductLevelOrder,ProductLevelName"
        ElseIf ProductLevelID = -999 Then
            ' Only the -999 and -9999 presets use SqlStr, so the MultiBranch check affects no
            ' other branch.
            strSQL = "SELECT * FROM ProductLevel WHERE Deleted=0 AND IsShop=1 AND ProductLevelID > 1 " & SqlStr & " ORDER BY ProductLevelOrder,ProductLevelName"
        ElseIf ProductLevelID = -9999 Then
            strSQL = "SELECT * FROM ProductLevel WHERE Deleted=0 AND IsShop=1 " & SqlStr & " ORDER BY ProductLevelOrder,ProductLevelName"
        Else
            strSQL = "SELECT * FROM ProductLevel WHERE Deleted=0 AND ProductLevelID=" & ProductLevelID.ToString & " ORDER BY ProductLevelOrder,ProductLevelName"
        End If
        Return objDB.List(strSQL, objCnn)
    End Function
    Public Function GetAllShopData(ByVal objCnn As MySqlConnection) As DataTable
        Dim SqlStr As String = ""
        ' The UNION prepends a synthetic "-- All Shops --" row with ID 0 and order -1, so it sorts
        ' ahead of every shop whose ProductLevelOrder is above -1 and a list can offer 0 as the
        ' all-shops choice.
        Dim strSQL As String = "SELECT 0 As ProductLevelID,'00' As ProductLevelCode,'-- All Shops --' As ProductLevelName,-1 As ProductLevelOrder UNION (SELECT ProductLevelID,ProductLevelCode,ProductLevelName,ProductLevelOrder FROM ProductLevel WHERE Deleted=0 AND IsShop=1 AND ProductLevelID > 1) ORDER BY ProductLevelOrder,ProductLevelName"
        Return objDB.List(strSQL, objCnn)
    End Function
    ''' <summary>
    ''' LangID is always filtered. Type 0 limits the result to types flagged ShowOnSearch. A
    ''' ComputerID of 0 or more filters on that computer, so a negative value means any computer.
    ''' </summary>
    Public Function GetDocType(ByVal Type As Integer, ByVal ComputerID As Integer, ByVal DocumentTypeID As String, ByVal LangID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Dim SqlStr As String = ""
        If Type = 0 Then
            SqlStr = SqlStr & " AND ShowOnSearch=1"
        End If
        If ComputerID >= 0 Then
            SqlStr = SqlStr & " AND ComputerID=" & ComputerID.ToString
        End If
        ' DocumentTypeID arrives as a string, and AndAlso lets the numeric comparison run only on
        ' numeric text: "" or "abc" add no filter, while "5" adds DocumentTypeID=5.
        If IsNumeric(DocumentTypeID) AndAlso (DocumentTypeID > 0) Then
            SqlStr = SqlStr & " AND DocumentTypeID=" & DocumentTypeID.ToString
        End If
        Dim strSQL As String
        strSQL = "SELECT * FROM DocumentType WHERE LangID=" & LangID.ToString & " " & SqlStr & " Order By DocumentTypeName"
        Return objDB.List(strSQL, objCnn)
    End Function
    Public Function GetCompanyInfo(ByVal CompanyID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Dim strSQL As String
        ' CompanyID 0 returns every company profile sorted by name.
        If (CompanyID = 0) Or (Not IsNumeric(CompanyID)) Then
            strSQL = "SELECT * FROM CompanyProfile ORDER BY CompanyName"
        Else
            strSQL = "SELECT * FROM CompanyProfile WHERE CompanyID=" & CompanyID.ToString & " ORDER BY CompanyName"
        End If
        Return objDB.List(strSQL, objCnn)
    End Function

    Public Function GetUnitSetting(ByVal MaterialID As Integer, ByVal UnitSmallID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        ' Returns the default large-unit setting for one material and small unit by joining the
        ' setting to UnitRatio and UnitLarge. Rows are limited to DocumentTypeID 7 with
        ' IsDefault=1, so an empty table means no such default exists.
        Dim dtData As DataTable = objDB.List("select * from materialdocumenttypeunitsetting a, UnitRatio b, UnitLarge c where a.SelectUnitLargeID=b.UnitLargeID AND b.UnitLargeID=c.UnitLargeID AND a.IsDefault=1 AND a.DocumentTypeID=7 AND a.UnitSmallID=b.UnitSmallID AND b.UnitSmallID=" & UnitSmallID.ToString & " AND a.MaterialID=" & MaterialID.ToString, objCnn)
        Return dtData
    End Function
    Public Function GetUnitInfo(ByVal UnitType As Integer, ByVal UnitID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Dim SqlStr As String = ""
        Dim strSQL As String
        Dim OrderByParam As String
        strSQL = ""
        ' This overload always sorts by small unit, then by ascending ratio.
        OrderByParam = "a.UnitSmallID,a.UnitSmallRatio"

        ' UnitType picks which key UnitID filters: 1 the large unit, 2 the small unit, 3 the
        ' UnitRatio row. Any other value keeps all non-deleted ratios.
        If UnitType = 1 Then
            SqlStr = SqlStr & " AND b.UnitLargeID=" & UnitID.ToString
        ElseIf UnitType = 2 Then
            SqlStr = SqlStr & " AND c.UnitSmallID=" & UnitID.ToString
        ElseIf UnitType = 3 Then
            SqlStr = SqlStr & " AND a.UnitID=" & UnitID.ToString
        End If
        strSQL = "SELECT * FROM UnitRatio a,UnitLarge b,UnitSmall c WHERE a.Deleted=0 AND a.UnitLargeID=b.UnitLargeID AND a.UnitSmallID=c.UnitSmallID" & SqlStr & " ORDER BY " & OrderByParam
        Return objDB.List(strSQL, objCnn)

    End Function
    Public Function GetUnitInfo(ByVal UnitType As Integer, ByVal UnitID As Integer, ByVal OrderByParam As String, ByVal objCnn As MySqlConnection) As DataTable
        Dim SqlStr As String = ""
        Dim strSQL As String
        strSQL = ""
        ' An empty OrderByParam falls back to a descending ratio, unlike the ascending order of
        ' the other overload. A non-empty value is placed after ORDER BY exactly as given.
        If OrderByParam = "" Then
            OrderByParam = "a.UnitSmallID,a.UnitSmallRatio DESC"
        End If
        If UnitType = 1 Then
            SqlStr = SqlStr & " AND b.UnitLargeID=" & UnitID.ToString
        ElseIf UnitType = 2 Then
            SqlStr = SqlStr & " AND c.UnitSmallID=" & UnitID.ToString
        ElseIf UnitType = 3 Then
            SqlStr = SqlStr & " AND a.UnitID=" & UnitID.ToString
        End If
        strSQL = "SELECT * FROM UnitRatio a,UnitLarge b,UnitSmall c WHERE a.Deleted=0 AND a.UnitLargeID=b.UnitLargeID AND a.UnitSmallID=c.UnitSmallID" & SqlStr & " ORDER BY " & OrderByParam
        Return objDB.List(strSQL, objCnn)
    End Function
    Public Function DocumentTypeGroup(ByVal DocumentTypeGroupID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Dim SqlStr As String
        ' When the ID is not positive, SqlStr stays Nothing, which VB concatenation treats as an
        ' empty string, so every group row is returned with no ORDER BY.
        If (DocumentTypeGroupID > 0 And IsNumeric(DocumentTypeGroupID)) Then
            SqlStr = SqlStr & " AND DocumentTypeGroupID=" & DocumentTypeGroupID.ToString
        End If
        Dim strSQL As String = "select * from DocumentTypeGroup where 0=0 " & SqlStr
        Return objDB.List(strSQL, objCnn)
    End Function
    Public Function GetProductLevelAccess(ByVal ProductLevelID As Integer, ByVal StaffRoleID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Dim strSQL As String
        ' Staff role 1 sees every shop or inventory level without a permission join. Other roles
        ' see only levels linked to their role in StaffRoleAccessInventory (for -99) or
        ' StaffAccess. Unlike GetProductLevel, these queries keep ProductLevelID 1.
        If StaffRoleID = 1 Then
            If ProductLevelID = -99 Then
                strSQL = "SELECT * FROM ProductLevel WHERE Deleted=0 AND IsInv=1 AND ProductLevelID >= 1 ORDER BY ProductLevelOrder,ProductLevelName"
            Else
                strSQL = "SELECT * FROM ProductLevel WHERE Deleted=0 AND IsShop=1 AND ProductLevelID >= 1 ORDER BY ProductLevelOrder,ProductLevelName"
            End If
        Else
            If ProductLevelID = -99 Then
                strSQL = "SELECT * FROM ProductLevel a, StaffRoleAccessInventory b WHERE a.ProductLevelID=b.ProductLevelID AND a.Deleted=0 AND a.IsInv=1 AND a.ProductLevelID >= 1 AND b.StaffRoleID=" & StaffRoleID.ToString & " ORDER BY ProductLevelOrder,ProductLevelName"
            Else
                strSQL = "SELECT * FROM ProductLevel a, StaffAccess b WHERE a.ProductLevelID=b.ProductLevelID AND a.Deleted=0 AND a.IsShop=1 AND a.ProductLevelID >= 1 AND b.StaffRoleID=" & StaffRoleID.ToString & " ORDER BY ProductLevelOrder,ProductLevelName"
            End If
        End If
        Return objDB.List(strSQL, objCnn)
    End Function
    Public Function GetMaterialGroup(ByVal MaterialLevelID As Integer, MaterialGroupID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Dim SqlStr As String = ""
        ' The level filter applies to any nonzero ID, negatives included, while the group filter
        ' needs a positive ID.
        If (MaterialLevelID <> 0) And IsNumeric(MaterialLevelID) Then
            SqlStr = SqlStr & " AND a.MaterialLevelID=" & MaterialLevelID.ToString
        End If
        If (MaterialGroupID > 0) And IsNumeric(MaterialGroupID) Then
            SqlStr = SqlStr & " AND b.MaterialGroupID=" & MaterialGroupID.ToString
        End If
        ' Because b.Deleted=0 sits in the WHERE clause, levels without a live group yield no row.
        ' Casting the code to an unsigned integer makes codes such as "9" sort before "10".
        Dim strSQL As String = "SELECT CAST(MaterialGroupCode AS UNSIGNED INTEGER) AS CodeOrder,a.*,b.* FROM MaterialLevel a LEFT OUTER JOIN MaterialGroup b ON a.MaterialLevelID=b.MaterialLevelID WHERE a.Deleted=0 AND b.Deleted=0 " & SqlStr & " ORDER BY CodeOrder,MaterialLevelCode,MaterialGroupCode"
        Return objDB.List(strSQL, objCnn)
    End Function

    Public Function DocumentTypeGroup(ByVal TypeID As Integer, ByVal DocumentTypeGroupID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Dim SqlStr As String = ""
        Dim dtData As DataTable
        Dim strSQL As String
        Dim OrderBySql As String = ""
        If (DocumentTypeGroupID > 0) Then
            SqlStr = SqlStr & " AND DocumentTypeGroupID=" & DocumentTypeGroupID.ToString
        End If
        ' TypeID 1 keeps groups with a positive Ordering and -1 keeps those with a negative
        ' Ordering. Any other value keeps all groups, including those with Ordering 0.
        If TypeID = 1 Then
            SqlStr = SqlStr & " AND Ordering > 0"
        ElseIf TypeID = -1 Then
            SqlStr = SqlStr & " AND Ordering < 0"
        End If
        strSQL = "select * from DocumentTypeGroup where 0=0 " & SqlStr & " order by Ordering"
        dtData = objDB.List(strSQL, objCnn)
        Return dtData
    End Function
    Public Function GetProductGroup(ByVal ProductLevelID As Integer, ByVal ProductGroupID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Dim SqlStr As String = ""
        If (ProductLevelID <> 0) And IsNumeric(ProductLevelID) Then
            SqlStr = SqlStr & " AND a.ProductLevelID=" & ProductLevelID.ToString
        End If
        If (ProductGroupID > 0) And IsNumeric(ProductGroupID) Then
            SqlStr = SqlStr & " AND b.ProductGroupID=" & ProductGroupID.ToString
        End If
        ' Sorting by level name, then the group's own ordering, then the numeric code keeps each
        ' level's groups together.
        Dim strSQL As String = "SELECT CAST(ProductGroupCode AS UNSIGNED INTEGER) AS CodeOrder,a.*,b.* FROM ProductLevel a LEFT OUTER JOIN ProductGroup b ON a.ProductLevelID=b.ProductLevelID WHERE a.Deleted=0 AND b.Deleted=0 " & SqlStr & " ORDER BY ProductLevelName,ProductGroupOrdering,CodeOrder,ProductGroupCode"
        Return objDB.List(strSQL, objCnn)
    End Function
    Public Function GetProductDept(ByVal ProductGroupID As Integer, ByVal ProductDeptID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Dim SqlStr As String = ""
        If (ProductGroupID <> 0) And IsNumeric(ProductGroupID) Then
            SqlStr = SqlStr & " AND b.ProductGroupID=" & ProductGroupID.ToString
        End If
        If ProductDeptID > 0 And IsNumeric(ProductDeptID) Then
            SqlStr = SqlStr & " AND c.ProductDeptID=" & ProductDeptID.ToString
        End If
        ' This is a three-level join, and as with groups, the Deleted checks in the WHERE clause
        ' drop levels or groups that have no live department. The group filter applies to any
        ' nonzero ProductGroupID.
        Dim strSQL As String = "SELECT CAST(ProductDeptCode AS UNSIGNED INTEGER) AS CodeOrder,a.*,b.*,c.* FROM ProductLevel a LEFT OUTER JOIN ProductGroup b ON a.ProductLevelID=b.ProductLevelID LEFT OUTER JOIN ProductDept c ON b.ProductGroupID=c.ProductGroupID WHERE a.Deleted=0 AND b.Deleted=0 AND c.Deleted=0 " & SqlStr & " ORDER BY ProductLevelName,ProductGroupOrdering,ProductDeptOrdering,CodeOrder,ProductDeptCode"
        Return objDB.List(strSQL, objCnn)
    End Function
    Public Function GetProductGroupCode(ByVal ProductLevelID As Integer, ByVal ProductGroupCode As String, ByVal objCnn As MySqlConnection) As DataTable
        Dim SqlStr As String = ""

        If (ProductLevelID <> 0) And IsNumeric(ProductLevelID) Then
            SqlStr = SqlStr & " AND a.ProductLevelID=" & ProductLevelID.ToString
        End If
        If ProductGroupCode <> "0" Then
            ' Backslashes and single quotes are doubled so the code can sit inside a MySQL string
            ' literal.
            SqlStr = SqlStr & " AND b.ProductGroupCode='" & Replace(Replace(ProductGroupCode, "\", "\\"), "'", "''") & "'"
        End If
        Dim dtData, dtSource As DataTable
        Dim i As Integer
        Dim strSQL, TmpStr As String
        ' First collects the distinct group codes that pass the filters, so a code used under
        ' several levels appears once.
        strSQL = "SELECT b.ProductGroupCode,count(*) FROM ProductLevel a LEFT OUTER JOIN ProductGroup b ON a.ProductLevelID=b.ProductLevelID WHERE a.Deleted=0 AND b.Deleted=0 " & SqlStr & " GROUP BY b.ProductGroupCode"
        dtSource = objDB.List(strSQL, objCnn)
        ' The temporary table suffix is the current time's parts joined without padding, so the
        ' name varies between calls. A MySQL temporary table lives only in this connection's
        ' session, so every step below needs the same open objCnn.
        TmpStr = Now.Year.ToString & Now.Month.ToString & Now.Day.ToString & Now.Hour.ToString & Now.Minute.ToString & Now.Second.ToString & Now.Millisecond.ToString
        objDB.sqlExecute("DROP TEMPORARY TABLE IF EXISTS DummyGroup" & TmpStr, objCnn)
        objDB.sqlExecute("create temporary table DummyGroup" & TmpStr & " (ProductGroupCode varchar(50), ProductGroupName varchar(100), Ordering int)", objCnn)
        For i = 0 To dtSource.Rows.Count - 1
            ' For each code, this lookup ignores the level filter and takes the first non-deleted
            ' group with that code by lowest ProductGroupID. That group's name and ordering then
            ' represent the code.
            dtData = objDB.List("select * from ProductGroup where ProductGroupCode='" & Replace(Replace(dtSource.Rows(i)("ProductGroupCode"), "\", "\\"), "'", "''") & "' AND Deleted=0 order by ProductGroupID,ProductGroupOrdering", objCnn)
            If dtData.Rows.Count > 0 Then
                ' ProductGroupOrdering is inserted unquoted into the int Ordering column.
                objDB.sqlExecute("insert into DummyGroup" & TmpStr & " (ProductGroupCode,ProductGroupName,Ordering) values ('" & Replace(Replace(dtData.Rows(0)("ProductGroupCode"), "\", "\\"), "'", "''") & "','" & Replace(Replace(dtData.Rows(0)("ProductGroupName"), "\", "\\"), "'", "''") & "'," & dtData.Rows(0)("ProductGroupOrdering").ToString & ")", objCnn)
            End If
        Next
        ' Reads the merged rows sorted by that ordering, then drops the table so it does not
        ' linger in the session. An empty source gives an empty result that still has the three
        ' columns.
        dtData = objDB.List("select * from DummyGroup" & TmpStr & " order by Ordering", objCnn)
        objDB.sqlExecute("DROP TEMPORARY TABLE IF EXISTS DummyGroup" & TmpStr, objCnn)
        Return dtData
    End Function
    Public Function GetProductDeptCode(ByVal ProductLevelID As Integer, ByVal ProductGroupCode As String, ByVal ProductDeptCode As String, ByVal objCnn As MySqlConnection) As DataTable
        Dim SqlStr As String = ""
        ' Here the level filter needs a positive ID and targets the group's level. Passing "0" for
        ' either code means no filter on that code.
        If ProductLevelID > 0 Then
            SqlStr = SqlStr & " AND b.ProductLevelID=" & ProductLevelID.ToString
        End If
        If ProductGroupCode <> "0" Then
            SqlStr = SqlStr & " AND b.ProductGroupCode='" & Replace(Replace(ProductGroupCode, "\", "\\"), "'", "''") & "'"
        End If
        If ProductDeptCode <> "0" Then
            SqlStr = SqlStr & " AND c.ProductDeptCode='" & Replace(Replace(ProductDeptCode, "\", "\\"), "'", "''") & "'"
        End If
        Dim dtData, dtSource As DataTable

        Dim i As Integer
        Dim strSQL, TmpStr As String
        ' Collects the distinct department codes under the filters, giving one row per code across
        ' all levels and groups.
        strSQL = "SELECT c.ProductDeptCode,count(*) FROM ProductLevel a LEFT OUTER JOIN ProductGroup b ON a.ProductLevelID=b.ProductLevelID LEFT OUTER JOIN ProductDept c ON b.ProductGroupID=c.ProductGroupID WHERE a.Deleted=0 AND b.Deleted=0 AND c.Deleted=0 " & SqlStr & " GROUP BY c.ProductDeptCode"
        dtSource = objDB.List(strSQL, objCnn)
        TmpStr = Now.Year.ToString & Now.Month.ToString & Now.Day.ToString & Now.Hour.ToString & Now.Minute.ToString & Now.Second.ToString & Now.Millisecond.ToString
        objDB.sqlExecute("DROP TEMPORARY TABLE IF EXISTS DummyDept" & TmpStr, objCnn)
        objDB.sqlExecute("create temporary table DummyDept" & TmpStr & " (ProductDeptCode varchar(50), ProductDeptName varchar(100), Ordering int)", objCnn)
        For i = 0 To dtSource.Rows.Count - 1
            ' As in GetProductGroupCode, the first non-deleted department with the code by lowest
            ' ProductDeptID supplies the name and ordering, whatever the group or level filters
            ' were.
            dtData = objDB.List("select * from ProductDept where ProductDeptCode='" & Replace(Replace(dtSource.Rows(i)("ProductDeptCode"), "\", "\\"), "'", "''") & "' AND Deleted=0 order by ProductDeptID,ProductDeptOrdering", objCnn)
            If dtData.Rows.Count > 0 Then
                objDB.sqlExecute("insert into DummyDept" & TmpStr & " (ProductDeptCode,ProductDeptName,Ordering) values ('" & Replace(Replace(dtData.Rows(0)("ProductDeptCode"), "\", "\\"), "'", "''") & "','" & Replace(Replace(dtData.Rows(0)("ProductDeptName"), "\", "\\"), "'", "''") & "'," & dtData.Rows(0)("ProductDeptOrdering").ToString & ")", objCnn)
            End If
        Next
        ' The result columns are ProductDeptCode, ProductDeptName and Ordering, sorted by
        ' Ordering.
        dtData = objDB.List("select * from DummyDept" & TmpStr & " order by Ordering", objCnn)
        objDB.sqlExecute("DROP TEMPORARY TABLE IF EXISTS DummyDept" & TmpStr, objCnn)
        Return dtData
    End Function
End Class

End Namespace

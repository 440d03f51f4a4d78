Imports System
Imports System.Data
Imports MySql.Data.MySqlClient

Namespace POSControl
''' <summary>
''' Member and member-group queries that build SQL text and return DataTables or open readers
''' through CDBUtil.
''' </summary>
Public Class CMembers
    Private objDB As New CDBUtil
    Private DateTimeUtil As New MySQL5DBClass.GlobalFunctions.MyDateTime
    Private DBInfo As New DBInfo
    Dim getProp As New CPreferences

    ''' <summary>
    ''' Type picks the query shape. Each ID filter is added only when the ID is zero or more, so -1
    ''' leaves that column unfiltered. The filters use the aliases a, b and c, so an ID passed with
    ''' a Type whose query lacks that alias makes the SQL fail (c appears only in Types 2 and 3).
    ''' </summary>
    Public Function GetMemberInfo(ByVal Type As Integer, ByVal MemberGroupID As Integer, ByVal MemberID As Integer, ByVal MemberShopID As Integer, ByVal OrderByParam As String, ByVal objCnn As MySqlConnection) As DataTable
        Dim sqlSelectMemberInfo As String
        Dim paramCriteria As String = ""
        ' A select expression, not an ORDER BY: Type 1 adds a numeric CodeOrder column, so a
        ' caller can pass "CodeOrder" as OrderByParam to sort member codes numerically.
        Dim paramOrderBy As String = "CAST(MemberCode AS UNSIGNED INTEGER) AS CodeOrder"

        If Trim(OrderByParam) = "" Then
            OrderByParam = "MemberGroupName"
        End If

        If IsNumeric(MemberGroupID) And MemberGroupID >= 0 Then
            paramCriteria = paramCriteria & " AND b.MemberGroupID=" & MemberGroupID.ToString
        End If

        If IsNumeric(MemberID) And MemberID >= 0 Then
            paramCriteria = paramCriteria & " AND a.MemberID=" & MemberID.ToString
        End If

        If IsNumeric(MemberShopID) And MemberShopID >= 0 Then
            paramCriteria = paramCriteria & " AND c.MemberShopID=" & MemberShopID.ToString
        End If

        ' Putting b.Deleted=0 in WHERE drops members with no matching group despite the outer
        ' join, and MemberGroupID>1 leaves out groups 0 and 1.
        If Type = 1 Then
            'member code, full name
            sqlSelectMemberInfo = "SELECT " & paramOrderBy & ",a.*,b.* FROM Members a LEFT OUTER JOIN MemberGroup b ON a.MemberGroupID=b.MemberGroupID WHERE a.Deleted=0 AND b.Deleted=0 AND b.MemberGroupID>1" & paramCriteria & " ORDER BY " & OrderByParam
        ElseIf Type = 2 Then '3 tables left outer join
            ' The outer joins keep groups that have no property or level rows; Type 3 below is the
            ' inner-join form that drops them.
            sqlSelectMemberInfo = "SELECT * FROM MemberGroup b LEFT OUTER JOIN MemberGroupProp c ON b.MemberGroupID=c.MemberGroupID LEFT OUTER JOIN ProductLevel d ON c.MemberShopID=d.ProductLevelID WHERE b.Deleted=0" & paramCriteria & " ORDER BY " & OrderByParam
        ElseIf Type = 3 Then
            sqlSelectMemberInfo = "SELECT * FROM MemberGroup b, MemberGroupProp c, ProductLevel d WHERE b.MemberGroupID=c.MemberGroupID AND c.MemberShopID=d.ProductLevelID AND b.Deleted=0" & paramCriteria & " ORDER BY " & OrderByParam
        ElseIf Type = 4 Then
            sqlSelectMemberInfo = "SELECT * FROM MemberGroup b WHERE b.Deleted=0 AND MemberGroupID > 1" & paramCriteria & " ORDER BY " & OrderByParam
        ElseIf Type = 5 Then
            sqlSelectMemberInfo = "SELECT * FROM Members a WHERE a.Deleted=0" & paramCriteria & " ORDER BY " & OrderByParam
        Else
            sqlSelectMemberInfo = "SELECT * FROM MemberGroup b WHERE b.Deleted=0" & paramCriteria & " ORDER BY " & OrderByParam
        End If

        Return objDB.List(sqlSelectMemberInfo, objCnn)
    End Function
    ''' <summary>
    ''' MemberIDList is placed verbatim inside IN (...), so it must be a non-empty comma list of
    ''' IDs. The province name is joined only in the given language, and a member with no match
    ''' still appears with a null name.
    ''' </summary>
    Public Function MemberResult(ByVal LangID As Integer, ByVal MemberIDList As String, ByVal objCnn As MySqlConnection) As MySqlDataReader
        Return objDB.sqlRetrive("select m.MemberCode,m.MemberFirstName,m.MemberLastName,m.MemberGender,MemberAddress1,MemberAddress2,MemberCity,ProvinceName,MemberZipCode," & _
                                "MemberTelephone,MemberMobile,MemberEmail,MemberBirthDay,InputDate,MemberExpiration,MemberFax,MemberAdditional,MemberIDNumber,MemberIDIssueDate,MemberIDExpiration,MemberBlood,Activated " & _
                                "from Members m left outer join Provinces p ON m.MemberProvince=p.ProvinceID AND p.LangID=" & LangID.ToString & _
                                " where MemberID IN (" & MemberIDList & ")", objCnn)
    End Function

    ''' <summary>
    ''' "-99" turns off the ID filter and returns every non-deleted member. Rows come sorted by
    ''' member and then field, so a caller can group consecutive rows per member. The option join is
    ''' outer, so fields with no option keep their rows.
    ''' </summary>
    Public Function MemberUDDResult(ByVal MemberIDList As String, ByVal objCnn As MySqlConnection) As MySqlDataReader
        Dim paramCriteria As String = ""
        Dim sqlSelectMemberResult As String

        If MemberIDList <> "-99" Then
            paramCriteria = paramCriteria & " AND m.MemberID IN (" & MemberIDList & ")"
        End If

        sqlSelectMemberResult = "select m.MemberID,m.MemberCode,a.UDDID,a.UDDTypeID,d.UDDTypeName,a.UDDName,b.OptionID,c.OptionName,b.UDVText,b.UDVValue,b.UDVDate " & _
                                "from (members m, userdefinedata a, userdefinevalue b, UDDType d) " & _
                                "LEFT outer join UserDefineOption c ON b.OptionID=c.OptionID AND b.UDDID=c.UDDID " & _
                                "where m.memberid=b.MemberStaffID AND a.MemberOrStaff=b.MemberOrStaff " & _
                                "AND b.MemberOrStaff=1 AND a.UDDID=b.UDDID AND m.Deleted=0 AND a.UDDTypeID=d.UDDTypeID " & paramCriteria & _
                                " order by m.MemberID,a.UDDID "

        Return objDB.sqlRetrive(sqlSelectMemberResult, objCnn)
    End Function

    ''' <summary>
    ''' StartDate and EndDate go into the SQL unquoted, so they must already be SQL literals such as
    ''' the FormatDate output. The range includes the start and excludes the end.
    ''' </summary>
    Public Function MemberSaleReports(ByVal ViewOption As Integer, ByVal StartDate As String, ByVal EndDate As String, ByVal ShopIDList As String, ByVal MemberIDList As String, ByVal objCnn As MySqlConnection) As DataTable
        Dim Wheresql As String = ""
        Dim ShopIDForMemberBilling, DiscountCriteria As String, i As Integer, AdditionalStr As String
        Dim OrderByString, SelectString, GroupByString As String

        SelectString = "m.MemberID,m.MemberCode, CONCAT(m.MemberFirstName, ' ', m.MemberLastName) AS MemberFullName"
        GroupByString = "m.MemberID,m.MemberFirstName,m.MemberLastName"
        OrderByString = " Order By TotalSale DESC" 'default is total sale

        Dim dtPropInfo As DataTable
        Dim objProp As New CPreferences
        dtPropInfo = objProp.PropertyInfo(1, objCnn)
        ' Reads preference row 1. When ImportDataToCopyTable is 1, the shop text is left-padded to
        ' four characters, so "7" becomes "0007". Text already four or more long gets no zeros.
        If dtPropInfo.Rows(0)("ImportDataToCopyTable") = 1 Then 'used shopID
            For i = 1 To 4 - Len(ShopIDList.ToString)
                AdditionalStr = AdditionalStr & "0"
            Next
            ShopIDForMemberBilling = AdditionalStr & ShopIDList.ToString
        Else
            ShopIDForMemberBilling = "" 'reset
        End If

        ' This stays empty and reaches GroupingByReportMember as ExtraQuery.
        DiscountCriteria = "" 'reset
        If Trim(ShopIDList) <> "" Then
            Wheresql = Wheresql & " AND a.ShopID IN (" & ShopIDList & ")"
        End If
        If Trim(MemberIDList) <> "" Then
            Wheresql = Wheresql & " AND a.MemberDiscountID IN (" & MemberIDList & ")"
        End If
        If StartDate <> "" And EndDate <> "" Then
            Wheresql = Wheresql & " AND (a.SaleDate >= " & StartDate & " AND a.SaleDate < " & EndDate & ")"
        End If

        Return GroupingByReportMember(Wheresql, DiscountCriteria, SelectString, GroupByString, OrderByString, objCnn)
    End Function

    ''' <summary>
    ''' The fixed filter keeps receipt lines with DocType 8 and status 2, leaving out ProductSetType
    ''' -1 and -3. AdditionalQuery and ExtraQuery are appended after it, so each must begin with "
    ''' AND". OrderByString follows the GROUP BY list directly and must start with a space.
    ''' </summary>
    Public Function GroupingByReportMember(ByVal AdditionalQuery As String, ByVal ExtraQuery As String, ByVal SelectString As String, ByVal GroupByString As String, ByVal OrderByString As String, ByVal objCnn As MySqlConnection) As DataTable
        Dim sqlQuery As String

        sqlQuery = "SELECT " & SelectString & ",SUM(Amount) As TotalQty,SUM(SalePrice) As TotalSale " & _
                    "FROM DummyTran a, Members m " & _
                    "where a.MemberDiscountID=m.MemberID AND a.ReceiptID > 0 AND a.DocType=8 AND a.ProductSetType NOT IN (-1,-3) AND a.TransactionStatusID=2 " & _
                    AdditionalQuery & ExtraQuery & "  GROUP BY " & _
                    GroupByString & OrderByString

        Return objDB.List(sqlQuery, objCnn)
    End Function

    ''' <summary>
    ''' Options for one user-defined field, sorted by name.
    ''' </summary>
    Public Function UDDOption(ByVal UDDID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Return objDB.List("SELECT * FROM UserDefineOption WHERE UDDID=" & UDDID.ToString & " ORDER BY OptionName", objCnn)
    End Function

    ''' <summary>
    ''' Only fields that the given staff member has set as member-search columns are returned,
    ''' sorted by Ordering.
    ''' </summary>
    Public Function SelUDDForDynamic(ByVal StaffID As Integer, ByVal objCnn As MySqlConnection) As DataTable
        Return objDB.List("SELECT a.* FROM UserDefineData a, MemberSearchColumn b WHERE a.Deleted=0 AND a.UDDID=b.UDDID AND b.StaffID=" & StaffID.ToString & " ORDER BY Ordering", objCnn)
    End Function
End Class
End Namespace

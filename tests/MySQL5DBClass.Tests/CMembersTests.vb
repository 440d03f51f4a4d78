''' <summary>
''' Checks CMembers lookups and reports against a seeded member schema. The seed holds groups (group
''' 4 deleted), group-to-level links, three members (Cat deleted), provinces in two languages, and
''' user-defined fields with text and option values. Table results are compared through Col, and
''' reader results through Rows. Every expected list relies on deleted groups, deleted members and
''' staff-owned values being absent.
''' </summary>
Public Class CMembersTests
    Inherits DBTest
    Private members As New CMembers

    Sub New()
        db.sqlExecute("DELETE FROM MemberGroup; INSERT INTO MemberGroup VALUES (1, 'General', 0), (2, 'Gold', 0), (3, 'Silver', 0), (4, 'Old', 1);" &
                      "DELETE FROM MemberGroupProp; INSERT INTO MemberGroupProp VALUES (2, 2), (3, 4);" &
                      "DELETE FROM ProductLevel; INSERT INTO ProductLevel (ProductLevelID, ProductLevelName, Deleted) VALUES (2, 'Branch A', 0), (4, 'Branch B', 0);" &
                      "DELETE FROM Members; INSERT INTO Members (MemberID, MemberGroupID, MemberCode, MemberFirstName, MemberLastName, MemberProvince, Deleted) VALUES " &
                      "(1, 2, '10', 'Ann', 'Lee', 10, 0), (2, 3, '9', 'Bob', 'Kim', 20, 0), (3, 2, '11', 'Cat', 'Day', 10, 1);" &
                      "DELETE FROM Provinces; INSERT INTO Provinces VALUES (10, 1, 'Bangkok'), (10, 2, 'Krung Thep'), (20, 2, 'Chiang Mai');" &
                      "DELETE FROM UDDType; INSERT INTO UDDType VALUES (1, 'Text'), (2, 'Option');" &
                      "DELETE FROM UserDefineData; INSERT INTO UserDefineData VALUES (1, 1, 'Nickname', 1, 0), (2, 2, 'Size', 1, 0), (3, 1, 'StaffNote', 2, 0);" &
                      "DELETE FROM UserDefineOption; INSERT INTO UserDefineOption VALUES (1, 2, 'Small'), (2, 2, 'Large');" &
                      "DELETE FROM UserDefineValue; INSERT INTO UserDefineValue (UDDID, MemberStaffID, MemberOrStaff, OptionID, UDVText) VALUES " &
                      "(1, 1, 1, 0, 'Annie'), (2, 1, 1, 2, NULL), (1, 2, 1, 0, 'Bobby'), (3, 1, 2, 0, 'Staff'), (1, 3, 1, 0, 'Cathy')", cnn)
    End Sub

    ''' <summary>
    ''' Turns each row into its listed columns joined with colons, then closes the reader so the
    ''' connection can run the next command.
    ''' </summary>
    Private Function Rows(reader As MySqlDataReader, ParamArray columns() As String) As List(Of String)
        Dim result As New List(Of String)
        While reader.Read()
            result.Add(String.Join(":", columns.Select(Function(c) reader(c).ToString())))
        End While
        reader.Close()
        Return result
    End Function

    <Fact>
    Sub GetMemberInfoEveryType()
        ' Type 0 lists the undeleted groups. Type 1 lists the undeleted members, by default Ann
        ' before Bob, but "CodeOrder" sorts codes as numbers, so 9 (Bob) precedes 10 (Ann).
        Assert.Equal("General,Gold,Silver", Col(members.GetMemberInfo(0, -1, -1, -1, "", cnn), "MemberGroupName"))
        Assert.Equal("Ann,Bob", Col(members.GetMemberInfo(1, -1, -1, -1, "", cnn), "MemberFirstName"))
        Assert.Equal("Bob,Ann", Col(members.GetMemberInfo(1, -1, -1, -1, "CodeOrder", cnn), "MemberFirstName"))
        Assert.Equal("General,Gold,Silver", Col(members.GetMemberInfo(2, -1, -1, -1, "", cnn), "MemberGroupName"))
        ' With 4 as the fourth argument, type 2 returns the single linked level, Branch B.
        Assert.Equal("Branch B", Col(members.GetMemberInfo(2, -1, -1, 4, "", cnn), "ProductLevelName"))
        ' Types 3 and 4 keep only the groups with a level link, Gold and Silver.
        Assert.Equal("Gold,Silver", Col(members.GetMemberInfo(3, -1, -1, -1, "", cnn), "MemberGroupName"))
        Assert.Equal("Gold,Silver", Col(members.GetMemberInfo(4, -1, -1, -1, "", cnn), "MemberGroupName"))
        ' Type 5 with 2 as the third argument picks member 2, Bob.
        Assert.Equal("Bob", Col(members.GetMemberInfo(5, -1, 2, -1, "MemberCode", cnn), "MemberFirstName"))
    End Sub

    <Fact>
    Sub MemberResultJoinsTheProvinceInTheLanguage()
        ' Bob's province 20 has a name only in language 2, so in language 1 his ProvinceName is
        ' empty while Ann gets Bangkok.
        Assert.Equal({"10:Bangkok", "9:"}, Rows(members.MemberResult(1, "1,2", cnn), "MemberCode", "ProvinceName"))
    End Sub

    <Fact>
    Sub MemberUDDResultForAllOrListedMembers()
        ' "-99" asks for all members, yet Cathy's value, on deleted member 3, is absent, as is the
        ' StaffNote row whose owner flag is 2. The option value shows OptionName Large with an
        ' empty UDVText.
        Assert.Equal({"1:Nickname:Annie:", "1:Size::Large", "2:Nickname:Bobby:"}, Rows(members.MemberUDDResult("-99", cnn), "MemberID", "UDDName", "UDVText", "OptionName"))
        Assert.Equal({"2:Nickname:Bobby:"}, Rows(members.MemberUDDResult("2", cnn), "MemberID", "UDDName", "UDVText", "OptionName"))
    End Sub

    <Fact>
    Sub MemberSaleReportsTotalsCompletedSalesByMember()
        ' Rows 1 and 3 give Ann 100 + 50 = 150 with quantity 3, and row 2 gives Bob 300. Row 4 (-1
        ' in the fifth column), row 5 (1 in the sixth), row 0, row 6 (3 in the second column) and
        ' row 7 (dated after the end) add nothing.
        db.sqlExecute("DELETE FROM Property; INSERT INTO Property VALUES (1, 0, 1);" &
                      "DELETE FROM DummyTran; INSERT INTO DummyTran VALUES (1, 2, 1, 8, 0, 2, '2026-01-10', 2, 100), (2, 2, 2, 8, 0, 2, '2026-01-11', 1, 300), (3, 2, 1, 8, 0, 2, '2026-01-12', 1, 50)," &
                      "(4, 2, 1, 8, -1, 2, '2026-01-12', 1, 1), (5, 2, 1, 8, 0, 1, '2026-01-12', 1, 1), (0, 2, 1, 8, 0, 2, '2026-01-12', 1, 1), (6, 3, 1, 8, 0, 2, '2026-01-12', 1, 1), (7, 2, 1, 8, 0, 2, '2026-02-05', 1, 1)", cnn)
        ' The dates are passed as ODBC literals of the kind FormatDate builds.
        Dim report = members.MemberSaleReports(0, "{ d '2026-01-01' }", "{ d '2026-02-01' }", "2", "", cnn)
        ' Bob's total of 300 is listed before Ann's 150.
        Assert.Equal("Bob Kim,Ann Lee", Col(report, "MemberFullName"))
        Assert.Equal("300.0000,150.0000", Col(report, "TotalSale"))
        Assert.Equal("1.0000,3.0000", Col(report, "TotalQty"))
        ' With no dates and an empty fourth filter, the fifth argument "1" narrows the report to
        ' Ann Lee alone.
        Assert.Equal("Ann Lee", Col(members.MemberSaleReports(0, "", "", "", "1", cnn), "MemberFullName"))
    End Sub

    <Fact>
    Sub UserDefinedOptionsAndSearchColumns()
        db.sqlExecute("DELETE FROM MemberSearchColumn; INSERT INTO MemberSearchColumn VALUES (5, 2, 1), (5, 1, 2), (6, 3, 1)", cnn)
        ' Options come back Large before Small, not in ID order.
        Assert.Equal("Large,Small", Col(members.UDDOption(2, cnn), "OptionName"))
        ' Search columns follow their third column, so UDD 2 (Size) precedes UDD 1 (Nickname).
        Assert.Equal("Size,Nickname", Col(members.SelUDDForDynamic(5, cnn), "UDDName"))
    End Sub
End Class

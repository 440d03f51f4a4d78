''' <summary>
''' Checks small lookups in CPreferences and DefaultText. Each is run against rows seeded in the
''' test and read back through one column.
''' </summary>
Public Class PreferencesTextTests
    Inherits DBTest

    <Fact>
    Sub PropertyInfoValueAndPermissionName()
        db.sqlExecute("DELETE FROM Property; INSERT INTO Property VALUES (1, 1, 0);" &
                      "DELETE FROM ProgramPropertyValue; INSERT INTO ProgramPropertyValue VALUES (1, 2, 3, 'Yes'), (1, 2, 4, 'No');" &
                      "DELETE FROM PermissionItemName; INSERT INTO PermissionItemName VALUES (4, 1, 'Sales'), (4, 2, 'Khai')", cnn)
        Dim preferences As New CPreferences
        ' PropertyValue picks its row by the third key, and PermissionName returns the name in the
        ' requested language.
        Assert.Equal("1", Col(preferences.PropertyInfo(1, cnn), "MultiBranch"))
        Assert.Equal("Yes", Col(preferences.PropertyValue(1, 2, 3, cnn), "PropertyValue"))
        Assert.Equal("Khai", Col(preferences.PermissionName(4, 2, cnn), "PermissionItemName"))
    End Sub

    <Fact>
    Sub TextsProvinceAndStaffRoleNames()
        db.sqlExecute("DELETE FROM TextParamCategory; INSERT INTO TextParamCategory VALUES (5), (9999999);" &
                      "DELETE FROM TextParam; INSERT INTO TextParam VALUES (1, 5, 'Title', 2), (2, 5, 'Save', 1), (3, 9999999, 'OK', 1);" &
                      "DELETE FROM TextParamValue; INSERT INTO TextParamValue VALUES (1, 1, 'Report'), (1, 2, 'Rai-ngan'), (2, 1, 'Save it'), (3, 1, 'Okay');" &
                      "DELETE FROM Provinces; INSERT INTO Provinces VALUES (10, 1, 'Bangkok'), (10, 2, 'Krung Thep');" &
                      "DELETE FROM StaffRole; INSERT INTO StaffRole VALUES (1, 'Admin'), (2, 'Cashier')", cnn)
        Dim text As New DefaultText
        ' GetText returns category 5 in language 1, ordered by the parameters' last column, so
        ' Save (1) precedes Title (2). GetDefaultText returns the parameter filed under category
        ' 9999999.
        Assert.Equal("Save it,Report", Col(text.GetText(5, 1, cnn), "TextParamValue"))
        Assert.Equal("OK", Col(text.GetDefaultText(1, cnn), "TextParamName"))
        ' Province and role names are looked up by ID, the province in the requested language.
        Assert.Equal("Krung Thep", Col(text.GetProvinceName(10, 2, cnn), "ProvinceName"))
        Assert.Equal("Cashier", Col(text.GetStaffRoleName(2, cnn), "StaffRoleName"))
    End Sub
End Class

''' <summary>
''' Checks the CCategory lookups against small seeded tables. Each test writes rows through the
''' shared connection, calls one lookup or overload, and compares one column of the returned
''' DataTable, joined with commas by Col. The constructor runs before every test and seeds Property,
''' ProductLevel, ProductGroup and ProductDept; tests that need other tables clear and refill them
''' first. Each expected string fixes both which rows come back and their order, so it depends on
''' the seed rows staying exactly as written.
''' </summary>
Public Class CCategoryTests
    Inherits DBTest
    Private category As New CCategory

    ''' <summary>
    ''' The ProductLevel rows cover each flag mix that the modes below tell apart: row 3 is not a
    ''' shop, row 2 is the only MasterShop and the only shop that is not an inventory, and row 5 is
    ''' deleted.
    ''' </summary>
    Sub New()
        db.sqlExecute("DELETE FROM Property; INSERT INTO Property (ID, MultiBranch, ImportDataToCopyTable) VALUES (1, 1, 0);" &
                      "DELETE FROM ProductLevel; INSERT INTO ProductLevel (ProductLevelID, ProductLevelCode, ProductLevelName, ProductLevelOrder, IsShop, IsInv, MasterShop, Deleted) VALUES " &
                      "(1, '01', 'Head Office', 1, 1, 1, 0, 0), (2, '02', 'Branch A', 2, 1, 0, 1, 0), (3, '03', 'Warehouse', 3, 0, 1, 0, 0), (4, '04', 'Branch B', 4, 1, 1, 0, 0), (5, '05', 'Closed', 5, 1, 1, 0, 1);" &
                      "DELETE FROM ProductGroup; INSERT INTO ProductGroup VALUES (1, 2, 'A1', 'Drinks', 2, 0), (2, 2, 'A2', 'Food', 1, 0), (3, 4, 'A1', 'Drinks B', 3, 0), (4, 2, 'A3', 'Gone', 4, 1);" &
                      "DELETE FROM ProductDept; INSERT INTO ProductDept VALUES (1, 1, 'D1', 'Tea', 2, 0), (2, 2, 'D2', 'Rice', 1, 0), (3, 3, 'D1', 'Tea B', 3, 0)", cnn)
    End Sub

    <Fact>
    Sub DocumentTypesByIdLanguageShopAndSearch()
        db.sqlExecute("DELETE FROM DocumentType; INSERT INTO DocumentType (DocumentTypeID, LangID, ShopID, ComputerID, DocumentTypeName, DocumentTypeHeader, ShowOnSearch) VALUES " &
                      "(7, 1, 2, 0, 'Receive', 'RC', 1), (7, 2, 2, 0, 'Rap', 'RP', 1), (8, 1, 3, 1, 'Adjust', 'AD', 0), (9, 1, 2, 1, 'Count', 'CT', 1)", cnn)
        ' Language 1 with no ID gives every language-1 type sorted by name, whatever its shop or
        ' ShowOnSearch. ID 7 with language 2 picks the single translated row, Rap.
        Assert.Equal("Adjust,Count,Receive", Col(category.GetDocumentType(0, 1, cnn), "DocumentTypeName"))
        Assert.Equal("Rap", Col(category.GetDocumentType(7, 2, cnn), "DocumentTypeName"))
        ' With a leading 2, the three-argument overload narrows the result to ShopID 2, so type 8,
        ' which belongs to shop 3, drops out.
        Assert.Equal("Count,Receive", Col(category.GetDocumentType(2, 0, 1, cnn), "DocumentTypeName"))
        ' Type 8 also has ShowOnSearch 0 and is absent here, yet asking for "8" by ID on the next
        ' line still returns it.
        Assert.Equal("Count,Receive", Col(category.GetDocType(0, -1, "0", 1, cnn), "DocumentTypeName"))
        Assert.Equal("Adjust", Col(category.GetDocType(1, 1, "8", 1, cnn), "DocumentTypeName"))
    End Sub

    <Fact>
    Sub GetProductLevelEveryMode()
        ' Traced against the seed: 0 gives every undeleted level except 1, and -1 gives every
        ' undeleted level. -99 gives the IsInv ones (1,3,4), -2 the MasterShop one, and -3 the
        ' shops other than 1. -9999 gives shops that are also inventories (1,4), and -999 the same
        ' without 1. A positive value picks that ID, but 5 gives nothing because that row is
        ' deleted.
        Dim expected As New Dictionary(Of Integer, String) From {{0, "2,3,4"}, {-1, "1,2,3,4"}, {-2, "2"}, {-3, "2,4"}, {-99, "1,3,4"}, {-999, "4"}, {-9999, "1,4"}, {3, "3"}, {5, ""}}
        For Each mode In expected
            Assert.Equal(mode.Value, Col(category.GetProductLevel(mode.Key, cnn), "ProductLevelID"))
        Next
    End Sub

    <Fact>
    Sub GetProductLevelWithoutMultiBranchKeepsTheBranches()
        db.sqlExecute("UPDATE Property SET MultiBranch=0", cnn)
        ' With MultiBranch 0, mode -999 returns 2 and 4 instead of only 4, so the Property row
        ' changes the result, not just the level flags.
        Assert.Equal("2,4", Col(category.GetProductLevel(-999, cnn), "ProductLevelID"))
    End Sub

    <Fact>
    Sub GetAllShopDataPutsAllShopsBeforeTheShops()
        Dim shops = category.GetAllShopData(cnn)
        ' The first row is a synthetic ID 0 named "-- All Shops --", followed by the same shops
        ' that mode -3 returns.
        Assert.Equal("-- All Shops --", CStr(shops.Rows(0)("ProductLevelName")))
        Assert.Equal("0,2,4", Col(shops, "ProductLevelID"))
    End Sub

    <Fact>
    Sub GetProductLevelAccessByRole()
        db.sqlExecute("DELETE FROM StaffAccess; INSERT INTO StaffAccess VALUES (2, 2), (2, 3), (3, 4);" &
                      "DELETE FROM StaffRoleAccessInventory; INSERT INTO StaffRoleAccessInventory VALUES (2, 3), (2, 2)", cnn)
        ' Role 1 has no rows in either access table, yet it gets every shop (1,2,4) or, with -99,
        ' every inventory (1,3,4). Role 2 is cut to its listed levels that also fit the mode: 3
        ' drops from its shop list because it is not a shop, and 2 drops from its inventory list
        ' because it is not an inventory.
        Assert.Equal("1,2,4", Col(category.GetProductLevelAccess(0, 1, cnn), "ProductLevelID"))
        Assert.Equal("1,3,4", Col(category.GetProductLevelAccess(-99, 1, cnn), "ProductLevelID"))
        Assert.Equal("2", Col(category.GetProductLevelAccess(0, 2, cnn), "ProductLevelID"))
        Assert.Equal("3", Col(category.GetProductLevelAccess(-99, 2, cnn), "ProductLevelID"))
    End Sub

    <Fact>
    Sub GetCompanyInfoAllOrOne()
        db.sqlExecute("DELETE FROM CompanyProfile; INSERT INTO CompanyProfile VALUES (1, 'Zeta Foods'), (2, 'Alpha Mart')", cnn)
        ' With 0, every company comes back sorted by name, so Alpha Mart precedes ID 1.
        Assert.Equal("Alpha Mart,Zeta Foods", Col(category.GetCompanyInfo(0, cnn), "CompanyName"))
        Assert.Equal("Zeta Foods", Col(category.GetCompanyInfo(1, cnn), "CompanyName"))
    End Sub

    <Fact>
    Sub UnitSettingAndUnits()
        db.sqlExecute("DELETE FROM UnitLarge; INSERT INTO UnitLarge VALUES (1, 'Box'), (2, 'Pack');" &
                      "DELETE FROM UnitSmall; INSERT INTO UnitSmall VALUES (1, 'Piece');" &
                      "DELETE FROM UnitRatio; INSERT INTO UnitRatio VALUES (1, 1, 1, 12, 0), (2, 2, 1, 6, 0), (3, 1, 1, 3, 1);" &
                      "DELETE FROM MaterialDocumentTypeUnitSetting; INSERT INTO MaterialDocumentTypeUnitSetting VALUES (100, 7, 1, 2, 1), (100, 7, 1, 1, 0)", cnn)
        Assert.Equal("Pack", Col(category.GetUnitSetting(100, 1, cnn), "UnitLargeName"))
        ' The ratio row whose last column is 1 never appears. The three-argument overload lists
        ' Pack (ratio 6) before Box (ratio 12), while an empty fourth argument puts Box first.
        Assert.Equal("Pack,Box", Col(category.GetUnitInfo(0, 0, cnn), "UnitLargeName"))
        Assert.Equal("Box,Pack", Col(category.GetUnitInfo(0, 0, "", cnn), "UnitLargeName"))
        Assert.Equal("Box", Col(category.GetUnitInfo(1, 1, cnn), "UnitLargeName"))
        Assert.Equal("Pack", Col(category.GetUnitInfo(3, 2, "b.UnitLargeName", cnn), "UnitLargeName"))
    End Sub

    <Fact>
    Sub DocumentTypeGroupsByIdAndSign()
        db.sqlExecute("DELETE FROM DocumentTypeGroup; INSERT INTO DocumentTypeGroup VALUES (1, 'Stock', 2), (2, 'Sale', 1), (3, 'Void', -1)", cnn)
        ' ID 0 returns every group in ID order; a non-zero ID returns just that group.
        Assert.Equal("Stock,Sale,Void", Col(category.DocumentTypeGroup(0, cnn), "DocumentTypeGroupName"))
        Assert.Equal("Sale", Col(category.DocumentTypeGroup(2, cnn), "DocumentTypeGroupName"))
        ' The two-argument overload selects by the sign of the third column: 1 keeps the positive
        ' groups Sale and Stock, and -1 keeps Void.
        Assert.Equal("Sale,Stock", Col(category.DocumentTypeGroup(1, 0, cnn), "DocumentTypeGroupName"))
        Assert.Equal("Void", Col(category.DocumentTypeGroup(-1, 0, cnn), "DocumentTypeGroupName"))
    End Sub

    <Fact>
    Sub GetMaterialGroupOrdersByNumericCode()
        db.sqlExecute("DELETE FROM MaterialLevel; INSERT INTO MaterialLevel VALUES (1, 'M1', 0), (2, 'M2', 0);" &
                      "DELETE FROM MaterialGroup; INSERT INTO MaterialGroup VALUES (1, 1, '10', 'Meat', 0), (2, 1, '9', 'Veg', 0), (3, 1, '11', 'Old', 1), (4, 2, '1', 'Oil', 0)", cnn)
        ' Codes sort as numbers (1, 9, 10), whereas a text sort would give 1, 10, 9 (Oil, Meat,
        ' Veg). The deleted Old group is left out.
        Assert.Equal("Oil,Veg,Meat", Col(category.GetMaterialGroup(0, 0, cnn), "MaterialGroupName"))
        Assert.Equal("Veg,Meat", Col(category.GetMaterialGroup(1, 0, cnn), "MaterialGroupName"))
    End Sub

    <Fact>
    Sub ProductGroupsAndDepartments()
        ' Groups follow their order column (1, 2, 3) across levels and skip the deleted Gone.
        ' Level 2 with ID 1 leaves only Drinks.
        Assert.Equal("Food,Drinks,Drinks B", Col(category.GetProductGroup(0, 0, cnn), "ProductGroupName"))
        Assert.Equal("Drinks", Col(category.GetProductGroup(2, 1, cnn), "ProductGroupName"))
        ' Departments likewise follow their order column, and a first argument of 1 leaves only
        ' Tea.
        Assert.Equal("Rice,Tea,Tea B", Col(category.GetProductDept(0, 0, cnn), "ProductDeptName"))
        Assert.Equal("Tea", Col(category.GetProductDept(1, 0, cnn), "ProductDeptName"))
    End Sub

    <Fact>
    Sub DistinctGroupAndDeptCodesDropTheirScratchTable()
        ' Code A1 is shared by Drinks and Drinks B, and the result keeps one row per code. D1
        ' likewise collapses Tea and Tea B.
        Assert.Equal("Food,Drinks", Col(category.GetProductGroupCode(0, "0", cnn), "ProductGroupName"))
        Assert.Equal("Food", Col(category.GetProductGroupCode(2, "A2", cnn), "ProductGroupName"))
        Assert.Equal("Rice,Tea", Col(category.GetProductDeptCode(0, "0", "0", cnn), "ProductDeptName"))
        Assert.Equal("Tea", Col(category.GetProductDeptCode(2, "A1", "D1", cnn), "ProductDeptName"))
        ' No table whose name starts with dummygroup or dummydept may remain in the promise schema
        ' after these lookups.
        Assert.Equal(0, db.List("SHOW TABLES WHERE Tables_in_promise REGEXP '^dummy(group|dept)'", cnn).Rows.Count)
    End Sub
End Class

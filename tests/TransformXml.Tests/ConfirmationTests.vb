''' <summary>
''' Checks the confirmation shell: a renamed root, a version attribute on it, a value looked up from
''' the branch table, and empty nodes left out.
''' </summary>
Public Class ConfirmationTests

    <Fact>
    Public Sub BuildsNestedConfirmationWithRootVersionBranchAndNoEmptyNodes()
        ' Deleting before inserting lets the test run again without leaving a duplicate branch
        ' 9001 row.
        Execute("DELETE FROM branch WHERE branch_code = @p0", 9001)
        Execute("INSERT INTO branch (branch_code, branch_name) VALUES (@p0, @p1)", 9001, "Test Branch")
        Dim source = "<root><confirmation><branch><branch_code>9001</branch_code></branch><stock_no>123</stock_no><claim_number /></confirmation></root>"

        ' RootNode renames the root to VendorConfirmation and the version row becomes an attribute
        ' of that root; the empty claim_number leaves no ClaimNumber element behind.
        Dim result = Confirm("T_CONFIRM", source,
                             "RootNode", "VendorConfirmation",
                             "Assignment/StockNumber", "stock_no",
                             "version", "1.0",
                             "Assignment/Branch/Name", "DS*,branch_name",
                             "Assignment/ClaimNumber", "claim_number")

        Assert.Equal("<?xml version=""1.0"" encoding=""UTF-8""?><VendorConfirmation version=""1.0""><Assignment><StockNumber>123</StockNumber><Branch><Name>Test Branch</Name></Branch></Assignment></VendorConfirmation>", result)
    End Sub

End Class

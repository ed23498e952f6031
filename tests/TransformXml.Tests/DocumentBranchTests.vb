''' <summary>
''' Checks how the finished document gets pruned: the error branch, empty date and claim values,
''' numbered repeat nodes, and their name suffixes.
''' </summary>
Public Class DocumentBranchTests

    <Fact>
    Public Sub EmptyErrorDropsTransactionErrorAndATErrorGetsTypeT()
        ' One set of rows is used for three sources, so only the err text changes between runs.
        Dim rows = {"Status/Code", "CS*,OK", "transactionError/error", "err"}

        ' When err is empty, the whole transactionError branch is left out; T100 gets type T and
        ' B200 gets type B.
        Dim noError = Confirm("T_ERROR", "<root><err /></root>", rows)
        Dim transportError = Confirm("T_ERROR", "<root><err>T100</err></root>", rows)
        Dim businessError = Confirm("T_ERROR", "<root><err>B200</err></root>", rows)

        Assert.Equal("<DispositionStRq><Status><Code>OK</Code></Status></DispositionStRq>", noError)
        Assert.Equal("<DispositionStRq><Status><Code>OK</Code></Status><transactionError><error type=""T"">T100</error></transactionError></DispositionStRq>", transportError)
        Assert.Equal("<DispositionStRq><Status><Code>OK</Code></Status><transactionError><error type=""B"">B200</error></transactionError></DispositionStRq>", businessError)
    End Sub

    <Fact>
    Public Sub EmptyDateClaimAndRepeatNodesAreRemovedAndRepeatSuffixesStripped()
        Dim source = "<root><pickup>2010-05-26T17:24:46</pickup><name>John</name><last>Smith</last></root>"

        ' Released is missing, so no Released node appears, and the empty claim number takes the
        ' whole Claim node with it, Type included.
        Dim result = Confirm("T_REMOVAL", source,
                             "Dates/Released", "DL*,released",
                             "Dates/Pickup", "DL*,pickup",
                             "Claim/Type", "CS*,L",
                             "Claim/Number", "DC*,claim",
                             "Contact_RPTND1/Name", "name",
                             "Contact_RPTND2/Name", "last",
                             "Contact_RPTND2", "AT*,type||CS*,work",
                             "Contact_RPTND3/Name", "phone")

        ' The _RPTND1, _RPTND2 and _RPTND3 suffixes are stripped, so both kept nodes are named
        ' Contact, and the third is dropped because phone is missing.
        Assert.Equal("<DispositionStRq><Dates><Pickup>2010-05-26T17:24:46.000</Pickup></Dates><Contact><Name>John</Name></Contact><Contact type=""work""><Name>Smith</Name></Contact></DispositionStRq>", result)
    End Sub

End Class

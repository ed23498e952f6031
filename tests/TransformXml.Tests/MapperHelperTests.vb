''' <summary>
''' Checks three Mapper helpers on their own: the error message check, attribute binding on the
''' root, and the split rule on a missing node.
''' </summary>
Public Class MapperHelperTests

    <Fact>
    Public Sub ValidateErrorMessageDropsAnEmptyErrorAndReturnsTheMessageOfAnother()
        Dim emptyError As New Xml.XmlDocument
        emptyError.LoadXml("<r><transactionError><error /></transactionError><msg>Oops</msg></r>")
        Dim withError As New Xml.XmlDocument
        withError.LoadXml("<r><transactionError><error>T100</error></transactionError><msg>Oops</msg></r>")

        ' An empty error gives an empty string and, as the next assert shows, deletes the
        ' transactionError branch from the document that was passed in.
        Assert.Equal("", New Mapper().ValidateErrorMessage(emptyError, "VE*,msg"))
        Assert.Equal("<r><msg>Oops</msg></r>", emptyError.OuterXml)
        ' Once the error has text, the message node's text comes back, and a message path that is
        ' missing gives an empty string.
        Assert.Equal("Oops", New Mapper().ValidateErrorMessage(withError, "VE*,msg"))
        Assert.Equal("", New Mapper().ValidateErrorMessage(withError, "VE*,missing"))
    End Sub

    <Fact>
    Public Sub ReturnAttributeBindingPutsTheAttributeOnTheRoot()
        Dim doc As New Xml.XmlDocument
        doc.LoadXml("<r><a /></r>")
        Dim declared As New Xml.XmlDocument
        declared.LoadXml("<?xml version=""1.0""?><r><a /></r>")

        ' The attribute lands on the document element, not on a child such as a.
        Call New Mapper().ReturnAttributeBinding(doc, "AT*,status||CS*,x", "OK")
        Call New Mapper().ReturnAttributeBinding(declared, "AT*,status||CS*,x", "OK")

        Assert.Equal("<r status=""OK""><a /></r>", doc.OuterXml)
        ' The XML declaration comes before the root element, yet the attribute still lands on r
        ' and the declaration is kept as it was.
        Assert.Equal("<?xml version=""1.0""?><r status=""OK""><a /></r>", declared.OuterXml)
    End Sub

    <Fact>
    Public Sub ReturnSplitSpecificValueGivesNothingForAMissingNode()
        Dim doc As New Xml.XmlDocument
        doc.LoadXml("<r><parts>A|B</parts></r>")

        ' The parts node exists, but the rule names a node that does not, so no value comes back.
        Assert.Equal("", New Mapper().ReturnSplitSpecificValue(doc, "SS*,missing,|,2"))
    End Sub

End Class

Public Class MapperHelperTests

    <Fact>
    Public Sub ValidateErrorMessageDropsAnEmptyErrorAndReturnsTheMessageOfAnother()
        Dim emptyError As New Xml.XmlDocument
        emptyError.LoadXml("<r><transactionError><error /></transactionError><msg>Oops</msg></r>")
        Dim withError As New Xml.XmlDocument
        withError.LoadXml("<r><transactionError><error>T100</error></transactionError><msg>Oops</msg></r>")

        Assert.Equal("", New Mapper().ValidateErrorMessage(emptyError, "VE*,msg"))
        Assert.Equal("<r><msg>Oops</msg></r>", emptyError.OuterXml)
        Assert.Equal("Oops", New Mapper().ValidateErrorMessage(withError, "VE*,msg"))
    End Sub

    <Fact>
    Public Sub ReturnAttributeBindingPutsTheAttributeOnTheRoot()
        Dim doc As New Xml.XmlDocument
        doc.LoadXml("<r><a /></r>")

        Call New Mapper().ReturnAttributeBinding(doc, "AT*,status||CS*,x", "OK")

        Assert.Equal("<r status=""OK""><a /></r>", doc.OuterXml)
    End Sub

End Class

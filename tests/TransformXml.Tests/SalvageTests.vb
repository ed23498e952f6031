''' <summary>
''' Checks that salvage output hangs each mapped leaf on its slash path, and that the response flag
''' is read per sender.
''' </summary>
Public Class SalvageTests

    <Fact>
    Public Sub TransformXMLFileHangsEachLeafOnItsPath()
        ' For this schema each pair is given as rule first and then target path, the reverse of
        ' the pairs that Confirm passes.
        SetMapping("T_SALVAGE", "SalvageXml", "In",
                   "stock_no", "STOCK_NO",
                   "CS*,ESUR", "SENDER_INFO/SENDER_ID",
                   "claim_number", "CLAIM/DETAIL/NUMBER")
        Dim source = "<root><stock_no>123</stock_no><claim_number>C-9</claim_number></root>"

        Dim result = New BusinessRules().TransformXMLFile(source, "T_SALVAGE", "In", "SalvageXml")

        ' The expected text fixes where each leaf lands, including an empty CLAIM element next to
        ' DETAIL under SALVAGE.
        Assert.Equal("<SALVAGE><STOCK_NO>123</STOCK_NO><SENDER_INFO><SENDER_ID>ESUR</SENDER_ID></SENDER_INFO><CLAIM /><DETAIL><NUMBER>C-9</NUMBER></DETAIL></SALVAGE>", result)
    End Sub

    <Fact>
    Public Sub CheckForSalvageResponseReadsTheSendersFlag()
        Execute("DELETE FROM eai_salvage_response WHERE sender = @p0", "T_SALVAGE")
        ' The sender's row with iflag 1 for bound type OUT is what makes the first check below
        ' true.
        Execute("INSERT INTO eai_salvage_response (sender, bound_type, iflag) VALUES (@p0, @p1, @p2)", "T_SALVAGE", "OUT", 1)

        Assert.True(New BusinessRules().CheckForSalvageResponse("T_SALVAGE", "<x/>", "OUT"))
        ' A sender with no row in eai_salvage_response gives False.
        Assert.False(New BusinessRules().CheckForSalvageResponse("T_NO_RESPONSE", "<x/>", "OUT"))
    End Sub

End Class

''' <summary>
''' Checks each rule that takes its value from source nodes or constants, one output node per rule.
''' </summary>
Public Class SourceValueRuleTests

    <Fact>
    Public Sub SourceValueAndTextRulesFillTheirNodes()
        Dim source = "<root><name>John</name><last>Smith</last><plate>GHT6789a</plate><code>AB-123</code>" &
                     "<phone>704-5550100</phone><zip>280091234</zip><released>2010-05-26T17:24:46</released>" &
                     "<parts>A|B|C</parts><claim_type>L</claim_type><claim>CLM123456</claim></root>"

        Dim result As New Xml.XmlDocument
        ' The SP row has output paths in its name and splits phone "704-5550100" at the hyphen
        ' into two nodes; the other rows each fill their Out child.
        result.LoadXml(Confirm("T_SOURCE", source,
                               "Out/Plain", "name",
                               "Out/Dn", "DN*,last",
                               "Out/Ct", "CT*,name,-,last",
                               "Out/An", "AN*,A,B,C",
                               "Out/Aa", "AA*,name,$*$Mr,last",
                               "Out/Constant", "CS*,ESUR",
                               "Out/Time", "CS*,TIME,yyyy-MM-ddTHH:mm:ss,DST",
                               "Out/Guid", "CS*,GUID",
                               "Out/Tr", "TR*,plate,0,7,T,X",
                               "Out/Tm", "TM*,plate,R,4",
                               "Out/La", "LA*,code",
                               "Out/Ss", "SS*,parts,|,2",
                               "SP*,Phone/area_code,x,Phone/local_number", "phone",
                               "Out/Zp", "ZP*,zip",
                               "Out/Fd", "FD*,released",
                               "Out/Dc", "DC*,SEC|name",
                               "Out/Cf", "CF*,claim_type#claim#P-#X,0,#L,3,4"))

        ' Each lookup takes the first element found by that name anywhere in the result.
        Dim value = Function(name As String) result.SelectSingleNode("//" & name).InnerText
        Assert.Equal("John", value("Plain"))
        Assert.Equal("Smith", value("Dn"))
        Assert.Equal("John-Smith", value("Ct"))
        Assert.Equal("ABC", value("An"))
        ' Each part is followed by a space, hence the trailing space after Smith.
        Assert.Equal("John Mr Smith ", value("Aa"))
        Assert.Equal("ESUR", value("Constant"))
        ' The time has no fixed value, so only its shape is checked, ending in a signed offset.
        Assert.Matches("^\d{4}-\d\d-\d\dT\d\d:\d\d:\d\d[+-]\d\d:\d\d$", value("Time"))
        Assert.True(Guid.TryParse(value("Guid"), Nothing))
        ' From "GHT6789a", the characters from 0 for 7 give "GHT6789", and T is replaced by X,
        ' which gives "GHX6789".
        Assert.Equal("GHX6789", value("Tr"))
        ' R with 4 keeps the last four characters of "GHT6789a", giving "789a".
        Assert.Equal("789a", value("Tm"))
        ' From "AB-123" only the leading letters AB are kept; from "A|B|C" the second piece, B, is
        ' taken.
        Assert.Equal("AB", value("La"))
        Assert.Equal("B", value("Ss"))
        Assert.Equal("704", value("Phone/area_code"))
        Assert.Equal("5550100", value("Phone/local_number"))
        ' The nine-digit zip 280091234 comes out as 28009-1234, and the released time gains .000
        ' milliseconds.
        Assert.Equal("28009-1234", value("Zp"))
        Assert.Equal("2010-05-26T17:24:46.000", value("Fd"))
        Assert.Equal("SEC|John", value("Dc"))
        ' From claim "CLM123456", four characters starting at index 3 give 1234, which is then
        ' prefixed with "P-".
        Assert.Equal("P-1234", value("Cf"))
    End Sub

End Class

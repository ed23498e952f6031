''' <summary>
''' Checks rules that build one node from several parts: two rows for one path, attributes on a node
''' and on the root, and a value looked up from process rules.
''' </summary>
Public Class ComposedRuleTests

    <Fact>
    Public Sub ComposedRulesAndAttributesFillTheirNodes()
        ' Seeds the process rule row (action NAME, name John, value J01) that the OwnerCode row
        ' must find.
        SetProcessRules("T_COMPOSED", "NAME", "John", "J01")
        Dim source = "<root><name>John</name><last>Smith</last><plate>GHT6789a</plate></root>"

        ' The two Vehicle/Plate rows land on one Plate element, one giving its text and one its
        ' state attribute; the Owner row joins last, "-" and name into Smith-John.
        Dim result = Confirm("T_COMPOSED", source,
                             "Vehicle/Plate", "plate",
                             "Vehicle/Plate", "AT*,state||CS*,NC",
                             "RootNodeAttribute", "source|||CS*,ESUR",
                             "Vehicle/Owner", "MC*||CS*,CT*||CS*,last||CS*,-||CS*,name",
                             "Vehicle/OwnerCode", "P#CTB*,rules,value,T_COMPOSED,NAME#Pname")

        Assert.Equal("<DispositionStRq source=""ESUR""><Vehicle><Plate state=""NC"">GHT6789a</Plate><Owner>Smith-John</Owner><OwnerCode>J01</OwnerCode></Vehicle></DispositionStRq>", result)
    End Sub

End Class

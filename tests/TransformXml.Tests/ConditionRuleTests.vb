''' <summary>
''' Checks that each condition rule picks between its candidate values, judged only by the document
''' each Assert compares against.
''' </summary>
Public Class ConditionRuleTests

    <Fact>
    Public Sub ConditionRulesChooseTheirValues()
        ' The home phone is empty and only the work phone has digits; make carries its code as an
        ' attribute, not as text.
        Dim source = "<root><name>John</name><claim_type>L</claim_type><balance>-12.5</balance>" &
                     "<contact><home><phone></phone><label>Home</label></home><work><phone>7045550101</phone><label>Work</label></work></contact>" &
                     "<line1><a><v>12345</v><k>A</k></a></line1><make code=""F"" /></root>"

        ' The IfCode row reads the code attribute of make; since it is F, "<> F" fails and the row
        ' gives Same. The two Note rows share one path and come out as two sibling Note elements.
        Dim result = Confirm("T_CONDITION", source,
                             "Conditions/IfEqual", "IF*,claim_type,=,L,Loss,,Other",
                             "Conditions/IfNotEqual", "IF*,claim_type,<>,X,NotX,,Same",
                             "Conditions/IfCode", "IF*,make?code?,<>,F,Other,model,Same",
                             "Conditions/Mf", "MF*,contact/home*work/phone,x,3,label,: ,phone",
                             "Conditions/MfNumbered", "MF*,line1/a*b/v,x,3,k,=,v",
                             "Conditions/Ms", "MS*,name,x,10,Long,claim_type,x,L,Loss,Other",
                             "Conditions/Note", "SC*,N1-,A,A,yes,no",
                             "Conditions/Note", "SC*,N2-,A,B,yes,no",
                             "Conditions/CcAnd", "CC*,AND,0,0,Both",
                             "Conditions/CcAnyValue", "CC*,ANYVALUE,,B,C,Tail",
                             "Conditions/Ab", "AB*,<,0,balance")

        ' MfNumbered passes over a/v to give A=12345; CcAnyValue joins B and Tail with a pipe; Ab
        ' turns the balance of -12.5 into 12.5.
        Assert.Equal("<DispositionStRq><Conditions><IfEqual>Loss</IfEqual><IfNotEqual>NotX</IfNotEqual><IfCode>Same</IfCode>" &
                     "<Mf>Work: 7045550101</Mf><MfNumbered>A=12345</MfNumbered><Ms>Loss</Ms>" &
                     "<Note>N1-yes</Note><Note>N2-no</Note><CcAnd>Both</CcAnd><CcAnyValue>B|Tail</CcAnyValue><Ab>12.5</Ab></Conditions></DispositionStRq>", result)
    End Sub

End Class

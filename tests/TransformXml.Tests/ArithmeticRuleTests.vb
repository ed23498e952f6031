''' <summary>
''' Checks that an expression rule and an addition rule each write their computed number into their
''' own node of the confirmation document.
''' </summary>
Public Class ArithmeticRuleTests

    <Fact>
    Public Sub MathExpressionAndAdditionFillTheirNodes()
        Dim source = "<root><price>1500.25</price><tax>19.5</tax></root>"

        ' Traced against the assertion below: 2+3*4 gives 14, so multiplication is done before
        ' addition, and price plus tax, 1500.25 + 19.5, gives 1519.75.
        Dim result = Confirm("T_ARITHMETIC", source,
                             "Totals/Computed", "MT*,2+3*4",
                             "Totals/Sum", "AD*,price,tax")

        Assert.Equal("<DispositionStRq><Totals><Computed>14</Computed><Sum>1519.75</Sum></Totals></DispositionStRq>", result)
    End Sub

End Class

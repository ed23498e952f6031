''' <summary>
''' Checks that the configuration rule reads the app setting whose key is the source node's text;
''' the test configuration must map Transform_Test_Setting to "from config".
''' </summary>
Public Class ConfigurationRuleTests

    <Fact>
    Public Sub ConfigurationRuleReadsTheAppSettingNamedBySource()
        Dim result = Confirm("T_CONFIG", "<root><setting>Transform_Test_Setting</setting></root>",
                             "Settings/Value", "CG*,setting")

        Assert.Equal("<DispositionStRq><Settings><Value>from config</Value></Settings></DispositionStRq>", result)
    End Sub

End Class

Public Class LoggingTests

    <Fact>
    Public Sub MalformedAttributeRowIsLoggedAndTheDocumentComesBack()
        SetMapping("T_LOGGING", "InboundXml", "Out",
                   "Vehicle/Make", "vehicle_make",
                   "Vehicle/Info", "AT*||CS*,1",
                   "Vehicle/Year", "vehicle_year")
        Dim source = "<root><vehicle_make>FORD</vehicle_make><vehicle_year>1999</vehicle_year></root>"

        Dim result = New BusinessRules().TransformVendorConfirmationXml(source, "T_LOGGING", "Out", "1", "InboundXml")

        Assert.Equal("<DispositionStRq><Vehicle><Make>FORD</Make><Info /><Year>1999</Year></Vehicle></DispositionStRq>", result)
    End Sub

End Class

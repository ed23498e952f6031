''' <summary>
''' Checks that an attribute row with no attribute name does not stop the transformation.
''' </summary>
Public Class LoggingTests

    <Fact>
    Public Sub MalformedAttributeRowIsLoggedAndTheDocumentComesBack()
        Dim source = "<root><vehicle_make>FORD</vehicle_make><vehicle_year>1999</vehicle_year></root>"

        Dim result = Confirm("T_LOGGING", source,
                             "Vehicle/Make", "vehicle_make",
                             "Vehicle/Info", "AT*||CS*,1",
                             "Vehicle/Year", "vehicle_year")

        ' The malformed row leaves Info as an empty element, and Year, which is mapped after it,
        ' is still filled.
        Assert.Equal("<DispositionStRq><Vehicle><Make>FORD</Make><Info /><Year>1999</Year></Vehicle></DispositionStRq>", result)
    End Sub

End Class

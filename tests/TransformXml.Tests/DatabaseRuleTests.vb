''' <summary>
''' Checks the rules that reach the database: a table lookup, a condition checked against process
''' rules, and a call to a set-returning function.
''' </summary>
Public Class DatabaseRuleTests

    <Fact>
    Public Sub TableLookupConditionLookupAndStoredProcedureFillTheirNodes()
        ' MAKE maps FORD to FRD and STATUS maps the name Sold To Buyer to SOLD; the Status node
        ' ends up holding that name.
        SetProcessRules("T_DBRULES",
                        "MAKE", "FORD", "FRD",
                        "STATUS", "Sold To Buyer", "SOLD")
        ' CREATE OR REPLACE lets the test be rerun; the function returns one row that joins its
        ' two arguments with a hyphen.
        Execute("CREATE OR REPLACE FUNCTION t_dbrules_label(p_make text, p_suffix text) RETURNS TABLE (label text) AS 'SELECT p_make || ''-'' || p_suffix' LANGUAGE sql")
        Dim source = "<root><vehicle_make>FORD</vehicle_make><vehicle_status>sold</vehicle_status></root>"

        ' The DB row passes vehicle_make and the constant X to the function and comes back with
        ' FORD-X.
        Dim result = Confirm("T_DBRULES", source,
                             "Vehicle/MakeCode", "TB*,rules,value,T_DBRULES,MAKE,vehicle_make",
                             "Vehicle/Status", "IF*,status_note,CH,,vehicle_status,SOLD@HELD@OTHER,T_DBRULES,STATUS",
                             "Vehicle/Label", "DB*,t_dbrules_label,vehicle_make,CS*X")

        Assert.Equal("<DispositionStRq><Vehicle><MakeCode>FRD</MakeCode><Status>Sold To Buyer</Status><Label>FORD-X</Label></Vehicle></DispositionStRq>", result)

        ' A lookup that finds no row gives no value, also after one that found a row.
        Dim doc As New Xml.XmlDocument
        doc.LoadXml(source)
        Dim mapper As New Mapper
        ' A single Mapper is used for both lookups, so the second call shows that the first call's
        ' value is not kept.
        Assert.Equal("FRD", mapper.ReturnValueFromTable(doc, "TB*,rules,value,T_DBRULES,MAKE,vehicle_make"))
        ' With vehicle_status "sold" there is no MAKE row to match, so the lookup gives an empty
        ' string.
        Assert.Equal("", mapper.ReturnValueFromTable(doc, "TB*,rules,value,T_DBRULES,MAKE,vehicle_status"))
    End Sub

End Class

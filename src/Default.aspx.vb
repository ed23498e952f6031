' Runs one fixed vendor confirmation transform whenever the page loads. Page_Load builds a
' hard-coded salvage confirmation document and passes it, with four fixed string arguments, to a
' new BusinessRules instance. No request data, page state or controls are read, so every request
' sends the same input, and any result of the call is discarded.
Partial Public Class _Default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Wired through Handles Me.Load with no IsPostBack check, so it runs on every request,
    ''' postbacks included, and repeats the transform call each time.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A fresh instance is made on each load; the page keeps nothing between requests.
        Dim ruleCheck As New BusinessRules

        Dim confirmationXml As String

        ' One SalvageAsgnConfirmation root holds a SALVAGE section and a confirmation section. Its
        ' SENDER element holds ESUR, the same value passed as the second argument below. The
        ' reference_id attributes use single quotes, which XML accepts as well as double quotes.
        confirmationXml = "<SalvageAsgnConfirmation><SALVAGE><ACTUAL_CASH_VALUE>1519.00</ACTUAL_CASH_VALUE><ADJUSTER_COMMENTS>Driver side Front left tire</ADJUSTER_COMMENTS><ADJUSTER_EMAIL></ADJUSTER_EMAIL><ADJUSTER_FIRST_NAME>John</ADJUSTER_FIRST_NAME><ADJUSTER_LAST_NAME>Doe</ADJUSTER_LAST_NAME><ADJUSTER_PHONE></ADJUSTER_PHONE><Assignment_Type>STD</Assignment_Type><CLAIMANT_FIRST_NAME>John</CLAIMANT_FIRST_NAME><CLAIMANT_LAST_NAME>Smith</CLAIMANT_LAST_NAME><INS_CO_CD>9876</INS_CO_CD><INS_CO_OFFICE_CD>16748</INS_CO_OFFICE_CD><INSURED_ADDRESS1>34 Example St</INSURED_ADDRESS1><INSURED_ADDRESS2>APT 11</INSURED_ADDRESS2><INSURED_CITY>Badin</INSURED_CITY><INSURED_FIRST_NAME>John</INSURED_FIRST_NAME><INSURED_LAST_NAME>Smith</INSURED_LAST_NAME><INSURED_PHONE>704-5550100</INSURED_PHONE><INSURED_STATE>NC</INSURED_STATE><INSURED_ZIP>28009</INSURED_ZIP><OWNER_IS_POLICYHOLDER_IND>true</OWNER_IS_POLICYHOLDER_IND><POLICY_NO>121212121</POLICY_NO><REFERENCE_NUMBER>33986257</REFERENCE_NUMBER><RELEASED_FOR_PICKUP_DT>2010-05-26T17:24:46-05:00</RELEASED_FOR_PICKUP_DT><SENDER>ESUR</SENDER><TOWER_NOTES>Hold for Inspection</TOWER_NOTES><VEH_BUSINESS_NAME>Sample TowingAbcbcb</VEH_BUSINESS_NAME><VEH_LICENSE_PLATE>GHT6789a</VEH_LICENSE_PLATE><VEH_LICENSE_PLATE_STATE>CA</VEH_LICENSE_PLATE_STATE><VEH_LOC_ADDRESS1>575 Example Hwy</VEH_LOC_ADDRESS1><VEH_LOC_ADDRESS2>APT 11</VEH_LOC_ADDRESS2><VEH_LOC_CITY>Statesville</VEH_LOC_CITY><VEH_LOC_FIRST_NAME>Sample Towing</VEH_LOC_FIRST_NAME><VEH_LOC_LAST_NAME>Abcbcb</VEH_LOC_LAST_NAME><VEH_LOC_PHONE>704-5550101</VEH_LOC_PHONE><VEH_LOC_STATE>NC</VEH_LOC_STATE><VEH_LOC_ZIP>28625</VEH_LOC_ZIP><VEH_MAKE>Explorer</VEH_MAKE><VEH_MODEL>Ford</VEH_MODEL><VEH_YEAR>1999</VEH_YEAR><VIN>1212132434343434</VIN></SALVAGE><confirmation><branch><branch_code>746</branch_code><branch_name>Concord</branch_name><branch_phone>7045550102</branch_phone></branch><affiliate><affiliate_id>0</affiliate_id><affiliate_number>0</affiliate_number><affiliate_name /><affiliate_phone /></affiliate><error><error_flag>N</error_flag><error_description /></error><stock_no>5383508</stock_no><vendor_reference_id><reference_id name='version_number'></reference_id><reference_id name='record_number'>33986257</reference_id><reference_id name='transaction_id'>33986257</reference_id></vendor_reference_id><insurance_company_code /><claim_number /><vehicle_year>1999</vehicle_year><vehicle_make>EXPLORER</vehicle_make><vehicle_model>FORD</vehicle_model><sell_from><location_code>1613621</location_code><location_name>Concord (Sample Branch)</location_name><location_phone>7045550102</location_phone></sell_from><ASAP_Process_Queue_ID>2607102</ASAP_Process_Queue_ID></confirmation></SalvageAsgnConfirmation>"
        ' Nothing is assigned or checked here, so any return value is dropped. Any exception
        ' raised leaves Page_Load unhandled and goes to ASP.NET's page error handling.
        ruleCheck.TransformVendorConfirmationXml(confirmationXml, "ESUR", "Out", "353364", "InboundXml")


    End Sub

End Class

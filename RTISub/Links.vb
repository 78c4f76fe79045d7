''' <summary>The web pages the Help menu opens.</summary>
Module Links
    Public Const RTIGuide As String = "https://www.gov.uk/running-payroll/reporting-to-hmrc"
    Public Const ContactUs As String = "mailto:support@vendor.example"
End Module

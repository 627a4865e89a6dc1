''' <summary>
''' Carries one license record's product, licensee details and validity period, all held as plain
''' strings with no checks or parsing.
''' </summary>
Public Class LicenseInfo
    Public Property product As String
    Public Property licenseeName As String
    Public Property licenseeEmail As String
    Public Property licenseeCompany As String
    Public Property validFrom As String
    Public Property validTo As String


End Class

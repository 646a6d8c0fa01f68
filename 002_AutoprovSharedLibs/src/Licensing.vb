''' <summary>
''' Acts as a client for a license server's services page. GET reads license codes and SET creates
''' codes, updates them or unregisters phones. Each method fills a Request with the current time, a
''' request type and its arguments. It serializes the Request with the flag True and
''' Consts.Security.RequestSaltKey, then POSTs it with the value 120. It then either deserializes
''' the response bytes with the same flag and key, or reports success when the returned status
''' string is empty. Both classes keep only the server URI from their constructor and build the
''' endpoint through the shared BuildServiceURI.
''' </summary>
Public Class Licenser
Public Class CustomerLicenseCodes
    Friend Shared Function BuildServiceURI(ByVal licenseServerURI As String) As String
        ' VB compares Nothing as an empty string, so an empty or Nothing URI skips the slash and
        ' yields the bare relative "services.aspx?phone_licensing_x". AndAlso keeps EndsWith from
        ' running on Nothing.
        If licenseServerURI > "" AndAlso Not licenseServerURI.EndsWith("/") Then licenseServerURI &= "/"
        Return (licenseServerURI & "services.aspx?phone_licensing_x")
    End Function

    ''' <summary>
    ''' Brackets let the keyword serve as the class name; callers write
    ''' Licenser.CustomerLicenseCodes.GET.
    ''' </summary>
    Public Class [GET]
        ''' <summary>
        ''' Server base URI, set once by the constructor and passed to BuildServiceURI on every
        ''' call.
        ''' </summary>
        Private pLicenseServerURI As String

        Public Sub New(ByVal LicenseServerURI As String)
            pLicenseServerURI = LicenseServerURI
        End Sub

        ''' <summary>
        ''' Requests all license codes of one customer and returns the deserialized list,
        ''' identifying the customer only by GUID.
        ''' </summary>
        Public Function GetLicenseCodes(ByVal customerGUID As String) As List(Of Structures.LicenseCode)
            Dim serviceURI As String = BuildServiceURI(pLicenseServerURI)

            Dim req As New Structures.Licensing.Request
            ' Every request is stamped with local time from Now, not UTC.
            req.TimeStamp = Now
            req.RequestType = Structures.Licensing.RequestType.GetCustomerLicenseCodes
            req.CustomerGUID = customerGUID

            ' The server side must serialize and deserialize with the same flag and key for either
            ' end to read the payload.
            Dim reqBytes As Byte() = HelpersBrileVia.Data.SerializeObject(Of Structures.Licensing.Request)(req, True, Consts.Security.RequestSaltKey)

            Dim resp As Byte() = Nothing
            Dim respStatus As String = ""
            ' resp and respStatus are filled by reference; this method reads resp and ignores
            ' respStatus.
            HelpersBrileVia.HTTP.RequestPostFromURL(serviceURI, reqBytes, 120, resp, respStatus)

            ' The reply is read as a list, unlike GetLicenseCode, which reads a single object.
            Return HelpersBrileVia.Data.DeserializeList(Of Structures.LicenseCode)(resp, True, Consts.Security.RequestSaltKey)
        End Function

        ''' <summary>
        ''' Sends both customer GUID and license key, and deserializes a List(Of
        ''' LicenseCodesPhoneID) but returns it typed as Object, so callers must cast it back.
        ''' </summary>
        Public Function GetLicenseCodesPhoneIDs(ByVal customerGUID As String, ByVal licenseKey As String) As Object
            Dim serviceURI As String = BuildServiceURI(pLicenseServerURI)

            Dim req As New Structures.Licensing.Request
            req.TimeStamp = Now
            req.RequestType = Structures.Licensing.RequestType.GetCustomerLicenseCodesPhoneIDs
            req.CustomerGUID = customerGUID
            req.LicenseKey = licenseKey

            Dim reqBytes As Byte() = HelpersBrileVia.Data.SerializeObject(Of Structures.Licensing.Request)(req, True, Consts.Security.RequestSaltKey)

            Dim resp As Byte() = Nothing
            Dim respStatus As String = ""
            HelpersBrileVia.HTTP.RequestPostFromURL(serviceURI, reqBytes, 120, resp, respStatus)

            Return HelpersBrileVia.Data.DeserializeList(Of Structures.LicenseCodesPhoneID)(resp, True, Consts.Security.RequestSaltKey)
        End Function

        ''' <summary>
        ''' Selects one code by the customer, invoice and article GUIDs together, and reads the
        ''' reply as a single LicenseCode.
        ''' </summary>
        Public Function GetLicenseCode(ByVal customerGUID As String, ByVal invoiceGUID As String, ByVal articleGUID As String) As Structures.LicenseCode
            Dim serviceURI As String = BuildServiceURI(pLicenseServerURI)

            Dim req As New Structures.Licensing.Request
            req.TimeStamp = Now
            req.RequestType = Structures.Licensing.RequestType.GetCustomerLicenseCode
            req.CustomerGUID = customerGUID
            req.InvoiceGUID = invoiceGUID
            req.ArticleGUID = articleGUID

            Dim reqBytes As Byte() = HelpersBrileVia.Data.SerializeObject(Of Structures.Licensing.Request)(req, True, Consts.Security.RequestSaltKey)

            Dim resp As Byte() = Nothing
            Dim respStatus As String = ""
            HelpersBrileVia.HTTP.RequestPostFromURL(serviceURI, reqBytes, 120, resp, respStatus)

            Return HelpersBrileVia.Data.DeserializeObject(Of Structures.LicenseCode)(resp, True, Consts.Security.RequestSaltKey)
        End Function

    End Class

    ''' <summary>
    ''' Holds the calls that change server data, built the same way as GET but with write request
    ''' types.
    ''' </summary>
    Public Class [SET]
        Private pLicenseServerURI As String

        Public Sub New(ByVal LicenseServerURI As String)
            pLicenseServerURI = LicenseServerURI
        End Sub

        ''' <summary>
        ''' Asks the server to create a code from invoice and customer data and returns the created
        ''' LicenseCode from the response.
        ''' </summary>
        Public Function GenerateLicenseCode(ByVal customerGUID As String, ByVal invoiceGUID As String, ByVal articleGUID As String,
        customerNumber As String, invoiceNumber As String, ByVal brandIndex As Integer, ByVal invoiceDate As Date,
        ByVal quantity As Integer, ByVal firstname As String, ByVal lastname As String, ByVal company As String) As Structures.LicenseCode
            Dim serviceURI As String = BuildServiceURI(pLicenseServerURI)

            Dim req As New Structures.Licensing.Request
            req.TimeStamp = Now
            req.RequestType = Structures.Licensing.RequestType.CreateLicenseCode
            req.CustomerGUID = customerGUID
            req.InvoiceGUID = invoiceGUID
            req.ArticleGUID = articleGUID
            req.CustomerNumber = customerNumber
            req.InvoiceNumber = invoiceNumber
            req.BrandIndex = brandIndex
            ' The invoice date is sent as the license date; no separate license date parameter
            ' exists.
            req.LicenseDate = invoiceDate
            req.Quantity = quantity
            req.Firstname = firstname
            req.Lastname = lastname
            req.Company = company

            Dim reqBytes As Byte() = HelpersBrileVia.Data.SerializeObject(Of Structures.Licensing.Request)(req, True, Consts.Security.RequestSaltKey)

            Dim resp As Byte() = Nothing
            Dim respStatus As String = ""
            HelpersBrileVia.HTTP.RequestPostFromURL(serviceURI, reqBytes, 120, resp, respStatus)

            Return HelpersBrileVia.Data.DeserializeObject(Of Structures.LicenseCode)(resp, True, Consts.Security.RequestSaltKey)
        End Function

        ''' <summary>
        ''' Sends UpdateLicenseCode for the code chosen by the three GUIDs, replacing its date and
        ''' quantity. Response bytes are not read.
        ''' </summary>
        Public Function UpdateLicenseKey(ByVal customerGUID As String, ByVal invoiceGUID As String, ByVal articleGUID As String, ByVal newLicenseDate As Date, ByVal newQuantity As Integer) As Boolean
            Dim serviceURI As String = BuildServiceURI(pLicenseServerURI)

            Dim req As New Structures.Licensing.Request
            req.TimeStamp = Now
            req.RequestType = Structures.Licensing.RequestType.UpdateLicenseCode
            req.CustomerGUID = customerGUID
            req.InvoiceGUID = invoiceGUID
            req.ArticleGUID = articleGUID
            req.LicenseDate = newLicenseDate
            req.Quantity = newQuantity

            Dim reqBytes As Byte() = HelpersBrileVia.Data.SerializeObject(Of Structures.Licensing.Request)(req, True, Consts.Security.RequestSaltKey)

            Dim resp As Byte() = Nothing
            Dim respStatus As String = ""
            HelpersBrileVia.HTTP.RequestPostFromURL(serviceURI, reqBytes, 120, resp, respStatus)

            ' Success means the POST left respStatus empty; any status text makes this False.
            Return (respStatus = "")
        End Function

        ''' <summary>
        ''' Sends only the customer and phone-ID GUIDs, and returns True on an empty status, like
        ''' UpdateLicenseKey.
        ''' </summary>
        Public Function UnregisterPhone(ByVal customerGUID As String, ByVal phoneIdGUID As String) As Boolean
            Dim serviceURI As String = BuildServiceURI(pLicenseServerURI)

            Dim req As New Structures.Licensing.Request
            req.TimeStamp = Now
            req.RequestType = Structures.Licensing.RequestType.UnregisterPhone
            req.CustomerGUID = customerGUID
            req.PhoneIdGUID = phoneIdGUID

            Dim reqBytes As Byte() = HelpersBrileVia.Data.SerializeObject(Of Structures.Licensing.Request)(req, True, Consts.Security.RequestSaltKey)

            Dim resp As Byte() = Nothing
            Dim respStatus As String = ""
            HelpersBrileVia.HTTP.RequestPostFromURL(serviceURI, reqBytes, 120, resp, respStatus)

            ' Any non-empty status string from the POST returns False.
            Return (respStatus = "")
        End Function


    End Class

End Class
End Class

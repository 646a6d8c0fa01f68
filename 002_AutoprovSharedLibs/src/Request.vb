Imports System.Security.Cryptography
Imports AutoprovSharedLibs.Enums
Imports AutoprovSharedLibs.Enums.ActivationKey

Partial Public Class Structures
    Public Class Licensing

        ''' <summary>
        ''' One flat request type serves every RequestType. Properties a request does not set keep
        ''' their defaults: Nothing, 0 or the minimum Date.
        ''' </summary>
        <Serializable()>
        Public Class Request
            Public Property RequestType As RequestType
            Public Property TimeStamp As Date
            Public Property CustomerGUID As String
            Public Property InvoiceGUID As String
            Public Property ArticleGUID As String
            Public Property CustomerNumber As String
            Public Property InvoiceNumber As String
            Public Property BrandIndex As Integer
            Public Property Quantity As Integer
            Public Property LicenseDate As Date
            Public Property UpdateLicenseQuantity As Integer
            Public Property UpdateLicenseDate As Date
            Public Property LicenseKey As String
            Public Property PhoneIdGUID As String
            Public Property Firstname As String
            Public Property Lastname As String
            Public Property Company As String
        End Class

        ''' <summary>
        ''' The numbers are set explicitly so client and server agree on each request. Never
        ''' renumber or reuse a value once both sides use it.
        ''' </summary>
        Public Enum RequestType

            GetCustomerLicenseCodes_ALL = 1021      'Nimmt alle LicenseCodes auf
            GetCustomerLicenseCodes = 1022          'Nimmt angeforderten LicenseCode auf
            GetCustomerLicenseCodesPhoneIDs = 1023  'Nimmt angeforderte Lizenzen inkl. Phone und PhoneID auf

            GetCustomerLicenseCode = 1031           'Liefert eine bestimmte Lizenz (z.B. nachdem letzte Phone gelöscht wurde)

            CreateLicenseCode = 1051                'Erstellt einen neuen Lizenzschlüssel
            UpdateLicenseCode = 1061                'Updatet einen vorhandenen Lizenzschlüssel
            UnregisterPhone = 1081                  'Meldet ein Smartphone vom Server ab

        End Enum

    End Class

End Class

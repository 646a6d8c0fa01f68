' Declares serializable data holders for a license record and the phones tied to it. Each
' LicenseCode owns a list of LicenseCodesPhoneID entries, and each entry carries its own
' LicenseKey and activation status.
Imports AutoprovSharedLibs.Enums
Imports AutoprovSharedLibs.Enums.ActivationKey

Partial Public Class Structures

    ''' <summary>
    ''' Runtime serialization of this class also needs the list's element type to be serializable,
    ''' which is why LicenseCodesPhoneID carries the same attribute.
    ''' </summary>
    <Serializable()>
    Public Class LicenseCode
        Public Property [GUID] As String
        Public Property ShopCustomerGUID As String
        Public Property ShopInvoiceGUID As String
        Public Property ShopArticleGUID As String
        Public Property RequestedOn As Date
        Public Property LicenseKey As String
        Public Property LicenseCounter As Integer
        Public Property BrandID As Integer
        Public Property Factor As Integer
        Public Property IsActive As Boolean
        Public Property IsTestKey As Boolean
        Public Property LicenseDate As Date
        Public Property ValidUntil As Date
        ''' <summary>
        ''' The list is created with each instance, so it starts empty rather than Nothing and
        ''' entries can be added right away.
        ''' </summary>
        Public Property LicenseCodesPhoneIDs As New List(Of LicenseCodesPhoneID)
    End Class

    <Serializable()>
    Public Class LicenseCodesPhoneID
        Public Property [GUID] As String
        Public Property LicenseKey As String
        Public Property PhoneID As String
        Public Property MD5 As String
        Public Property PhoneStatus As ActivationKey.PhoneActivationStatus
        Public Property SoftwareVersion As String
        Public Property LocalIP As String
        Public Property WinUser As String
        Public Property CreatedDate As Date
    End Class

End Class

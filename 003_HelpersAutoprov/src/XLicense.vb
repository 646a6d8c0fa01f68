''' <summary>
''' The licence the site runs with. Nothing in this project reads, checks or makes a licence: a Lic
''' starts unlicensed (no brands, no primary servers, every module off, licensing off) and stays so
''' unless its holder fills it.
''' </summary>
Public Class XLicense

    Public Class Enums

        Public Enum ServerType
            Primary
            Fallback
            hosted
        End Enum

        Public Enum Modules
            ACS_Provisioning
            Addressbook
            firmware_options
        End Enum

    End Class

    Public Class LicBrand
        Public BrandID As Integer
        Public BrandName As String = ""
        Public Enabled As Boolean
        Public TemplateURL As String = ""
    End Class

    Public Class LicPrimaryServer
        Public Enabled As Boolean
        Public ServerGUID As String = ""
        Public AutoprovURL As String = ""
        Public Description As String = ""
    End Class

    Public Class LicLicensing
        Public Enabled As Boolean
        Public UseInternRequest As Boolean
    End Class

    Public Class Lic
        Public serverGUID As String = ""
        Public serverType As Enums.ServerType = Enums.ServerType.Primary
        Public customerGUID As String = ""
        Public saltKey As String = ""
        Public autoprovURL As String = ""
        Public fallbackServerGUID As String = ""
        Public fallbackAutoprovURL As String = ""
        Public fallbackDescription As String = ""
        Public PrimaryServers As New List(Of LicPrimaryServer)
        Public Licensing As New LicLicensing
        Public enableBranding As Boolean
        Public Brands As New List(Of LicBrand)
        Public Modules As New List(Of Enums.Modules)
        Public enableSignSoftware As Boolean
        Public activatePollTimer As Boolean
        Public allowDisablePolling As Boolean
        Public enableXWCGEchos As Boolean
        Public pollTimer As Integer

        ''' <summary>
        ''' Builds an unlicensed Lic: no argument, file, setting or date turns anything on.
        ''' </summary>
        Public Sub New(ByVal reload As Boolean, ByVal isWebApplication As Boolean, ByVal licenseData As String)
        End Sub
    End Class

    ''' <summary>
    ''' True only when the licence lists the module.
    ''' </summary>
    Public Shared Function ModuleIsenabled(ByVal license As Lic, ByVal licModule As Enums.Modules) As Boolean
        Return license IsNot Nothing AndAlso license.Modules.Contains(licModule)
    End Function

End Class

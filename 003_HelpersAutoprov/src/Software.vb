Imports HelpersBrileVia

''' <summary>
''' APR files (the phone's provisioning key file): the params written into the template that
''' ninja_configuration names (AprTemplatePath), through NinjaTools. Only what SoftwareNEW calls.
''' </summary>
Partial Public Class Software

    ''' <summary>
    ''' An APR from the merged params of a branded scheme. Nothing (with err set) when it fails.
    ''' </summary>
    Public Shared Function GenerateAPR(ByRef err As String, ByVal templateVersion As Integer, ByVal isDemo As Boolean, ByVal schemeGUID As String, ByVal aprParams As List(Of PhoneParams.AprParam), ByVal license As XLicense.Lic) As Byte()
        Dim paramsWritten As Integer = 0
        Return HelpersNinjaTools.GenerateKeyBuffer(err, paramsWritten, GetAprTemplatePath(), PhoneParams.SerializeAprParams(aprParams), license.saltKey)
    End Function

    ''' <summary>
    ''' An APR for a scheme: its GUID, brand, the fetch URLs in the scheme's sequence and the compiler
    ''' values, then moreParams. Nothing (with err set) when it fails.
    ''' </summary>
    Public Shared Function GenerateAPR(ByRef err As String, ByVal templateVersion As Integer, ByVal isDemo As Boolean, ByVal schemeGUID As String, ByVal brandID As Integer, ByVal license As XLicense.Lic,
                                       ByVal fetchUrlSeq As AutoprovConsts.fetchUrlSequence, ByVal checkExeName As String, ByVal licenseValidation As Boolean, ByVal encryptionSalt As String,
                                       ByVal escapeSIPUserData As Boolean, ByVal escapeSIPUserPWD As Boolean, ByVal sendACSparam As Boolean, ByVal acsUsername As String, ByVal acsPassword As String,
                                       ByVal isFromRequestURL As Boolean, ByVal moreParams As String) As Byte()
        Dim fetchURLs As New List(Of String)
        For Each url As String In {license.autoprovURL, license.fallbackAutoprovURL}
            If url > "" Then fetchURLs.Add(String.Format("{0}xwcg.aspx?{1}={2}", url, AutoprovConsts.Software.FetchURL.Names.Base, AutoprovConsts.Software.FetchURL.Values.Base))
        Next
        If fetchUrlSeq = AutoprovConsts.fetchUrlSequence.FallbackFirst Then fetchURLs.Reverse()

        Dim aprParams As New List(Of PhoneParams.AprParam)
        aprParams.Add(New PhoneParams.AprParam("\WebApp\SchemeGUID", schemeGUID))
        aprParams.Add(New PhoneParams.AprParam("\WebApp\BrandID", brandID))
        For i As Integer = 0 To fetchURLs.Count - 1
            aprParams.Add(New PhoneParams.AprParam(String.Format("\WebApp\FetchURL{0}", i + 1), fetchURLs(i)))
        Next
        aprParams.Add(New PhoneParams.AprParam("\WebApp\ParamSalt", encryptionSalt))
        aprParams.Add(New PhoneParams.AprParam("\CompilerValue\CheckExeName", checkExeName))
        aprParams.Add(New PhoneParams.AprParam("\CompilerValue\LicenseValidation\Enabled", If(licenseValidation, "1", "0")))
        aprParams.Add(New PhoneParams.AprParam("\CompilerValue\SkipSIPUserDatainFetchURL", If(escapeSIPUserData, "1", "0")))
        aprParams.Add(New PhoneParams.AprParam("\CompilerValue\SkipSIPUserPWDinFetchURL", If(escapeSIPUserPWD, "1", "0")))
        If sendACSparam Then
            aprParams.Add(New PhoneParams.AprParam("\ACS\Username", acsUsername))
            aprParams.Add(New PhoneParams.AprParam("\ACS\Password", acsPassword))
        End If
        aprParams.AddRange(PhoneParams.StringToAprParams(moreParams))

        Return GenerateAPR(err, templateVersion, isDemo, schemeGUID, aprParams, license)
    End Function

    Private Shared Function GetAprTemplatePath() As String
        Return CStr(SQL2.SELECT_SCALAR_FROM_TABLE(DB.GetTableName(AutoprovConsts.dbTables.ninja_configuration), "AprTemplatePath", "Active=1 AND Deleted=0", GetType(String)))
    End Function

End Class

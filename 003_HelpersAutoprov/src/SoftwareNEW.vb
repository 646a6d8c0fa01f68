' Produces the provisioning output as bytes for a scheme, and picks the local setup template
' executable to use. GenerateAPR merges scheme flags with license settings and calls SetValues to
' fill the names and the validation flag from the newline-delimited params text. It then passes
' them to one of two Software.GenerateAPR overloads, chosen by whether branding applies. Versions
' are compared as one integer, major*1000000 + minor*1000 + build, which both the compile gate and
' template selection rely on.
Imports HelpersAutoprov.Params
Imports AutoprovLibs.v2

Public Class SoftwareNEW

    ''' <summary>
    ''' Results come back only through the ByRef arguments. In branded mode checkExeName is never
    ''' assigned, so it keeps the caller's value.
    ''' </summary>
    Public Shared Sub SetValues(license As XLicense.Lic, isBrand As Boolean, ByVal brandID As Integer, params As String, ByRef brandFileName As String, ByRef archiveName As String, ByRef checkExeName As String, ByRef licenseValidation As Boolean)
        Dim stringBrand As String

        With license
            If isBrand Then
                brandFileName = GetParamValue(params, "\Brand\CheckExeName", paramsListDelimiter.LineBreak)
                ' A dotted name loses a three-letter extension: "Phone.exe" gives ext ".exe" of
                ' length 4 and becomes "Phone", while "Phone.setup" stays as it is.
                If brandFileName > "" AndAlso brandFileName.IndexOf(".") > -1 Then
                    ' Right with length minus the last dot index returns the tail starting at the
                    ' last dot, dot included.
                    Dim ext As String = Right(brandFileName, brandFileName.Length - brandFileName.LastIndexOf("."))
                    If ext > "" AndAlso ext.Length = 4 Then
                        brandFileName = Left(brandFileName, brandFileName.LastIndexOf("."))
                    End If
                End If
                licenseValidation = ("1" = GetParamValue(params, "\CompilerValue\LicenseValidation\Enabled", paramsListDelimiter.LineBreak))
            Else
                brandFileName = GetParamValue(params, "\CompilerValue\BrandFileName", paramsListDelimiter.LineBreak)
                ' Outside branding the check executable name is derived, so "Phone" becomes
                ' "Phone.exe". An empty name leaves checkExeName unchanged.
                If brandFileName > "" Then checkExeName = String.Format("{0}.exe", brandFileName)
                licenseValidation = False
            End If
            archiveName = GetParamValue(params, "\CompilerValue\ArchiveName", paramsListDelimiter.LineBreak)

            ' Fallback name: the first brand if its ID matches, else the second brand only when it
            ' exists, is enabled and matches. If neither matches it stays empty.
            stringBrand = ""
            If brandID = .Brands(0).BrandID Then
                stringBrand = .Brands(0).BrandName
            ElseIf .Brands.Count > 1 AndAlso .Brands(1).Enabled AndAlso brandID = .Brands(1).BrandID Then
                stringBrand = .Brands(1).BrandName
            End If
            If brandFileName = "" Then brandFileName = stringBrand
            If archiveName = "" Then archiveName = stringBrand

        End With
    End Sub

    Public Shared Function GenerateAPR(license As XLicense.Lic, templateVersion As Integer, scheme As AutoprovLibs.v2.Structures.DB.Scheme, paramsE As String, paramsG As String, moreParams As String, isFromRequestURL As Boolean) As Byte()
        ' Uses the non-short-circuit And, so the module check runs even when ACS is inactive.
        Dim SendACSparam As Boolean = scheme.ACSActive And XLicense.ModuleIsenabled(license, XLicense.Enums.Modules.ACS_Provisioning)
        Dim fetchUrlSeq As AutoprovConsts.fetchUrlSequence = scheme.fetchUrlSequence
        Dim isBrand As Boolean = scheme.isBrand And license.enableBranding

        Dim brandFileName As String = ""
        Dim archiveName As String = ""
        Dim checkExeName As String = ""
        Dim licenseValidation As Boolean = False

        SetValues(license, isBrand, scheme.brandId, paramsE, brandFileName, archiveName, checkExeName, licenseValidation)

        Dim err As String = ""
        Dim apr As Byte() = Nothing
        If license.enableBranding And isBrand Then
            ' The branded overload takes a parsed parameter list built from all three params
            ' strings, instead of the individual flags computed below.
            Dim aprParams As List(Of PhoneParams.AprParam) = PhoneParams.GetDbAprParams(paramsE, paramsG, moreParams)

            apr = Software.GenerateAPR(err, templateVersion, False, scheme.GUID, aprParams, license)

        Else
            ' These flags are true only when the parameter value is exactly "1".
            Dim escapeSIPUserData As Boolean = ("1" = Params.GetParamValue(paramsE, "\CompilerValue\SkipSIPUserDatainFetchURL", paramsListDelimiter.LineBreak))
            Dim escapeSIPUserPWD As Boolean = ("1" = Params.GetParamValue(paramsE, "\CompilerValue\SkipSIPUserPWDinFetchURL", paramsListDelimiter.LineBreak))
            Dim encryptionSalt As String = Params.GetParamValue(paramsE, "\WebApp\ParamSalt", paramsListDelimiter.LineBreak)
            apr = Software.GenerateAPR(err, templateVersion, False, scheme.GUID, scheme.brandId, license, fetchUrlSeq,
                                           checkExeName, licenseValidation, encryptionSalt, escapeSIPUserData, escapeSIPUserPWD, SendACSparam,
                                            "", "", isFromRequestURL, moreParams)
        End If
        Return apr
    End Function

    ''' <summary>
    ''' Converts the file version in system.diagnostics.fileversion to an integer by weighting the parts of version (major, minor, build)
    ''' </summary>
    ''' <param name="versionInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SoftwareVersionToInteger(versionInfo As FileVersionInfo) As Integer
        ' For example, 4.37.9 becomes 4*1000000 + 37*1000 + 9 = 4037009. Ordering holds while
        ' minor and build stay below 1000.
        Return versionInfo.FileMajorPart * 1000000 + versionInfo.FileMinorPart * 1000 + versionInfo.FileBuildPart
    End Function
    ''' <summary>
    ''' Created to be used in the SQL table for the Software (DB) 
    ''' </summary>
    ''' <param name="version">version in x.x.x format (major.minor.build), e.g.: 4.37.9 </param>
    ''' <remarks></remarks>
    Public Shared Function SoftwareVersionToInteger(version As String) As Integer
        Dim versionInt As Integer = 0
        ' Missing or non-numeric parts add nothing, so "6.5" gives 6005000 and an empty string
        ' gives 0.
        Dim parts() As String = Split(version, ".")

        If parts.Length > 0 AndAlso IsNumeric(parts(0)) Then versionInt += CInt(parts(0)) * 1000000
        If parts.Length > 1 AndAlso IsNumeric(parts(1)) Then versionInt += CInt(parts(1)) * 1000
        If parts.Length > 2 AndAlso IsNumeric(parts(2)) Then versionInt += CInt(parts(2))

        Return versionInt
    End Function
    Public Shared Function EnableThisVersionToBeCompiled(version As String) As Boolean
        Return EnableThisVersionToBeCompiled(SoftwareVersionToInteger(version))
    End Function
    Public Shared Function EnableThisVersionToBeCompiled(version As Integer) As Boolean
        ' The threshold is 6005003, so 6.5.2 is rejected and 6.5.3 or later is accepted.
        Return version >= SoftwareVersionToInteger("6.5.3")
    End Function
    ''' <summary>
    ''' Holds per-file metadata for template selection. Version comes from ProductVersion and Build
    ''' from the FileVersion string.
    ''' </summary>
    Public Class FileInformation
        Public Property Name As String
        Public Property FullName As String
        Public Property Version As String
        Public Property VersionInt As Integer
        Public Property Build As String
        Public Property LastWriteTime As DateTime
    End Class
    Public Shared Sub SetSoftwareTemplateInfo(setupTemplate As String, brandName As String, ByRef templatePath As String, ByRef versionInt As Integer)
        ' Templates are read from a fixed folder, created first if missing so that GetFiles does
        ' not fail.
        Dim savePath As New IO.DirectoryInfo(IO.Path.Combine("C:\NinjaAutoprovAppData\Templates\"))
        If Not IO.Directory.Exists(savePath.FullName) Then IO.Directory.CreateDirectory(savePath.FullName)

        Dim version As String = ""
        Dim build As String = ""
        ' setupTemplate is expected as "version/build". Only the first two segments are used.
        If setupTemplate > "" AndAlso setupTemplate.IndexOf("/") > -1 Then
            Dim parts() As String = Split(setupTemplate, "/")
            version = parts(0)
            build = parts(1)
        End If

        Dim files As New List(Of FileInformation)

        For Each f As IO.FileInfo In savePath.GetFiles(String.Format("{0}*.exe", brandName), IO.SearchOption.TopDirectoryOnly)
            ' Re-checks the extension because a three-character wildcard extension in GetFiles can
            ' also match longer extensions such as ".exe1".
            If f.Name.ToLower.IndexOf(brandName.ToLower) > -1 And f.Extension.ToLower = ".exe" Then
                Dim ver As FileVersionInfo = FileVersionInfo.GetVersionInfo(f.FullName)
                files.Add(New FileInformation With {.Name = f.Name, .FullName = f.FullName, .Version = ver.ProductVersion.Trim, .VersionInt = SoftwareVersionToInteger(ver), .Build = ver.FileVersion.Trim, .LastWriteTime = f.LastWriteTime})
            End If
        Next

        Dim template As FileInformation = Nothing
        If version > "" And build > "" Then
            ' An exact string match on the trimmed product version and file version is preferred.
            template = files.Find(Function(x) x.Version = version And x.Build = build)
        End If
        If template Is Nothing And files.Count > 0 Then
            ' Otherwise the highest VersionInt wins, with ties broken by Build compared as text,
            ' so "9" sorts above "10".
            template = (From x In files Order By x.VersionInt Descending, x.Build Descending).ElementAtOrDefault(0)
        End If
        ' When no file is found, templatePath and versionInt keep whatever values the caller
        ' passed in.
        If Not template Is Nothing Then
            templatePath = template.FullName
            versionInt = template.VersionInt
        End If
    End Sub
End Class

Imports HelpersBrileVia
Imports System.IO
Imports System.IO.Compression
Imports System.Text

''' <summary>
''' A brand's software as the setup builder page gives it: the setup built from a setup template with the
''' scheme's APR and files, the software ZIP and the GPO ZIP. The installer compiler and the signing tool are
''' outside programs the appSettings SetupCompiler and CodeSign name.
''' APR files (the phone's provisioning key file): the params written into the template that
''' ninja_configuration names (AprTemplatePath), through NinjaTools.
''' </summary>
Public Class Software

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


    ''' <summary>
    ''' Appends name=value to the query string of a fetch URL: "?" before the first pair, "&amp;" before
    ''' the others.
    ''' </summary>
    Public Shared Sub BuildFetchUrlQS(ByVal qs As StringBuilder, ByVal name As String, ByVal value As String)
        qs.Append(If(qs.Length = 0, "?", "&")).Append(name).Append("=").Append(value)
    End Sub


    ''' <summary>The folder of the scheme's built setups: Setups\&lt;schemeGUID&gt;\ under workFolder.</summary>
    Public Shared Function BuildFolder(ByVal workFolder As String, ByVal schemeGUID As String) As String
        Return Path.Combine(Path.Combine(workFolder, "Setups"), schemeGUID)
    End Function

    ''' <summary>The scheme's last built setup: the newest .exe in its BuildFolder; Nothing when there is none.</summary>
    Public Shared Function LastBuild(ByVal workFolder As String, ByVal schemeGUID As String) As FileInfo
        If schemeGUID = "" Then Return Nothing
        Dim folder As New DirectoryInfo(BuildFolder(workFolder, schemeGUID))
        If Not folder.Exists Then Return Nothing
        Return folder.GetFiles("*.exe").OrderByDescending(Function(f) f.LastWriteTime).FirstOrDefault
    End Function

    Public Const SetupCompilerSetting As String = "SetupCompiler"
    Public Const CodeSignSetting As String = "CodeSign"

    ''' <summary>
    ''' Builds the scheme's setup archiveName.exe into Setups\&lt;schemeGUID&gt;\ under workFolder: the installer
    ''' compiler takes the setup template smallTemplate, the APR (as brandPrefix.apr), the scheme's files and
    ''' the \CompilerValue\ params; the setup is signed when signSoftware. With doDirectDownload,
    ''' NinjaEnterpriseZip is a ZIP of the setup and templateAddress its file name. False with err set when a
    ''' step fails.
    ''' </summary>
    Public Shared Function GenerateNinjaEnterprise_FULL(ByRef err As String, ByRef templateAddress As String, ByVal apr As Byte(), ByVal workFolder As String, ByVal smallTemplate As String,
                                                        ByVal schemeGUID As String, ByVal brandName As String, ByVal enableBrand As Boolean, ByVal brandPrefix As String, ByVal archiveName As String,
                                                        ByVal paramsTypes As String, ByVal softwareFiles As DataTable, ByVal doDirectDownload As Boolean, ByVal signSoftware As Boolean,
                                                        ByRef NinjaEnterpriseZip As Byte()) As Boolean
        If smallTemplate = "" OrElse Not File.Exists(smallTemplate) Then
            err = String.Format("No setup template for the brand ""{0}""!", brandName)
            Return False
        End If

        Dim tempFolder As String = Path.Combine(Path.GetTempPath(), HelpersBrileVia.Common.NewGUID(32))
        Dim filesFolder As String = Path.Combine(tempFolder, "files")
        Directory.CreateDirectory(filesFolder)
        Try
            Dim files As New List(Of String) From {Path.Combine(filesFolder, brandPrefix & ".apr")}
            File.WriteAllBytes(files(0), apr)
            For Each row As DataRow In softwareFiles.Rows
                files.Add(Path.Combine(filesFolder, Path.GetFileName(CStr(row("FileName")))))
                File.WriteAllBytes(files(files.Count - 1), CType(row("FileBytes"), Byte()))
            Next

            Dim script As New StringBuilder
            script.AppendLine("[Setup]")
            script.AppendLine("Template=" & Path.GetFullPath(smallTemplate))
            script.AppendLine("OutputDir=" & tempFolder)
            script.AppendLine("OutputBaseFilename=" & archiveName)
            script.AppendLine("AppName=" & brandName)
            script.AppendLine("AppExeName=" & brandPrefix & ".exe")
            script.AppendLine("SchemeGUID=" & schemeGUID)
            script.AppendLine("Branded=" & If(enableBrand, "1", "0"))
            script.AppendLine("[Defines]")
            For Each aprParam As PhoneParams.AprParam In PhoneParams.StringToAprParams(paramsTypes)
                If aprParam.Name.StartsWith("\CompilerValue\", StringComparison.OrdinalIgnoreCase) Then script.AppendLine(aprParam.Name.Substring(15) & "=" & aprParam.Value)
            Next
            script.AppendLine("[Files]")
            For Each f As String In files
                script.AppendLine(f)
            Next
            Dim scriptPath As String = Path.Combine(tempFolder, "setup.iss")
            File.WriteAllText(scriptPath, script.ToString)

            Dim setupPath As String = Path.Combine(tempFolder, archiveName & ".exe")
            If Not RunTool(err, SetupCompilerSetting, String.Format("""{0}""", scriptPath)) Then Return False
            If signSoftware AndAlso Not RunTool(err, CodeSignSetting, String.Format("sign ""{0}""", setupPath)) Then Return False

            Dim buildFolder As String = Software.BuildFolder(workFolder, schemeGUID)
            Directory.CreateDirectory(buildFolder)
            File.Copy(setupPath, Path.Combine(buildFolder, archiveName & ".exe"), True)

            If doDirectDownload Then
                templateAddress = archiveName & ".zip"
                NinjaEnterpriseZip = Zip(New Dictionary(Of String, Byte()) From {{archiveName & ".exe", File.ReadAllBytes(setupPath)}})
            End If
            Return True
        Catch ex As Exception
            err = ex.Message
            Return False
        Finally
            Directory.Delete(tempFolder, True)
        End Try
    End Function

    ''' <summary>
    ''' Sends the software ZIP (the APR as brandPrefix.apr) as the download brandPrefix.zip. False with err set
    ''' when it fails.
    ''' </summary>
    Public Shared Function GenerateNinjaEnterpriseZip(ByRef err As String, ByVal brandPrefix As String, ByVal apr As Byte()) As Boolean
        Dim softwareZip As Byte()
        Try
            softwareZip = Zip(New Dictionary(Of String, Byte()) From {{brandPrefix & ".apr", apr}})
        Catch ex As Exception
            err = ex.Message
            Return False
        End Try
        HelpersBrileVia.HTTP.ResponseBYTE(softwareZip, brandPrefix & ".zip", HelpersBrileVia.HTTP.ResponseType.application_ZIP)
        Return True
    End Function

    ''' <summary>
    ''' The GPO ZIP: in a folder named as the ZIP, the installer and install.cmd, the start-up script a group
    ''' policy runs on each computer: it runs the installer from the share with the deployment switch unless
    ''' installDir exists.
    ''' </summary>
    Public Shared Function GenerateNinjaEnterpriseGPO(ByVal gpoZipName As String, ByVal installerBuffer As Byte(), ByVal installerName As String, ByVal installDir As String, ByVal deployment As String) As Byte()
        Dim folder As String = Path.GetFileNameWithoutExtension(gpoZipName)
        Dim script As New StringBuilder
        script.Append("@echo off" & vbCrLf)
        script.AppendFormat("if exist ""{0}"" goto :eof{1}", installDir, vbCrLf)
        script.AppendFormat("""%~dp0{0}"" {1}{2}", installerName, deployment, vbCrLf)
        Return Zip(New Dictionary(Of String, Byte()) From {{folder & "/" & installerName, installerBuffer}, {folder & "/install.cmd", Encoding.ASCII.GetBytes(script.ToString)}})
    End Function

    Private Shared Function Zip(ByVal entries As Dictionary(Of String, Byte())) As Byte()
        Using ms As New MemoryStream
            Using archive As New ZipArchive(ms, ZipArchiveMode.Create, True)
                For Each entry As KeyValuePair(Of String, Byte()) In entries
                    Using s As Stream = archive.CreateEntry(entry.Key).Open()
                        s.Write(entry.Value, 0, entry.Value.Length)
                    End Using
                Next
            End Using
            Return ms.ToArray
        End Using
    End Function

    ''' <summary>
    ''' Runs the program the setting names (relative to the working directory) and waits for it. False with
    ''' err set (its error output) when it can't be run or ends with an exit code other than 0.
    ''' </summary>
    Private Shared Function RunTool(ByRef err As String, ByVal toolSetting As String, ByVal arguments As String) As Boolean
        Dim toolPath As String = System.Configuration.ConfigurationManager.AppSettings(toolSetting)
        If toolPath = "" Then
            err = String.Format("The setting ""{0}"" names no program!", toolSetting)
            Return False
        End If
        Dim psi As New ProcessStartInfo(Path.GetFullPath(toolPath), arguments) With {.UseShellExecute = False, .CreateNoWindow = True, .RedirectStandardError = True}
        Using p As Process = Process.Start(psi)
            Dim errorOutput As String = p.StandardError.ReadToEnd
            p.WaitForExit()
            If p.ExitCode <> 0 Then
                err = String.Format("{0}: {1}", Path.GetFileName(toolPath), errorOutput.Trim)
                Return False
            End If
        End Using
        Return True
    End Function

End Class

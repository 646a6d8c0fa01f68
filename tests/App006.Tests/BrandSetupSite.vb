Imports System.IO
Imports System.Web
Imports HelpersBrileVia

''' <summary>
''' What the setup builder page needs of the site: in its working directory the installer compiler and
''' signing stand-ins under tools/ (as web.config names them), two setup templates of the brand "ninja"
''' (6.5.3 and 6.6.0) and the APR template of the default configuration row; a scheme of brand 1 with its
''' firmware params and a file.
''' </summary>
Partial Public Class Site

    Public Const Templates As String = "C:\NinjaAutoprovAppData\Templates\"

    Private Shared _setupBuilder As Boolean

    ''' <summary>The site, prepared for the setup builder (once).</summary>
    Public Shared Function SetupBuilder() As Site
        Dim s As Site = Current
        If Not _setupBuilder Then
            Directory.CreateDirectory("tools")
            Directory.CreateDirectory(Templates)
            For Each f In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.exe")
                File.Copy(f, Path.Combine("tools", Path.GetFileName(f)), True)
            Next
            MakeTemplate("ninja_setup_653.exe", "6.5.3", "6.5.3.1")
            MakeTemplate("ninja_setup_660.exe", "6.6.0", "6.6.0.2")
            File.WriteAllText("c:\xwcg\xwcg_template.apr", "[APR]" & vbCrLf)
            s.CheckDefaultConfig()
            _setupBuilder = True
        End If
        Return s
    End Function

    Private Shared Sub MakeTemplate(name As String, version As String, build As String)
        Dim args As String = String.Format("/template ""{0}"" {1} {2}", Path.GetFullPath(Path.Combine(Templates, name)), version, build)
        Process.Start(New ProcessStartInfo(Path.GetFullPath("tools/SetupCompiler.exe"), args) With {.UseShellExecute = False}).WaitForExit()
    End Sub

    Public Sub CheckDefaultConfig()
        NewContext()
        HelpersAutoprov.Queries.CheckDB.CheckDefaultConfig()
    End Sub

    ''' <summary>The scheme (brand 1) with its firmware params (type 9) and the file logo.png; its builds removed.</summary>
    Public Sub SaveBrandScheme(schemeGUID As String, isBrand As Boolean, firmwareParams As String)
        NewContext()
        Queries2.Schemes.Save(schemeGUID, "brand setup test", 1, If(isBrand, 1, 0), "", 0, 0, 0, AutoprovConsts.Polls.none, 1, "", 0, "", 0, Date.Today, 0, 0, 0, 0, AutoprovConsts.fetchUrlSequence.PrimaryFirst, 0, True)
        Queries2.Params.Save(schemeGUID.Substring(0, 31) & "f", schemeGUID, 1, AutoprovConsts.ParamsTypes.Firmware, "", firmwareParams, 0, 0, True)
        SQL2.SaveRow("ninja_files", New ArrayList From {New SQL2.FieldValue("GUID", schemeGUID.Substring(0, 31) & "a"), New SQL2.FieldValue("SchemeGUID", schemeGUID),
                     New SQL2.FieldValue("FileName", "logo.png"), New SQL2.FieldValue("FileSize", 3), New SQL2.FieldValue("FileBytes", New Byte() {1, 2, 3})}, "GUID", schemeGUID.Substring(0, 31) & "a", False)
        If Directory.Exists("C:/NinjaAutoprovAppData/Setups/" & schemeGUID) Then Directory.Delete("C:/NinjaAutoprovAppData/Setups/" & schemeGUID, True)
    End Sub

End Class

' Stand-in for the installer compiler the setup builder runs (HelpersAutoprov.Software.GenerateNinjaEnterprise_FULL).
' It is not that compiler and makes no working installer. Two uses:
'   SetupCompiler.exe <script>
'       builds the setup the script describes: the setup template's bytes (so the setup keeps the template's
'       version resource), followed by a ZIP of the script's files and a setup.ini holding the script's
'       [Setup] values (but Template and OutputDir) and its [Defines].
'   SetupCompiler.exe /template <out.exe> <version> <build>
'       makes a setup template: a small .exe whose version resource carries the product version <version>
'       and the file version <build> (as x.x.x.x).
' The script: [Setup] (Template, OutputDir, OutputBaseFilename and other name=value lines), [Defines]
' (name=value lines) and [Files] (one path a line). Exit code 0 on success, else 1 with the error on stderr.
Imports System.IO.Compression
Imports System.Reflection
Imports System.Reflection.Emit

Module Program

    Function Main(args As String()) As Integer
        Try
            If args.Length = 4 AndAlso args(0) = "/template" Then
                MakeTemplate(args(1), args(2), args(3))
            ElseIf args.Length = 1 Then
                Compile(args(0))
            Else
                Console.Error.WriteLine("usage: SetupCompiler <script> | SetupCompiler /template <out.exe> <version> <build>")
                Return 1
            End If
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
    End Function

    Sub Compile(scriptPath As String)
        Dim setup As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim files As New List(Of String)
        Dim ini As New Text.StringBuilder
        Dim section As String = ""
        For Each line As String In File.ReadAllLines(scriptPath)
            If line.Trim = "" Then Continue For
            If line.StartsWith("[") Then
                section = line.Trim
                If section <> "[Files]" Then ini.AppendLine(section)
            ElseIf section = "[Files]" Then
                files.Add(line)
            Else
                Dim name As String = line.Substring(0, line.IndexOf("="))
                If section = "[Setup]" Then setup(name) = line.Substring(name.Length + 1)
                If section <> "[Setup]" OrElse (name <> "Template" AndAlso name <> "OutputDir") Then ini.AppendLine(line)
            End If
        Next

        Dim template As Byte() = File.ReadAllBytes(setup("Template"))
        Using out As New FileStream(Path.Combine(setup("OutputDir"), setup("OutputBaseFilename") & ".exe"), FileMode.Create)
            out.Write(template, 0, template.Length)
            ' Entries after the template keep offsets from the file's start, so the setup reads as a ZIP.
            Using zip As New ZipArchive(out, ZipArchiveMode.Create, True)
                For Each f As String In files
                    Using s As Stream = zip.CreateEntry(Path.GetFileName(f)).Open()
                        Dim bytes As Byte() = File.ReadAllBytes(f)
                        s.Write(bytes, 0, bytes.Length)
                    End Using
                Next
                Using w As New StreamWriter(zip.CreateEntry("setup.ini").Open())
                    w.Write(ini.ToString)
                End Using
            End Using
        End Using
    End Sub

    Sub MakeTemplate(outPath As String, version As String, build As String)
        Dim fullPath As String = Path.GetFullPath(outPath)
        Dim fileName As String = Path.GetFileName(fullPath)
        Dim ab As AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName(Path.GetFileNameWithoutExtension(fileName)), AssemblyBuilderAccess.Save, Path.GetDirectoryName(fullPath))
        ab.SetCustomAttribute(New CustomAttributeBuilder(GetType(AssemblyInformationalVersionAttribute).GetConstructor({GetType(String)}), {version}))
        ab.SetCustomAttribute(New CustomAttributeBuilder(GetType(AssemblyFileVersionAttribute).GetConstructor({GetType(String)}), {build}))
        ab.DefineVersionInfoResource()
        Dim tb As TypeBuilder = ab.DefineDynamicModule(fileName, fileName).DefineType("Setup")
        Dim main As MethodBuilder = tb.DefineMethod("Main", MethodAttributes.Public Or MethodAttributes.Static, Nothing, Type.EmptyTypes)
        main.GetILGenerator().Emit(OpCodes.Ret)
        tb.CreateType()
        ab.SetEntryPoint(main)
        ab.Save(fileName)
    End Sub

End Module

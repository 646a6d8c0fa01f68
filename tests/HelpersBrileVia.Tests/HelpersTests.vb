Imports System.IO
Imports HelpersBrileVia

Public Class HelpersTests

    <Fact>
    Public Sub UploadFile_NameWithoutExtension_IsNotSet()
        ' A name without an extension gives NotSet through both constructors, while the extension
        ' match ignores case and the path before the name.
        Assert.Equal(Structures.UploadFile.FileTypes.NotSet, New Structures.UploadFile("", "README", "").FileType)
        Assert.Equal(Structures.UploadFile.FileTypes.NotSet, New Structures.UploadFile("", "README", "", {1, 2}, Nothing).FileType)
        Assert.Equal(Structures.UploadFile.FileTypes.pdf, New Structures.UploadFile("", "C:\docs\a.PDF", "").FileType)
    End Sub

    <Fact>
    Public Sub DateToUnixTimestamp_CountsSecondsFromTheEpochInUtc()
        ' Midnight UTC on 2 Jan 1970 is one day after the epoch: 86400 seconds.
        Assert.Equal(86400, Converts.DateToUnixTimestamp(New DateTime(1970, 1, 2, 0, 0, 0, DateTimeKind.Utc)))
        Dim local As New DateTime(2021, 1, 15, 12, 0, 0, DateTimeKind.Local)
        ' A local time is converted to UTC before counting, so the expected value is worked out
        ' the same way.
        Assert.Equal(CInt((local.ToUniversalTime - New DateTime(1970, 1, 1)).TotalSeconds), Converts.DateToUnixTimestamp(local))
    End Sub

    <Fact>
    Public Sub StringToMemoryStream_CanBeReadBack()
        ' The non-ASCII text has to come back intact under StreamReader's default UTF-8 decoding.
        Using reader As New StreamReader(InOut.StringToMemoryStream("zażółć"))
            Assert.Equal("zażółć", reader.ReadToEnd)
        End Using
    End Sub

    <Fact>
    Public Sub jQueryAjax_CompleteCodeGetsTheStatusText()
        ' The call run by node with a $.ajax that completes at once, as jQuery calls complete(xhr, status).
        Dim script As String = "var $ = { ajax: function(o) { o.complete({}, 'success'); } }; " &
            jQuery.jQueryAjax("x.aspx", 0, "", "", "", "console.log(status);").ToString
        ' Node runs the generated call against the stub $, whose ajax calls complete at once with
        ' status "success", so the complete code prints that status.
        Dim p As Process = Process.Start(New ProcessStartInfo("node", "-e """ & script & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim output As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Assert.Equal("success", output.Trim)
    End Sub

End Class

''' <summary>services.aspx (HelpersAutoprov.ServicesHandler as the site's web.config maps it): the reloads and the licence sync.</summary>
Public Class ServicesTests

    Private Shared ReadOnly Db As Site = Site.Current

    <Fact>
    Public Sub Reloads_RefreshThePollDataAndProfilesTheSiteCaches()
        ' The site is unlicensed, and this test's Q6S schemes are cleared so the new GUID cannot
        ' already be in a cache.
        Db.UseLicence(Nothing)
        Db.Execute("DELETE FROM ninja_schemes WHERE Description LIKE 'Q6S%'")
        Dim guid As String = Db.AddScheme("Q6S one", "q6sone")
        For Each service In {Tuple.Create("polls_reload", "Application_PollData"), Tuple.Create("profiles_reload", "Application_Profiles")}
            Assert.DoesNotContain(guid, Db.CachedSchemes(service.Item2))
            ' The body {} is not Nothing, so Send makes this an empty POST rather than a GET.
            Assert.Equal(200, Db.Send("services.aspx", service.Item1, {}, "").Status)
            Assert.Contains(guid, Db.CachedSchemes(service.Item2))
        Next
    End Sub

    <Fact>
    Public Sub SyncRequest_ToAnUnlicensedSite_IsRefused()
        Db.UseLicence(Nothing)
        Dim request As New AutoprovLibs.v2.Structures.Sync.SyncRequest With {.RequestType = HelpersAutoprov.Enums.Sync.RequestType.SendLicensesSyncRequest,
                                                                               .TimeStamp = #12/31/1899#, .RequestServer = "", .TargetServer = ""}
        ' An unlicensed site must refuse the sync request with 403 and send no body.
        Dim r = Db.Send("services.aspx", "sync_lic", HelpersBrileVia.Data.SerializeObject(request, True, ""), "")
        Assert.Equal(403, r.Status)
        Assert.Empty(r.Body)
    End Sub

End Class

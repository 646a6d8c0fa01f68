Imports System.IO
Imports System.Web
Imports AutoprovLibs.v1
Imports AutoprovLibs.v2.Structures
Imports HelpersBrileVia

''' <summary>The licence sync between a primary and its fallback, each behind its own licence.</summary>
Public Class SyncTests

    <Fact>
    Public Sub Fallback_FetchesThePrimarysLicenceRows_OverHttp()
        ' The callback runs in this test's own domain, which becomes the fallback of the primary
        ' holding phone 555-0007.
        SyncSites.WithPrimary("555-0007",
            Sub(primaryURL, key)
                SyncSites.StartSite(SyncSites.FallbackDb, SyncSites.FallbackLicense(primaryURL))
                Dim config As Config = AutoprovLibs.v2.Config.GetConfig(True)
                ' The site starts with no sync entry, so one is added through the config, starting
                ' from 31 Dec 1899; the last assertion expects a successful sync to move it to
                ' TimeStampUpdatedTo.
                config.ServerSyncs.Add(New Config.ServerSync With {.Enabled = True, .Type = Sync.SyncType.PhoneLicenses, .TimeStamp = #12/31/1899#})
                AutoprovLibs.v2.Config.SaveConfig(config)
                ' This pre-existing "gone" phone row shares its GUID with the primary's delete
                ' row, so it is expected to be removed during the sync.
                SQL2.SaveRow("ninja_keys_license_codes_phoneids", New ArrayList From {New SQL2.FieldValue("LicenseKey", key), New SQL2.FieldValue("PhoneId", "gone")}, "GUID", "G0000000000000000000000000000001", False)

                ' Single holds because the fallback licence lists exactly one primary.
                Dim result As Sync.SyncResult = dbSync.PhoneLicensing.SyncLicenses().Single

                Assert.Empty(result.Errors)
                Assert.Equal(SyncSites.PrimaryGUID, result.TargetServer.GUID)
                ' One row each of codes, params, phone ids and deletes, with no update errors,
                ' matches what SaveKeyWithPhone wrote on the primary.
                Assert.Equal(New Integer() {1, 1, 1, 1, 0}, {result.CountLicenseCodes, result.CountLicenseCodesParams, result.CountLicenseCodesPhoneIDs, result.CountLicenseCodesPhoneIDsDeletes, result.CountUpdateErrors})
                Dim keys As New KeysLicense(0, "", "ninja_keys_license_codes", "ninja_keys_license_codes_phoneids", "ninja_keys_license_codes_params")
                ' The key is read back from the fallback's database, this domain's site.
                Dim jk As KeysLicense.Autoprovisioning.JugglerKey = New KeysLicense.Autoprovisioning().GetJugglerKey(key)
                Assert.True(jk.IsActive)
                Assert.Equal("555-0007", jk.PhoneIDs.Single.PhoneID)
                Assert.Equal(HelpersAutoprov.Enums.PhoneStatus.Unregistered, jk.PhoneIDs.Single.PhoneStatus)
                Assert.Equal(result.TimeStampUpdatedTo, AutoprovLibs.v2.Config.GetConfig(True).ServerSyncs.Single.TimeStamp)
            End Sub)
    End Sub

    <Fact>
    Public Sub Fallback_WithAPrimaryDown_SyncsTheOthers_AndKeepsTheSyncTime()
        SyncSites.WithPrimary("555-0009",
            Sub(primaryURL, key)
                Dim license As HelpersAutoprov.XLicense.Lic = SyncSites.FallbackLicense(primaryURL)
                ' Nothing is expected to listen on loopback port 1, so the sync with this second
                ' primary fails.
                license.PrimaryServers.Add(New HelpersAutoprov.XLicense.LicPrimaryServer With {.Enabled = True, .ServerGUID = "P0000000000000000000000000000002", .AutoprovURL = "http://127.0.0.1:1/"})
                SyncSites.StartSite(SyncSites.FallbackDb, license, "<ServerSyncs><ServerSync><Enabled>true</Enabled><Type>151</Type><TimeStamp>1899-12-31T00:00:00</TimeStamp></ServerSync></ServerSyncs>")

                ' The assertions rely on the results following the PrimaryServers order: the
                ' reachable primary first, the unreachable one second.
                Dim results As List(Of Sync.SyncResult) = dbSync.PhoneLicensing.SyncLicenses()

                Assert.Equal(1, results(0).CountLicenseCodes)
                Assert.Equal(Sync.ErrorType.Exception, results(1).Errors.Single.ErrorType)
                ' The working primary's code still arrives, but because one primary failed, the
                ' stored sync time stays at its starting value.
                Assert.Equal(#12/31/1899#, AutoprovLibs.v2.Config.GetConfig(True).ServerSyncs.Single.TimeStamp)
            End Sub)
    End Sub

    <Fact>
    Public Sub BackgroundSync_StartedWithTheSite_WhenItsConfigEntryIsOn()
        Dim primaryURL As String = String.Format("http://127.0.0.1:{0}/", New Random().Next(20000, 30000))
        ' The two entries differ only in Enabled; both run as a background task every minute and
        ' save their XML results under SyncResults/.
        Dim entry = Function(enabled As Boolean) String.Format("<ServerSyncs><ServerSync><Enabled>{0}</Enabled><Type>151</Type><TimeStamp>1899-12-31T00:00:00</TimeStamp><IsBgTask>true</IsBgTask>" &
                                                               "<BgTaskTimerInMinutes>1</BgTaskTimerInMinutes><SaveXmlResults>true</SaveXmlResults><XmlResultsFolder>SyncResults/</XmlResultsFolder></ServerSync></ServerSyncs>", enabled.ToString.ToLower)
        ' Each site gets its own domain, so the three sites keep separate application state.
        Dim domains As AppDomain() = {"primary", "off", "on"}.Select(Function(name) AppDomain.CreateDomain(name, Nothing, AppDomain.CurrentDomain.SetupInformation)).ToArray
        Try
            Dim primary As SyncSites.PeerSite = SyncSites.PeerSite.Create(domains(0))
            primary.Start(primaryURL, SyncSites.PrimaryDb, "")
            primary.SaveKeyWithPhone("555-0008")
            Dim off As SyncSites.PeerSite = SyncSites.PeerSite.Create(domains(1))
            ' The "_off" suffix gives the disabled fallback its own database.
            off.StartFallback(SyncSites.FallbackDb & "_off", primaryURL, entry(False))
            ' started last: the working directory (config file and results folder) is this site's
            Dim [on] As SyncSites.PeerSite = SyncSites.PeerSite.Create(domains(2))
            [on].StartFallback(SyncSites.FallbackDb, primaryURL, entry(True))

            ' The relative path resolves against the working directory, which the "on" site set
            ' when it started last.
            Dim results As New DirectoryInfo("SyncResults")
            Dim until As Date = Now.AddSeconds(90)
            ' With a one-minute timer, the loop polls every second for up to 90 seconds and stops
            ' as soon as a results file exists.
            While Not (results.Exists AndAlso results.GetFiles.Length > 0) AndAlso Now < until
                Threading.Thread.Sleep(1000)
                results.Refresh()
            End While
            Assert.Equal(1, [on].LicenceCodes())
            Assert.Contains("<CountLicenseCodes>1</CountLicenseCodes>", File.ReadAllText(results.GetFiles.Single.FullName))
            ' The fallback whose entry is disabled must not have synced anything.
            Assert.Equal(0, off.LicenceCodes())
            primary.Stop()
        Finally
            For Each domain In domains
                ' Unloading the domains also ends the peers' serve threads.
                AppDomain.Unload(domain)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub SyncRequest_ForAnotherServer_OrOfAnotherType_OrToAnUnlicensedSite_IsRefused()
        SyncSites.StartSite(SyncSites.PrimaryDb, SyncSites.PrimaryLicense(""))
        ' refused serializes a request with the shared salt key, feeds the bytes to the primary's
        ' receive path and returns the error types reported.
        Dim refused = Function(target As String, requester As String, type As HelpersAutoprov.Enums.Sync.RequestType)
                          Dim request As New Sync.SyncRequest With {.RequestType = type, .TargetServer = target, .RequestServer = requester, .TimeStamp = #12/31/1899#}
                          Dim bytes As Byte() = Data.SerializeObject(request, True, SyncSites.SaltKey)
                          Return dbSync.PhoneLicensing.ReceiveSyncRequest(New MemoryStream(bytes), bytes.Length).Errors.Select(Function(x) x.ErrorType).ToArray
                      End Function
        Const send As HelpersAutoprov.Enums.Sync.RequestType = HelpersAutoprov.Enums.Sync.RequestType.SendLicensesSyncRequest

        ' The baseline request passes: its target is this primary, its requester is the fallback
        ' named in the licence, and its type is SendLicensesSyncRequest.
        Assert.Empty(refused(SyncSites.PrimaryGUID, SyncSites.FallbackGUID, send))
        ' Each of the next checks changes one field of the baseline and expects exactly one
        ' matching error.
        Assert.Equal({Sync.ErrorType.Target_server_does_not_match}, refused(SyncSites.FallbackGUID, SyncSites.FallbackGUID, send))
        Assert.Equal({Sync.ErrorType.Request_server_does_not_match}, refused(SyncSites.PrimaryGUID, "other", send))
        Assert.Equal({Sync.ErrorType.Wrong_request_type}, refused(SyncSites.PrimaryGUID, SyncSites.FallbackGUID, HelpersAutoprov.Enums.Sync.RequestType.ReceiveLicensesSyncRequest))
        ' Once the application licence is replaced, the same request fails at conversion, before
        ' any field is checked.
        HttpContext.Current.Application("Application_License") = New HelpersAutoprov.XLicense.Lic(False, True, "")
        Assert.Equal({Sync.ErrorType.Could_not_convert_incoming_data_to_SyncRequest_object}, refused(SyncSites.PrimaryGUID, SyncSites.FallbackGUID, send))
    End Sub

End Class

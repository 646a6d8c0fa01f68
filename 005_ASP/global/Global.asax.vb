Namespace ASP

    ''' <summary>The site's HttpApplication: its start reads the config, sets the DB connections and checks the tables.</summary>
    Public Class global_asax
        Inherits HttpApplication

        ''' <summary>
        ''' Reads the config file (written with defaults when missing), sets the DB connections it lists,
        ''' checks the tables, the default configuration and agent when the config asks for it, and fills
        ''' the application variables the site reads. The licence is the one already in the application
        ''' state, else the site's own (unlicensed) one.
        ''' </summary>
        Protected Sub Application_Start(sender As Object, e As EventArgs)
            HelpersAutoprov.Application.SetDbConnectionsII(True)
            HelpersAutoprov.Application.SetApplicationGlobalVariable("Application_NinjaToolsHelper", False)
            HelpersAutoprov.Application.SetApplicationGlobalVariable("Application_License", False)

            Dim license As HelpersAutoprov.XLicense.Lic = HelpersAutoprov.Application.GetApplicationGlobalVariable("Application_License")
            If AutoprovLibs.v2.Config.GetConfig(False).AppCheckDB Then
                HelpersAutoprov.Queries.CheckDB.CheckDbTables(license.serverType, license.Licensing.Enabled, license.Licensing.UseInternRequest)
                HelpersAutoprov.Queries.CheckDB.CheckDefaultConfig()
                HelpersAutoprov.Queries.CheckDB.CheckDefaultAgent()
            End If

            For Each varName As String In {"AppAllowCloseDbConnection", "Application_Context",
                                           "Application_AutoBackup", "Application_AutoBackupTimer", "Application_PollCounterTimer",
                                           "Application_PollData", "Application_BrandParamSalts", "Application_Profiles"}
                HelpersAutoprov.Application.SetApplicationGlobalVariable(varName, True)
            Next

            ' the licence sync in the background, as the config's PhoneLicenses entry asks for it
            Dim sync As AutoprovLibs.v2.Structures.Config.ServerSync = AutoprovLibs.v2.Config.GetConfig(False).ServerSyncs.Find(Function(x) x.Type = AutoprovLibs.v2.Structures.Sync.SyncType.PhoneLicenses)
            If sync IsNot Nothing AndAlso sync.Enabled AndAlso sync.IsBgTask Then
                Dim context As HttpContext = HelpersAutoprov.Application.GetApplicationGlobalVariable("Application_Context")
                Dim period As TimeSpan = TimeSpan.FromMinutes(sync.BgTaskTimerInMinutes)
                _licenceSync = New Threading.Timer(Sub() SyncLicenses(context, sync), Nothing, period, period)
            End If
        End Sub

        ''' <summary>The timer of the background licence sync (Nothing when the config does not ask for it).</summary>
        Private Shared _licenceSync As Threading.Timer

        ''' <summary>
        ''' One run of the licence sync outside a request, in the site's own context; with SaveXmlResults, its
        ''' results as an XML file in XmlResultsFolder. A failed run is logged, and the next one comes on time.
        ''' </summary>
        Private Shared Sub SyncLicenses(context As HttpContext, sync As AutoprovLibs.v2.Structures.Config.ServerSync)
            Try
                HttpContext.Current = context
                Dim results As List(Of AutoprovLibs.v2.Structures.Sync.SyncResult) = HelpersAutoprov.dbSync.PhoneLicensing.SyncLicenses()
                If sync.SaveXmlResults Then
                    IO.Directory.CreateDirectory(sync.XmlResultsFolder)
                    HelpersBrileVia.Data.GenericToXML(results, "SyncResults").Save(IO.Path.Combine(sync.XmlResultsFolder, String.Format("sync_lic_{0:yyyyMMdd_HHmmss}.xml", Now)))
                End If
            Catch ex As Exception
                HelpersBrileVia.Log.WriteLog("SyncLicenses", ex.Message)
            End Try
        End Sub

    End Class

End Namespace

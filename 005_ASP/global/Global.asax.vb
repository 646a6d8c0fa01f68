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
        End Sub

    End Class

End Namespace

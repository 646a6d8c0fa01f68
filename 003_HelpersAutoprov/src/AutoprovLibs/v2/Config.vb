Imports HelpersAutoprov
Imports System.IO
Imports System.Xml

Namespace Global.AutoprovLibs.v2
    Public Class Config

        Public Shared Function GetConfigFilePath() As String
            Return "C:\NinjaAutoprovAppData\config.ini"
        End Function

        ''' <summary>
        ''' Returns True only if both the file write and the cache update succeed; any exception is
        ''' swallowed and yields False. The cache step needs HttpContext.Current, so without a
        ''' request context the file can be written and False still returned.
        ''' </summary>
        Public Shared Function SaveConfig(ByVal configObj As Structures.Config) As Boolean
            Try
                Dim xml As XmlDocument = HelpersBrileVia.Data.GenericToXML(Of Structures.Config)(configObj, Consts.Config.ConfigGeneral.ConfigXmlRoot)
                xml.Save(GetConfigFilePath)

                Dim context As System.Web.HttpContext = System.Web.HttpContext.Current
                Dim application As System.Web.HttpApplicationState = context.Application
                application.Item(Consts.Config.ConfigAppVariables.configObj) = configObj

                Return True
            Catch ex As Exception
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Needs a current HTTP context, because it reads and writes the application cache before
        ''' any file access.
        ''' </summary>
        Public Shared Function GetConfig(ByVal forceReadFromFile As Boolean) As Structures.Config
            Dim context As System.Web.HttpContext = System.Web.HttpContext.Current
            Dim application As System.Web.HttpApplicationState = context.Application

            Dim configObj As Structures.Config = CType(application.Item(Consts.Config.ConfigAppVariables.configObj), Structures.Config)
            Dim configPath As String = GetConfigFilePath()

            ' The two flags differ on purpose: a missing file sets both, so no backup is made,
            ' while a file that exists but cannot be parsed keeps success True and is still backed
            ' up before defaults replace it.
            Dim failed As Boolean = False
            Dim success As Boolean = True

            ' A cached object is returned unchanged unless forceReadFromFile is set. The backup
            ' check below still runs on every call.
            If configObj Is Nothing Or forceReadFromFile Then
                If Not (New System.IO.FileInfo(configPath).Exists) Then
                    'file is not exists
                    failed = True
                    success = False
                Else
                    'read file
                    Try
                        Dim fileContents As String = HelpersBrileVia.InOut.ReadTextData(configPath, "")
                        configObj = HelpersBrileVia.Data.XMLtoGeneric(Of Structures.Config)(fileContents, Consts.Config.ConfigGeneral.ConfigXmlRoot)
                        ' Deserialization that yields Nothing is treated the same as a thrown
                        ' exception.
                        If (configObj Is Nothing) Then
                            failed = True
                        End If
                    Catch ex As Exception
                        failed = True
                    End Try
                End If
            End If

            ' The backup name replaces the last extension: config.ini becomes config.bkp.ini in
            ' the same folder. An existing backup is never overwritten, so it keeps the first copy
            ' seen.
            If success Then
                'create backup file
                Dim backupFilePath As String = String.Format("{0}.bkp.ini", configPath.Substring(0, configPath.LastIndexOf(".")))

                If Not (New System.IO.FileInfo(backupFilePath).Exists) Then
                    'backupfile not exists
                    File.Copy(configPath, backupFilePath, True)
                End If
            End If


            If failed Then
                'create default config
                configObj = CreateNewDefaultConfig()
            End If

            ' Whatever was chosen (cached, loaded or default) is stored back, so later calls skip
            ' the file.
            application.Item(Consts.Config.ConfigAppVariables.configObj) = configObj

            Return configObj
        End Function

        ''' <summary>
        ''' Starts with no database connections and one disabled phone-license sync entry that is
        ''' not a background task.
        ''' </summary>
        Private Shared Function CreateNewDefaultConfig() As Structures.Config
            Dim ServerSyncs As New List(Of Structures.Config.ServerSync)
            ServerSyncs.Add(New Structures.Config.ServerSync With {.Enabled = False,
                                 .Type = Structures.Sync.SyncType.PhoneLicenses,
                                 .TimeStamp = Consts.Config.Sync.PhoneLicenses.TimeStamp,
                                 .Description = Consts.Config.Sync.PhoneLicenses.Description,
                                 .IsBgTask = False, .BgTaskTimerInMinutes = 2, .SaveXmlResults = False,
                                 .XmlResultsFolder = Consts.Config.Sync.PhoneLicenses.XmlResultsFolder})

            Dim defaultConfig As New Structures.Config With {.AppInit = False,
                                                      .AppCheckDB = True,
                                                      .dbConnections = New List(Of Structures.Config.dbConnection),
                                                      .AutoBackup = False,
                                                      .AutoBackupTimer = 0,
                                                      .PollCounterTimer = 120,
                                                      .DbBackupEnabled = True, .DbBackupTimer = 1440, .DbBackupMaxCount = 10,
                                                      .LogLicenseValidation = False, .LogSoftwareSign = False, .LogSoftwarePatchInfo = False,
                                                      .ServerSyncs = ServerSyncs
            }

            ' The result of SaveConfig is ignored, so the default is returned even if it could not
            ' be written.
            SaveConfig(defaultConfig)

            Return defaultConfig
        End Function
        Public Class GenericConverters

            ''' <summary>
            ''' Converts dbConnectionLight to generic List(Of dbConnection)
            ''' </summary>
            Public Shared Function ConvertDbConnections(ByVal forceReadFromFile As Boolean) As List(Of HelpersBrileVia.SQL2.DB_Connection)
                Dim configObj As Structures.Config = Config.GetConfig(forceReadFromFile)

                Dim genericList As New List(Of HelpersBrileVia.SQL2.DB_Connection)

                If Not configObj Is Nothing Then
                    For Each connObj As Structures.Config.dbConnection In configObj.dbConnections
                        ' Each entry's Type is cast directly to the helper enum, so stored numeric
                        ' values must match that enum's members.
                        genericList.Add(New HelpersBrileVia.SQL2.DB_Connection(connObj.Index, connObj.ID, CType(connObj.Type, HelpersBrileVia.SQL2.dbTypes), connObj.ConnectionString))
                    Next
                End If
                Return genericList
            End Function

        End Class

    End Class
End Namespace

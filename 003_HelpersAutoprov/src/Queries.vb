' Checks the database tables for the configured provider and, on a primary server, seeds starting
' data into them. CheckDbTables is the entry point: it dispatches on GetDbType to a
' provider-specific CheckDB, and the MySQL one hands a column list for each table to
' SQL2.CheckDBTable. A primary server then looks for a shipped base configuration file when the
' scheme, parameter and message tables hold no rows at all, and copies account login data into the
' credentials table. The outcome of the base configuration check is kept in two shared fields that
' other code reads through read-only properties. CheckDefaultConfig and CheckDefaultAgent are
' public and called on their own; each inserts one starting row only when its count query returns
' zero.
Imports System.Web
Imports HelpersBrileVia
Imports HelpersBrileVia.SQL2

Partial Public Class Queries
    Partial Public Class CheckDB
        ''' <summary>
        ''' Set to True only by CheckBasicConfiguration, and nothing in this class sets it back to
        ''' False, so once raised it stays raised for the life of the shared class state.
        ''' </summary>
        Private Shared pImportBaseConfiguration As Boolean
        ''' <summary>
        ''' Holds the raw bytes of base_configuration.bin when a non-empty file was read; remains
        ''' Nothing otherwise, so readers should check ImportBaseConfiguration first.
        ''' </summary>
        Private Shared pBaseConfigurationData As Byte()

        Public Shared ReadOnly Property ImportBaseConfiguration As Boolean
            Get
                Return pImportBaseConfiguration
            End Get
        End Property

        ''' <summary>
        ''' Returns the shared array itself, so a caller that changes its bytes changes what every
        ''' later reader sees.
        ''' </summary>
        Public Shared ReadOnly Property BaseConfigurationData As Byte()
            Get
                Return pBaseConfigurationData
            End Get
        End Property

        ''' <summary>
        ''' Always returns True whatever the checks find; the return value of
        ''' UpdateAccountCredentials is not passed on. The licensing flags only reach the MySQL
        ''' branch, and the OleDB and SQLite checks take no arguments.
        ''' </summary>
        Public Shared Function CheckDbTables(ByVal serverType As XLicense.Enums.ServerType,
                                             ByVal licensingEnabled As Boolean,
                                             ByVal licensingUseInternRequest As Boolean) As Boolean
            ' A database type matching none of the three cases skips the table checks but still
            ' falls through to the primary-server seeding below.
            Select Case GetDbType()
                Case dbTypes.MySQL
                    MySQL.CheckDB(licensingEnabled, licensingUseInternRequest)
                Case dbTypes.OleDB
                    OleDB.CheckDB()
                Case dbTypes.SQLite
                    SQLite.CheckDB()
            End Select

            ' Seeding runs after the table checks, so the tables it counts, reads and writes have
            ' already been passed through the provider's CheckDB. Secondary servers get no seeding
            ' here.
            If serverType = XLicense.Enums.ServerType.Primary Then
                CheckBasicConfiguration()
                UpdateAccountCredentials()
            End If

            Return True
        End Function

        ''' <summary>
        ''' Check Basic Configuration
        ''' </summary>
        ''' <remarks></remarks>
        Private Shared Sub CheckBasicConfiguration()
            ' The counts of all three tables are summed, so the import is offered only when every
            ' one of them is empty. Example: schemes 0, params 3, messages 0 gives cnt 3, and no
            ' file is read.
            Dim cnt As Integer = 0

            For Each dbTable As AutoprovConsts.dbTables In {AutoprovConsts.dbTables.ninja_schemes,
                                                            AutoprovConsts.dbTables.ninja_params,
                                                            AutoprovConsts.dbTables.ninja_messages}

                ' Unlike CheckDefaultConfig, no Deleted=0 filter is passed here.
                cnt += SELECT_COUNT_FROM_TABLE(DB.GetTableName(dbTable), "")
            Next

            If cnt = 0 Then
                ' HttpContext.Current is dereferenced directly, so this needs a live HTTP request;
                ' the path is a plain concatenation and relies on PhysicalApplicationPath ending
                ' with a separator.
                Dim bcFilePath As String = String.Format("{0}App_Data\base_configuration.bin",
                                                         HttpContext.Current.Request.PhysicalApplicationPath
                                                        )
                Dim bcData As Byte() = InOut.FileToByteArray(String.Empty, bcFilePath)

                ' A missing or zero-length file leaves both shared fields as they were, so no
                ' import is signalled.
                If bcData IsNot Nothing AndAlso bcData.Length > 0 Then
                    'Signals SvcSendService.vb, to Import the Base Configuration
                    pImportBaseConfiguration = True

                    pBaseConfigurationData = bcData
                End If
            End If
        End Sub

        ''' <summary>
        ''' Update old Account password (ninja_accounts) > new Account password (ninja_account_credentials)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function UpdateAccountCredentials() As Boolean
            ' Stays False when every account already has a credential row or the legacy columns
            ' are gone, because SaveMultiRow is then not called.
            Dim bRet As Boolean = False

            Dim dbTableNinjaAccounts As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts)
            Dim dbTableNinjaAccountCredentials As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials)

            ' Both tables are loaded whole and matched in memory, so the lookup below costs one
            ' DataTable.Select per account rather than a query per account.
            Dim ninjaAccounts As DataTable = SELECT_FROM_TABLE(dbTableNinjaAccounts, "", 0)
            Dim ninjaAccountCredentials As DataTable = SELECT_FROM_TABLE(dbTableNinjaAccountCredentials, "", 0)

            Dim list As New ArrayList

            ' An account is copied only if no credential row carries its GUID as AccountGUID.
            ' Example: accounts A and B with one credential row for A queues only B. Accounts that
            ' already have any credential row are left alone, which makes a repeated run add
            ' nothing new.
            For Each row As DataRow In ninjaAccounts.Rows
                'No Credential found, check for add
                If ninjaAccountCredentials.Select(String.Format("AccountGUID='{0}'", row("GUID"))).Length = 0 Then
                    'We match DisplayName,Username,AuthUsername,Password only for performance reasons, >
                    'not to check technically every single not existend row field
                    If ninjaAccounts.Columns.Contains("DisplayName") _
                    And ninjaAccounts.Columns.Contains("Username") _
                    And ninjaAccounts.Columns.Contains("AuthUsername") _
                    And ninjaAccounts.Columns.Contains("Password") Then

                        ' Each queued entry is its own ArrayList of FieldValue pairs, one per
                        ' column, matching the list-of-lists shape passed to SaveMultiRow.
                        Dim listFields As New ArrayList
                        listFields.Add(New FieldValue("AccountGUID", row("GUID")))
                        ' The migrated login becomes the first credential of the account, at index
                        ' 0.
                        listFields.Add(New FieldValue("CredentialsIndex", 0))
                        listFields.Add(New FieldValue("DisplayName", row("DisplayName")))
                        listFields.Add(New FieldValue("Username", row("Username")))
                        listFields.Add(New FieldValue("AuthUsername", row("AuthUsername")))
                        listFields.Add(New FieldValue("Password", row("Password")))

                        list.Add(listFields)
                    End If
                End If
            Next

            ' All missing credentials are written in a single SaveMultiRow call, and its result
            ' becomes the return value.
            If list.Count > 0 Then
                bRet = SaveMultiRow(dbTableNinjaAccountCredentials, list, "GUID", GetType(String), 0)
            End If

            Return bRet
        End Function

        ''' <summary>
        ''' Counts only rows with Deleted=0, so a table holding nothing but soft-deleted rows counts
        ''' as empty and gets a fresh default row. Example: one row with Deleted=1 gives rowCounter
        ''' 0, and a new active row is inserted beside it.
        ''' </summary>
        Public Shared Sub CheckDefaultConfig()
            Dim dbTableNinjaConfiguration As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_configuration)

            Dim rowCounter As Integer = SELECT_COUNT_FROM_TABLE(dbTableNinjaConfiguration, "Deleted=0")

            If rowCounter = 0 Then
                Dim primaryGUID As String
                Dim listFields As New ArrayList

                ' The same new GUID is both stored in the GUID column and passed to SaveRow as the
                ' key value, so the two must stay the same variable.
                primaryGUID = HelpersBrileVia.Common.NewGUID(32)
                listFields.Add(New FieldValue("GUID", primaryGUID))
                listFields.Add(New FieldValue("active", 1))
                listFields.Add(New FieldValue("AprTemplatePath", "c:\xwcg\xwcg_template.apr"))
                listFields.Add(New FieldValue("DownloadContentType", "application/apr"))
                listFields.Add(New FieldValue("DownloadFileName", "key.apr"))
                listFields.Add(New FieldValue("UseCryptedParams", 1))

                SaveRow(dbTableNinjaConfiguration, listFields, "GUID", primaryGUID, True)
            End If
        End Sub

        ''' <summary>
        ''' Seeds one active super-admin with empty Rights and Schemes and the fixed login and name
        ''' shown below, but only into an ninja_agents table with no rows.
        ''' </summary>
        Public Shared Sub CheckDefaultAgent()
            Dim dbTableNinjaAgents As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_agents)

            ' Every row counts, soft-deleted ones too: the default super-admin is seeded only into
            ' an empty table (a new site), and an agent deleted later is not brought back.
            Dim rowCounter As Integer = SELECT_COUNT_FROM_TABLE(dbTableNinjaAgents, "")

            If rowCounter = 0 Then
                Dim primaryGUID As String
                Dim listFields As New ArrayList

                ' As in CheckDefaultConfig, one generated GUID serves as both the column value and
                ' the SaveRow key.
                primaryGUID = HelpersBrileVia.Common.NewGUID(32)
                listFields.Add(New FieldValue("GUID", primaryGUID))
                listFields.Add(New FieldValue("active", 1))
                listFields.Add(New FieldValue("isSuperAdmin", 1))
                listFields.Add(New FieldValue("Rights", ""))
                listFields.Add(New FieldValue("Schemes", ""))
                listFields.Add(New FieldValue("LoginName", "1"))
                listFields.Add(New FieldValue("LoginPsw", "1"))
                listFields.Add(New FieldValue("Salutation", 0))
                listFields.Add(New FieldValue("Firstname", "Super"))
                listFields.Add(New FieldValue("Lastname", "Admin"))
                listFields.Add(New FieldValue("Email", "superadmin@mydomain.com"))
                listFields.Add(New FieldValue("Deleted", 0))

                SaveRow(dbTableNinjaAgents, listFields, "GUID", primaryGUID, True)
            End If
        End Sub

        Partial Private Class MySQL
            Inherits HelpersBrileVia.SQL2.MySQL.CheckDB

            ''' <summary>
            ''' Tables are checked one after another in this fixed order. The two licensing groups
            ''' are decided separately: the request tables are checked whenever
            ''' licensingUseInternRequest is True, even if licensingEnabled is False, and only
            ''' ninja_keys_license_codes receives that flag as an argument.
            ''' </summary>
            Friend Shared Sub CheckDB(ByVal licensingEnabled As Boolean, ByVal licensingUseInternRequest As Boolean)
                agents()
                accounts()
                account_credentials()
                app_settings()
                autobackup()
                configuration()
                contact_groups()
                contacts()
                files()
                forms()
                groups()
                logs()
                message_editor()
                messages()
                params()
                poll_requests()
                poll_messages()
                poll_reload()
                poll_counter()
                poll_incoming()
                schemes()
                db_logs()

                ' With licensing disabled none of these six license tables is checked here.
                If licensingEnabled Then
                    ninja_keys_license_codes(licensingUseInternRequest)
                    ninja_keys_license_codes_phoneids()
                    ninja_keys_license_codes_phoneids_deletes()
                    ninja_keys_license_codes_params()
                    ninja_keys_license_codes_logs()
                    ninja_keys_license_error_logs()
                End If
                ' This block depends only on its own flag, not on licensingEnabled above.
                If licensingUseInternRequest Then
                    ninja_keys_request_customers()
                    ninja_keys_request_license()
                    ninja_keys_request_license_history()
                    ninja_keys_request_license_calculation()
                    ninja_keys_request_license_calculation_updates()
                    ninja_keys_request_license_calculation_cancellations()
                    ninja_keys_request_license_calculation_hardcopy()
                    ninja_keys_license_pricing()
                End If
            End Sub

            ''' <summary>
            ''' Table: ninja_configuration
            ''' </summary>
            ''' <remarks></remarks>
            Private Shared Sub configuration()
                ' Each TableField gives the column name, its FieldType, and as third argument the
                ' name of the column it follows; the first column passes an empty string.
                ' Inserting or moving a column means updating the third argument of the column
                ' after it so the chain stays unbroken.
                Dim listFields As New ArrayList

                ' The sixth argument is True only on this first column; every other column passes
                ' False.
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("GUID", FieldType.STRING_UNICODE, "", False, "", True, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("Active", FieldType.BOOLEAN, "GUID", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("AprTemplatePath", FieldType.TEXT_UNICODE, "Active", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("DownloadContentType", FieldType.TEXT_UNICODE, "AprTemplatePath", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("DownloadFileName", FieldType.TEXT_UNICODE, "DownloadContentType", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("UseCryptedParams", FieldType.TEXT_UNICODE, "DownloadFileName", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("Deleted", FieldType.BOOLEAN, "UseCryptedParams", False, "", False, False))
                ' Here RoboTimeStamp passes True as fourth argument, unlike the other columns of
                ' this table.
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", FieldType.DATETIME, "Deleted", True, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_configuration), listFields)
            End Sub

            ''' <summary>
            ''' Table: ninja_app_settings
            ''' </summary>
            ''' <remarks></remarks>
            Private Shared Sub app_settings()
                Dim listFields As New ArrayList

                ' SettingType is the only column in this class with a non-empty fifth argument,
                ' the text "0" made by CStr(0); every other column passes an empty string there.
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("SettingType", FieldType.INT_P, "", False, CStr(0), True, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("SettingName", FieldType.STRING_UNICODE, "SettingType", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("SettingValue", FieldType.TEXT_UNICODE, "SettingName", False, "", False, False))
                ' SettingData passes True as fourth argument while the RoboTimeStamp after it
                ' passes False, the reverse of most other tables here.
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("SettingData", FieldType.BIGBINARY, "SettingValue", True, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", FieldType.DATETIME, "SettingData", False, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_app_settings), listFields)
            End Sub

            ''' <summary>
            ''' Table: ninja_agents
            ''' </summary>
            ''' <remarks></remarks>
            Private Shared Sub agents()
                Dim listFields As New ArrayList

                ' Column order here is GUID, flags, login and personal fields, then CreatedDate,
                ' Deleted and RoboTimeStamp, each linked to the one before through the third
                ' argument.
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("GUID", FieldType.STRING_UNICODE, "", False, "", True, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("Active", FieldType.BOOLEAN, "GUID", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("IsSuperAdmin", FieldType.BOOLEAN, "Active", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("Rights", FieldType.TEXT_UNICODE, "IsSuperAdmin", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("Schemes", FieldType.TEXT_UNICODE, "Rights", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("LoginName", FieldType.STRING_UNICODE, "Schemes", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("LoginPsw", FieldType.STRING_UNICODE, "LoginName", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("Salutation", FieldType.BOOLEAN, "LoginPsw", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("Firstname", FieldType.STRING_P, "Salutation", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("Lastname", FieldType.STRING_P, "Firstname", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("Email", FieldType.TEXT_UNICODE, "Lastname", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("CreatedDate", FieldType.DATETIME_P, "Email", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("Deleted", FieldType.BOOLEAN, "CreatedDate", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", FieldType.DATETIME, "Deleted", True, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_agents), listFields)
            End Sub

            ''' <summary>
            ''' Table: ninja_accounts
            ''' </summary>
            ''' <remarks></remarks>
            Private Shared Sub accounts()
                Dim listFields As New ArrayList

                ' The columns DisplayName, Username, AuthUsername and Password are not in this
                ' list; UpdateAccountCredentials copies them only from ninja_accounts tables that
                ' still have all four.
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("GUID", FieldType.STRING_UNICODE, "", False, "", True, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("SchemeGUID", FieldType.STRING_UNICODE, "GUID", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("GroupGUID", FieldType.STRING_UNICODE, "SchemeGUID", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("active", FieldType.BOOLEAN, "GroupGUID", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("description", FieldType.STRING_P, "active", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("pollIndex", FieldType.INT_UNSIGNED_P, "description", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("intUsername", FieldType.STRING_P, "pollIndex", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("intPassword", FieldType.STRING_P, "intUsername", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("pcInfo", FieldType.TEXT_UNICODE, "intPassword", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("CostUnit", FieldType.TEXT_UNICODE, "pcInfo", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("Deleted", FieldType.BOOLEAN, "CostUnit", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", FieldType.DATETIME, "Deleted", True, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts), listFields)
            End Sub

            ''' <summary>
            ''' Table: ninja_account_credentials
            ''' </summary>
            ''' <remarks></remarks>
            Private Shared Sub account_credentials()
                Dim listFields As New ArrayList

                ' These columns receive the values UpdateAccountCredentials copies from
                ' ninja_accounts: AccountGUID links back to the account's GUID and
                ' CredentialsIndex is set to 0 for the migrated login.
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("GUID", FieldType.STRING_UNICODE, "", False, "", True, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("AccountGUID", FieldType.STRING_UNICODE, "GUID", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("CredentialsIndex", FieldType.INT_UNSIGNED_P, "AccountGUID", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("DisplayName", FieldType.STRING_P, "CredentialsIndex", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("Username", FieldType.STRING_P, "DisplayName", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("AuthUsername", FieldType.STRING_P, "Username", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("Password", FieldType.STRING_P, "AuthUsername", False, "", False, False))
                ' RoboTimeStamp passes False as fourth argument here, unlike ninja_accounts and
                ' ninja_agents.
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", FieldType.DATETIME, "Password", False, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials), listFields)
            End Sub

            ''' <summary>
            ''' Table: ninja_autobackup
            ''' </summary>
            ''' <remarks></remarks>
            Private Shared Sub autobackup()
                Dim listFields As New ArrayList

                listFields.Add(New SQL2.MySQL.CheckDB.TableField("GUID", FieldType.STRING_UNICODE, "", False, "", True, False))
                ' DataLength, CntRows and CntErrors use LONG_UNSIGNED while CntTables uses INT_P.
                ' This table has no Deleted or RoboTimeStamp column and ends at CreatedDate.
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("DataLength", FieldType.LONG_UNSIGNED, "GUID", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("CntTables", FieldType.INT_P, "DataLength", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("CntRows", FieldType.LONG_UNSIGNED, "CntTables", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("CntErrors", FieldType.LONG_UNSIGNED, "CntRows", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("CreatedDate", FieldType.DATETIME_P, "CntErrors", False, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_autobackup), listFields)
            End Sub

            ''' <summary>
            ''' Table: ninja_contact_groups
            ''' </summary>
            ''' <remarks></remarks>
            Private Shared Sub contact_groups()
                Dim listFields As New ArrayList

                listFields.Add(New SQL2.MySQL.CheckDB.TableField("GUID", FieldType.STRING_UNICODE, "", False, "", True, False))
                ' ExternGUID is typed STRING_CI, the only column in this class with that
                ' FieldType; the other GUID columns use STRING_UNICODE.
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("ExternGUID", FieldType.STRING_CI, "GUID", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("SchemeGUID", FieldType.STRING_UNICODE, "ExternGUID", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("Persistent", FieldType.BOOLEAN, "SchemeGUID", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("ReadOnly", FieldType.BOOLEAN, "Persistent", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("Expanded", FieldType.BOOLEAN, "ReadOnly", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("Designation", FieldType.STRING_P, "Expanded", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("CreatedDate", FieldType.DATETIME_P, "Designation", False, "", False, False))
                listFields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", FieldType.DATETIME, "CreatedDate", True, "", False, False))

                ' The table name comes from DB.GetTableName, as in every check here, so the
                ' physical name follows that mapping and not the method name.
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contact_groups), listFields)
            End Sub
        End Class
    End Class
End Class

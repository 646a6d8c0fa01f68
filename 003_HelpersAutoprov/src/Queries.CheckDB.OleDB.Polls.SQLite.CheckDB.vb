' Declares the expected column layout of database tables for two back ends, OLE DB and SQLite, and
' passes each layout to the shared HelpersBrileVia.SQL2.CheckDBTable routine. Every table routine
' follows one pattern: build an ArrayList of TableField entries, resolve the physical table name
' through DB.GetTableName from an AutoprovConsts.dbTables member, and pass both on. Each
' TableField gives a column name, a field type, a default value and boolean flags. The OLE DB
' lists use YESNO and DBTIMESTAMP types, while the SQLite lists use INT columns defaulting to "0"
' and DATETIME. The SQLite CheckDB entry point is the only Friend member here, and it runs its
' table routines one after another in a fixed sequence.
Partial Public Class Queries
    Partial Public Class CheckDB
        Partial Private Class OleDB
            Inherits HelpersBrileVia.SQL2.OleDB.CheckDB

            ''' <summary>
            ''' Layout of the poll requests table, whose flagged first column is the auto-increment
            ''' LICID rather than a text GUID.
            ''' </summary>
            Private Shared Sub poll_requests()
                ' Fields collects TableField objects in the order they are added, and this untyped
                ' ArrayList is the second argument CheckDBTable receives.
                Dim Fields As New ArrayList
                ' Only the first field of each list in this file passes True as the fourth
                ' TableField argument, and this AUTOINC field is given an empty default text.
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("LICID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.AUTOINC, "", True))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("LCID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.LONG, "0", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("SchemeGUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.VARCHAR, "", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("AccountGUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.VARCHAR, "", False))
                ' Date defaults are not literals but the result of
                ' HelpersBrileVia.Common.OleDbDate applied to Date.MinValue with True, so each
                ' date column built this way shares one minimum-date default.
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("PollDate", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.DBTIMESTAMP, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True), False))
                ' The table name comes from DB.GetTableName with a dbTables member, so the
                ' physical name is decided there and not in this routine.
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_requests), Fields)
            End Sub
            ''' <summary>
            ''' Layout of the poll reload table, keyed by a text GUID, which ties a PollActionID to
            ''' a scheme and an account and adds a PollDateLimit date.
            ''' </summary>
            Private Shared Sub poll_reload()
                Dim Fields As New ArrayList
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.VARCHAR, "", True))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("SchemeGUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.VARCHAR, "", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("PollActionID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.VARCHAR, "", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("AccountGUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.VARCHAR, "", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("PollDateLimit", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.DBTIMESTAMP, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True), False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_reload), Fields)
            End Sub
            ''' <summary>
            ''' Layout of the poll messages table, the widest of the four poll tables with nine
            ''' columns, linking a message to an editor, a scheme, a group and an account.
            ''' </summary>
            Private Shared Sub poll_messages()
                Dim Fields As New ArrayList
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.VARCHAR, "", True))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("MessageEditorGUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.VARCHAR, "", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("SchemeGUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.VARCHAR, "", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("GroupGUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.VARCHAR, "", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("AccountGUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.VARCHAR, "", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("PollMessageID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.VARCHAR, "", False))
                ' MessageLevel is numeric, so its default is the text "0" rather than an empty
                ' string, even though the default is passed as a string.
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("MessageLevel", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.LONG, "0", False))
                ' MessageDateLimit and the CreatedDate column below share the minimum-date
                ' default.
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("MessageDateLimit", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.DBTIMESTAMP, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True), False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("CreatedDate", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.DBTIMESTAMP, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True), False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_messages), Fields)
            End Sub
            ''' <summary>
            ''' Layout of the poll counter table, whose GUID column is AUTOINC, unlike every other
            ''' GUID column in this file, which is VARCHAR.
            ''' </summary>
            Private Shared Sub poll_counter()
                Dim Fields As New ArrayList
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.AUTOINC, "", True))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("SchemeGUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.VARCHAR, "", False))
                ' PollCount is a LONG with an empty default text, unlike every other numeric
                ' column in this file, which defaults to "0" or "10".
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("PollCount", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.LONG, "", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("CreatedDate", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.DBTIMESTAMP, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True), False))
                ' RoboTimeStamp is DBTIMESTAMP, but unlike CreatedDate above it passes an empty
                ' default instead of the OleDbDate minimum date.
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.DBTIMESTAMP, "", False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_counter), Fields)
            End Sub
            ''' <summary>
            ''' Layout of the schemes table, the largest list in this file with twenty-one columns,
            ''' where all ten YESNO flag columns default to "0".
            ''' </summary>
            Private Shared Sub schemes()
                Dim Fields As New ArrayList
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.VARCHAR, "", True))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Description", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.VARCHAR, "", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("active", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.YESNO, "0", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("isBrand", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.YESNO, "0", False))
                ' fetchUrlSequence is the only SHORT column in this file.
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("fetchUrlSequence", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.SHORT, "0", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("phoneId", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.VARCHAR, "", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("disablePoll", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.YESNO, "0", False))
                ' pollTimer defaults to "10", the only non-zero numeric default anywhere in this
                ' file.
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("pollTimer", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.LONG, "10", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("priorPoll", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.YESNO, "0", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("pollIndex", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.LONG, "0", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("brandId", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.LONG, "0", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("ACSActive", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.YESNO, "0", False))
                ' ACSServer uses LONGVARCHAR instead of VARCHAR, as does sqlQuery in the log
                ' table.
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("ACSServer", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.LONGVARCHAR, "", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("maxLicences", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.LONG, "0", False))
                ' validUntil uses the same OleDbDate minimum-date default as the date columns of
                ' the poll tables.
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("validUntil", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.DBTIMESTAMP, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True), False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("forceDisplayName", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.YESNO, "0", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("forceUsername", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.YESNO, "0", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("forceAuthUsername", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.YESNO, "0", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("forcePassword", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.YESNO, "0", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Deleted", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.YESNO, "0", False))
                ' RoboTimeStamp closes the list and, as in every table here that has it, is
                ' declared with an empty default.
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.DBTIMESTAMP, "", False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes), Fields)
            End Sub
            ''' <summary>
            ''' Layout of the database log table, which holds for each entry the agent GUID, the
            ''' calling function, the table name and the SQL text.
            ''' </summary>
            Private Shared Sub db_logs()
                Dim Fields As New ArrayList
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.VARCHAR, "", True))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("agentGUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.VARCHAR, "", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("callerFunction", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.VARCHAR, "", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("dbTable", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.VARCHAR, "", False))
                ' sqlQuery is LONGVARCHAR, so full query text is not held in a plain VARCHAR
                ' column.
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("sqlQuery", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.LONGVARCHAR, "", False))
                ' CreatedDate here has an empty default, while the poll counter, poll messages and
                ' agents tables give their CreatedDate the OleDbDate minimum date.
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("CreatedDate", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.DBTIMESTAMP, "", False))
                Fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.DBTIMESTAMP, "", False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_db_logs), Fields)
            End Sub
        End Class
        Partial Private Class SQLite
            Inherits HelpersBrileVia.SQL2.SQLite.CheckDB

            ''' <summary>
            ''' Calls the SQLite table routines one after another in this fixed order. Each routine
            ''' shown builds its own field list and calls CheckDBTable, so no routine hands data to
            ''' the next. Nothing here catches exceptions, so an exception from one call skips all
            ''' the calls after it.
            ''' </summary>
            Friend Shared Sub CheckDB()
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
                ' The poll and scheme tables come last, after the agent, account, group and
                ' message tables.
                poll_requests()
                poll_messages()
                poll_reload()
                poll_counter()
                schemes()
            End Sub


            ''' <summary>
            ''' SQLite layout of the configuration table. The SQLite TableField takes a fifth
            ''' argument, and that argument is False for every field in this file.
            ''' </summary>
            Private Shared Sub configuration()
                Dim Fields As New ArrayList
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", True, False))
                ' Active and Deleted are INT columns defaulting to "0", the SQLite form of the
                ' flag columns that the OLE DB lists declare as YESNO.
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Active", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.INT, "0", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("AprTemplatePath", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("DownloadContentType", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("DownloadFileName", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", False, False))
                ' UseCryptedParams is VARCHAR with an empty default, so its stored value is text,
                ' not an INT like Active and Deleted.
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("UseCryptedParams", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Deleted", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.INT, "0", False, False))
                ' DATETIME is the SQLite date type here, and RoboTimeStamp again has an empty
                ' default.
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.DATETIME, "", False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_configuration), Fields)
            End Sub
            ''' <summary>
            ''' Layout of the application settings table, the only table here whose flagged first
            ''' field is an INT, SettingType, rather than a GUID or LICID.
            ''' </summary>
            Private Shared Sub app_settings()
                Dim Fields As New ArrayList
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("SettingType", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.INT, "0", True, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("SettingName", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("SettingValue", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", False, False))
                ' SettingData is the only TEXT column in the SQLite lists, next to the VARCHAR
                ' name and value columns.
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("SettingData", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.TEXT, "", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.DATETIME, "", False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_app_settings), Fields)
            End Sub
            ''' <summary>
            ''' Layout of the agents table, with columns for login name and password, rights,
            ''' schemes and personal name fields for each agent row.
            ''' </summary>
            Private Shared Sub agents()
                Dim Fields As New ArrayList
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", True, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Active", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.INT, "0", False, False))
                ' IsSuperAdmin is an INT flag defaulting to "0", like Active.
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("IsSuperAdmin", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.INT, "0", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Rights", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Schemes", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("LoginName", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("LoginPsw", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", False, False))
                ' Salutation is stored as an INT with a default of "0", not as text.
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Salutation", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.INT, "0", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Firstname", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Lastname", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Email", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", False, False))
                ' CreatedDate is a SQLite DATETIME, yet it takes its default from
                ' HelpersBrileVia.Common.OleDbDate with the same arguments the OLE DB lists use.
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("CreatedDate", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.DATETIME, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True), False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Deleted", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.INT, "0", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.DATETIME, "", False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_agents), Fields)
            End Sub
            ''' <summary>
            ''' Layout of the accounts table, which links each account to a scheme and a group
            ''' through the SchemeGUID and GroupGUID text columns.
            ''' </summary>
            Private Shared Sub accounts()
                Dim Fields As New ArrayList
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", True, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("SchemeGUID", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("GroupGUID", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("active", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.INT, "0", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("description", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", False, False))
                ' pollIndex is an INT here, while the OLE DB schemes list declares its own
                ' pollIndex column as LONG.
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("pollIndex", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.INT, "0", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("intUsername", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("intPassword", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("pcInfo", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("CostUnit", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.VARCHAR, "", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Deleted", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.INT, "0", False, False))
                Fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.SQLite.CheckDB.FieldType.DATETIME, "", False, False))
                ' Like every other table here, the name is resolved through DB.GetTableName, and
                ' the table is then checked against this twelve-field list.
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts), Fields)
            End Sub
        End Class
    End Class
End Class

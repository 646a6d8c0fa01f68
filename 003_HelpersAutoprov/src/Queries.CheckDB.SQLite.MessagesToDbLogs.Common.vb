Imports HelpersBrileVia

Partial Public Class Queries

    Partial Public Class CheckDB


        Partial Private Class SQLite
            Inherits HelpersBrileVia.SQL2.SQLite.CheckDB

            ''' <summary>
            ''' Each table method builds its column list and passes it with the resolved table name
            ''' to SQL2.CheckDBTable. Numeric and date defaults are passed as strings.
            ''' </summary>
            Private Shared Sub message_editor()
                Dim tableField As New ArrayList()
                ' Only GUID gets the fourth argument set to True here; the shorter calls below
                ' leave the omitted arguments to whatever the TableField constructor supplies.
                tableField.Add(New TableField("GUID", FieldType.TypeString, "", True))
                ' Message passes no default at all, unlike GUID's explicit empty string, so its
                ' default is decided by TableField rather than by this method.
                tableField.Add(New TableField("Message", FieldType.TypeString))
                ' Width and Height carry defaults of "300" and "200"; every other integer column
                ' in this method defaults to "0".
                tableField.Add(New TableField("Width", FieldType.TypeInt, "300"))
                tableField.Add(New TableField("Height", FieldType.TypeInt, "200"))
                tableField.Add(New TableField("Modal", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("FadeInMS", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("FormBorder", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("Position", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("TopMost", FieldType.TypeInt, "0"))
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_message_editor), tableField)
            End Sub

            ''' <summary>
            ''' Of the eight columns added below, only messageXML and LCID hold text besides GUID;
            ''' the rest are integers and one date.
            ''' </summary>
            Private Shared Sub messages()
                Dim tableField As New ArrayList()
                tableField.Add(New TableField("GUID", FieldType.TypeString, "", True))
                tableField.Add(New TableField("active", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("messageType", FieldType.TypeInt, "0"))
                ' LCID is a string column in this table, while poll_requests declares its LCID as
                ' an integer, so the same name holds differently typed values across the two
                ' tables.
                tableField.Add(New TableField("LCID", FieldType.TypeString))
                tableField.Add(New TableField("messageId", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("messageXML", FieldType.TypeString))
                tableField.Add(New TableField("Deleted", FieldType.TypeInt, "0"))
                ' RoboTimeStamp gets an explicit empty default here, whereas poll_counter, schemes
                ' and db_logs omit the third argument for that column.
                tableField.Add(New TableField("RoboTimeStamp", FieldType.TypeDate, ""))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_messages), tableField)
            End Sub

            Private Shared Sub params()
                Dim tableField As New ArrayList()
                tableField.Add(New TableField("GUID", FieldType.TypeString, "", True))
                ' Some string columns pass an explicit False as the fourth argument while others
                ' in this file omit it; both forms appear only on non-GUID columns.
                tableField.Add(New TableField("SchemeGUID", FieldType.TypeString, "", False))
                tableField.Add(New TableField("active", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("paramsType", FieldType.TypeInt, "0"))
                ' The column is spelled lcid in lower case here, against LCID in messages and
                ' poll_requests.
                tableField.Add(New TableField("lcid", FieldType.TypeString, "", False))
                tableField.Add(New TableField("messageType", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("params", FieldType.TypeString, "", False))
                ' Deleted defaults to "0" in messages, params and schemes alike.
                tableField.Add(New TableField("Deleted", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("RoboTimeStamp", FieldType.TypeDate, ""))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_params), tableField)
            End Sub

            ''' <summary>
            ''' This table declares no GUID column, and it has neither CreatedDate nor
            ''' RoboTimeStamp; PollDate is its only date column.
            ''' </summary>
            Private Shared Sub poll_requests()
                Dim tableField As New ArrayList()
                ' In this table LICID gets the fourth-argument True flag, which every other table
                ' gives to its GUID column.
                tableField.Add(New TableField("LICID", FieldType.TypeString, "", True))
                ' LCID is declared as an integer but is given an empty string as its default, not
                ' "0".
                tableField.Add(New TableField("LCID", FieldType.TypeInt, ""))
                tableField.Add(New TableField("SchemeGUID", FieldType.TypeString, ""))
                tableField.Add(New TableField("AccountGUID", FieldType.TypeString, ""))
                tableField.Add(New TableField("PollDate", FieldType.TypeDate, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True)))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_requests), tableField)
            End Sub

            ''' <summary>
            ''' Like poll_requests it has no CreatedDate or RoboTimeStamp; PollDateLimit is its only
            ''' date column.
            ''' </summary>
            Private Shared Sub poll_reload()
                Dim tableField As New ArrayList()
                tableField.Add(New TableField("GUID", FieldType.TypeString, "", True))
                tableField.Add(New TableField("SchemeGUID", FieldType.TypeString, ""))
                ' PollActionID is the one column in this method added with just a name and a type,
                ' so it gets the constructor's default.
                tableField.Add(New TableField("PollActionID", FieldType.TypeString))
                tableField.Add(New TableField("AccountGUID", FieldType.TypeString, ""))
                tableField.Add(New TableField("PollDateLimit", FieldType.TypeDate, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True)))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_reload), tableField)
            End Sub


            ''' <summary>
            ''' Both date columns below share the OleDbDate(Date.MinValue, True) default string, and
            ''' MessageLevel is the only numeric column.
            ''' </summary>
            Private Shared Sub poll_messages()
                Dim tableField As New ArrayList()
                tableField.Add(New TableField("GUID", FieldType.TypeString, "", True))
                tableField.Add(New TableField("MessageEditorGUID", FieldType.TypeString, ""))
                tableField.Add(New TableField("SchemeGUID", FieldType.TypeString, ""))
                tableField.Add(New TableField("GroupGUID", FieldType.TypeString, ""))
                tableField.Add(New TableField("AccountGUID", FieldType.TypeString, ""))
                tableField.Add(New TableField("PollMessageID", FieldType.TypeString, ""))
                tableField.Add(New TableField("MessageLevel", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("MessageDateLimit", FieldType.TypeDate, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True)))
                tableField.Add(New TableField("CreatedDate", FieldType.TypeDate, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True)))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_messages), tableField)

            End Sub

            Private Shared Sub poll_counter()
                Dim tableField As New ArrayList()
                tableField.Add(New TableField("GUID", FieldType.TypeString, "", True))
                tableField.Add(New TableField("SchemeGUID", FieldType.TypeString, ""))
                ' PollCount is numeric but gets an empty string as its default, and RoboTimeStamp
                ' below omits the default argument entirely.
                tableField.Add(New TableField("PollCount", FieldType.TypeInt, ""))
                tableField.Add(New TableField("CreatedDate", FieldType.TypeDate, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True)))
                tableField.Add(New TableField("RoboTimeStamp", FieldType.TypeDate))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_counter), tableField)
            End Sub

            ''' <summary>
            ''' This is the widest table in this file: twenty-one columns reach CheckDBTable, from
            ''' GUID through RoboTimeStamp, in the order they are added.
            ''' </summary>
            Private Shared Sub schemes()
                Dim tableField As New ArrayList()
                tableField.Add(New TableField("GUID", FieldType.TypeString, "", True))
                tableField.Add(New TableField("Description", FieldType.TypeString, ""))
                tableField.Add(New TableField("active", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("isBrand", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("fetchUrlSequence", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("phoneId", FieldType.TypeString))
                tableField.Add(New TableField("disablePoll", FieldType.TypeInt, "0"))
                ' pollTimer is the only integer column in these tables whose default is not "0".
                tableField.Add(New TableField("pollTimer", FieldType.TypeInt, "10"))
                tableField.Add(New TableField("priorPoll", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("pollIndex", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("brandId", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("ACSActive", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("ACSServer", FieldType.TypeString, ""))
                tableField.Add(New TableField("maxLicences", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("validUntil", FieldType.TypeDate, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True)))
                ' The four force flags, forceDisplayName through forcePassword, all default to
                ' "0".
                tableField.Add(New TableField("forceDisplayName", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("forceUsername", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("forceAuthUsername", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("forcePassword", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("Deleted", FieldType.TypeInt, "0"))
                tableField.Add(New TableField("RoboTimeStamp", FieldType.TypeDate))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes), tableField)
            End Sub

            ''' <summary>
            ''' Every column after GUID uses the two-argument form, so defaults come from the
            ''' TableField constructor; unlike poll_messages and poll_counter, CreatedDate gets no
            ''' Date.MinValue default here.
            ''' </summary>
            Private Shared Sub db_logs()
                Dim tableField As New ArrayList
                tableField.Add(New TableField("GUID", FieldType.TypeString, "", True))
                tableField.Add(New TableField("agentGUID", FieldType.TypeString))
                tableField.Add(New TableField("callerFunction", FieldType.TypeString))
                tableField.Add(New TableField("dbTable", FieldType.TypeString))
                tableField.Add(New TableField("sqlQuery", FieldType.TypeString))
                tableField.Add(New TableField("CreatedDate", FieldType.TypeDate))
                tableField.Add(New TableField("RoboTimeStamp", FieldType.TypeDate))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_db_logs), tableField)
            End Sub

        End Class
    End Class

    ''' <summary>
    ''' Declaring a class named Common inside Queries means the bare name Common resolves to this
    ''' class anywhere within Queries, which is why the code here spells out HelpersBrileVia.Common
    ''' when calling OleDbDate, MySqlDate and SQLiteDate.
    ''' </summary>
    Private Class Common
        ''' <summary>
        ''' Builds a strict "later than now" test on fieldName. For example,
        ''' FieldDateLimit("validUntil") on MySQL gives validUntil&gt;'...' holding the current
        ''' local time. A stored value equal to that moment does not match. fieldName is inserted as
        ''' is, so it must be a plain column name.
        ''' </summary>
        Friend Shared Function FieldDateLimit(fieldName As String) As String
            Dim dateLimit As String = ""
            ' Returns an empty string when the active database type is none of the three cases
            ' below, so callers must handle an empty condition instead of appending it unchecked.
            Select Case SQL2.GetDbType
                Case SQL2.dbTypes.TypeMySQL
                    dateLimit = String.Format("{0}>'{1}'", fieldName, HelpersBrileVia.Common.MySqlDate(Now, True))
                Case SQL2.dbTypes.TypeOLEDB
                    ' OLE DB date literals go between # signs, where MySQL takes single quotes.
                    dateLimit = String.Format("{0}>#{1}#", fieldName, HelpersBrileVia.Common.OleDbDate(Now, True))
                Case SQL2.dbTypes.TypeSQLite
                    ' No delimiters are added around the SQLiteDate result.
                    dateLimit = String.Format("{0}>{1}", fieldName, HelpersBrileVia.Common.SQLiteDate(Now))
            End Select
            Return dateLimit
        End Function
    End Class
    ''' <summary>
    ''' Shared field initializers run once, before the class is first used. A table name that
    ''' DB.GetTableName would return differently later is not picked up here.
    ''' </summary>
    Private Class DbTables
        ''' <summary>
        ''' Touching any DbTables member runs all thirteen initializers in declaration order; an
        ''' exception from DB.GetTableName in any of them surfaces as a TypeInitializationException
        ''' and leaves the whole class unusable afterwards.
        ''' </summary>
        Friend Shared Agents As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_agents)
        Friend Shared Schemes As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes)
        Friend Shared Groups As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_groups)
        Friend Shared Accounts As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts)
        Friend Shared Params As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_params)
        Friend Shared PollReload As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_reload)
        Friend Shared PollMessages As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_messages)
        Friend Shared MessageEditor As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_message_editor)
        Friend Shared LicenseCodes As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes)
        Friend Shared LicenseCodesParams As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_params)
        Friend Shared LicenseCodesPhoneIDs As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_phoneids)
        Friend Shared LicenseCodesLogs As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_logs)
        Friend Shared LicenseCodesPhoneIDsDeletes As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_phoneids_deletes)
    End Class
End Class

Partial Public Class Queries
    Partial Public Class GlobalQueries
        ''' <summary>
        ''' Reading DbTables.Agents here triggers the DbTables initializers if no other code has
        ''' touched that class yet. The empty third argument and the String type go straight to
        ''' SELECT_SCALAR_FROM_TABLE, which alone decides which row's GUID is returned.
        ''' </summary>
        Public Shared Function GetFirstAgentGUID() As String
            ' CStr throws if the scalar comes back as DBNull.
            Return CStr(SQL2.SELECT_SCALAR_FROM_TABLE(DbTables.Agents, "GUID", "", GetType(String)))
        End Function
    End Class
End Class

' Provides shared database helpers, grouped into three nested classes of Queries. GlobalQueries
' reads poll configuration, brand parameter salts and profiles. Sync reads licence rows changed
' after a timestamp, writes incoming rows keyed by GUID, and deletes phone IDs together with their
' logs. Licensing finds licence keys by scheme and phone ID, and can rewrite a stored phone ID
' with a fresh MD5. The SQL is built as text, and string values in Sync and Licensing pass through
' SqlEscape before they are placed in quotes. Each Save writes RoboTimeStamp exactly as received,
' so a later Get on the receiving database filters on those same stamps.
Imports HelpersBrileVia.Common
Imports HelpersBrileVia.SQL2
Imports AutoprovLibs.v2.Structures.DB
Imports AutoprovLibs.v2.Structures
Imports AutoprovLibs.v2
Imports AutoprovLibs

Partial Public Class Queries

    Partial Public Class GlobalQueries

        ''' <summary>
        ''' Builds the six poll tables in dependency order. Groups are limited to the loaded
        ''' schemes, accounts to the loaded groups, reloads and messages to the loaded schemes,
        ''' and editors to the loaded messages. Reordering the blocks breaks the IN lists.
        ''' </summary>
        Public Shared Function GetPollData() As DataSet
            Dim retVal As New DataSet("PollData")
            Dim fields As String
            Dim where As String

            'PollSchemes
            fields = "GUID, pollIndex, priorPoll, pollTimer, maxLicences, ValidUntil"
            ' Only live schemes are loaded, and their GUIDs bound every later block, so an
            ' inactive or deleted scheme hides its whole subtree.
            where = "active=1 AND Deleted=0"
            Dim dtPollSchemes = SELECT_FROM_TABLE(DbTables.Schemes, fields, "", OrderBY._empty, where, 0)


            'PollGroups
            Dim arrSchemeGUIDs As New ArrayList
            For Each dr As DataRow In dtPollSchemes.Rows
                arrSchemeGUIDs.Add(dr("GUID"))
            Next
            ' With no schemes, a single empty string is added so the list is never empty and the
            ' later text reads SchemeGUID IN (''), which keeps the IN clause well formed.
            If arrSchemeGUIDs.Count = 0 Then arrSchemeGUIDs.Add("")
            ' This string is reused by the groups, reloads and messages queries; it is built once
            ' from the schemes loaded above.
            Dim strSchemeGUIDs = ArrayToString(arrSchemeGUIDs, ",", "'", "'")

            fields = "GUID, SchemeGUID, pollIndex, priorPoll"
            ' Groups must be live themselves and also belong to a loaded scheme; a live group
            ' under an inactive scheme is dropped.
            where = String.Format("active=1 AND Deleted=0 AND SchemeGUID IN ({0})", strSchemeGUIDs)
            Dim dtPollGroups = SELECT_FROM_TABLE(DbTables.Groups, fields, "", OrderBY._empty, where, 0)


            'PollAccounts
            Dim arrPollGroups As New ArrayList
            For Each dr As DataRow In dtPollGroups.Rows
                arrPollGroups.Add(dr("GUID"))
            Next
            ' This uses the same empty placeholder as for schemes: zero groups gives GroupGUID IN
            ' ('') rather than an empty IN list.
            If arrPollGroups.Count = 0 Then arrPollGroups.Add("")
            Dim strGroupGUIDs = ArrayToString(arrPollGroups, ",", "'", "'")

            fields = "GUID, SchemeGUID, GroupGUID, pollIndex"
            ' Accounts are filtered by the loaded groups only, not by scheme, so an account's
            ' scheme follows from its group.
            where = String.Format("active=1 AND Deleted=0 AND GroupGUID IN ({0})", strGroupGUIDs)
            Dim dtPollAccounts = SELECT_FROM_TABLE(DbTables.Accounts, fields, "", OrderBY._empty, where, 0)


            'PollReloads
            fields = "GUID, SchemeGUID, AccountGUID, PollActionID, PollDateLimit"
            ' Reloads skip the group and account levels and hang directly off the loaded schemes.
            ' PollActionID>'' keeps only rows with a non-empty action ID, and
            ' Common.FieldDateLimit adds the date condition on PollDateLimit.
            where = String.Format("SchemeGUID IN ({0}) AND PollActionID>'' AND {1}", strSchemeGUIDs, Common.FieldDateLimit("PollDateLimit"))
            Dim dtPollReloads = SELECT_FROM_TABLE(DbTables.PollReload, fields, "", OrderBY._empty, where, 0)


            'PollMessages
            fields = "GUID, MessageEditorGUID, SchemeGUID, GroupGUID, AccountGUID, PollMessageID, MessageDateLimit, CreatedDate"
            ' Messages follow the same pattern as reloads: the loaded schemes, a non-empty
            ' PollMessageID, and a date limit on MessageDateLimit.
            where = String.Format("SchemeGUID IN ({0}) AND PollMessageID>'' AND {1}", strSchemeGUIDs, Common.FieldDateLimit("MessageDateLimit"))
            Dim dtPollMessages = SELECT_FROM_TABLE(DbTables.PollMessages, fields, "", OrderBY._empty, where, 0)


            'MessageEditor
            Dim arrMsgEditorGUIDs As New ArrayList
            ' Editor GUIDs come from the messages that passed the filters above. Two messages
            ' sharing an editor add the same GUID twice, which the IN list tolerates.
            For Each dr As DataRow In dtPollMessages.Rows
                arrMsgEditorGUIDs.Add(dr("MessageEditorGUID"))
            Next
            If arrMsgEditorGUIDs.Count = 0 Then arrMsgEditorGUIDs.Add("")
            ' All editor columns are returned, unlike the fixed field lists above.
            fields = "*"
            where = String.Format("GUID IN ({0})", ArrayToString(arrMsgEditorGUIDs, ",", "'", "'"))
            Dim dtMessageEditor = SELECT_FROM_TABLE(DbTables.MessageEditor, fields, "", OrderBY._empty, where, 0)


            ' Each table is renamed right after it is added, so the DataSet carries these fixed
            ' names whatever names SELECT_FROM_TABLE gave the tables.
            retVal.Tables.Add(dtPollSchemes)
            retVal.Tables(retVal.Tables.Count - 1).TableName = "PollSchemes"
            retVal.Tables.Add(dtPollGroups)
            retVal.Tables(retVal.Tables.Count - 1).TableName = "PollGroups"
            retVal.Tables.Add(dtPollAccounts)
            retVal.Tables(retVal.Tables.Count - 1).TableName = "PollAccounts"
            retVal.Tables.Add(dtPollReloads)
            retVal.Tables(retVal.Tables.Count - 1).TableName = "PollReloads"
            retVal.Tables.Add(dtPollMessages)
            retVal.Tables(retVal.Tables.Count - 1).TableName = "PollMessages"
            retVal.Tables.Add(dtMessageEditor)
            retVal.Tables(retVal.Tables.Count - 1).TableName = "PollMessageEditor"
            Return retVal
        End Function

        ''' <summary>
        ''' Returns one entry per brand scheme whose firmware parameters hold a non-empty
        ''' \WebApp\ParamSalt value. The SQL narrows the rows, and the exact value is then parsed in
        ''' code.
        ''' </summary>
        Public Shared Function GetBrandsParamSalts() As List(Of Structures.BrandParamSalt)
            Dim retList As New List(Of Structures.BrandParamSalt)
            Dim Param_Salt As String
            Dim SQL As New Text.StringBuilder
            ' This is an implicit inner join, so a scheme with no parameter row produces no
            ' result.
            SQL.AppendFormat("SELECT SCH.GUID, PAR.params FROM {0} AS SCH, {1} AS PAR", DbTables.Schemes, DbTables.Params)
            SQL.Append(" WHERE SCH.GUID=PAR.SchemeGUID")
            SQL.Append(" AND SCH.IsBrand=1")
            ' Only parameter rows of the firmware type are considered.
            SQL.AppendFormat(" AND PAR.paramsType={0}", CInt(AutoprovConsts.ParamsTypes.Firmware))
            ' Each backslash becomes four. In a MySQL string literal, four backslashes read as
            ' two, and LIKE then reads those two as one literal backslash. So the pattern matches
            ' text containing \WebApp\ParamSalt.
            SQL.AppendFormat(" AND PAR.params LIKE '%{0}%'", Replace("\WebApp\ParamSalt", "\", "\\\\"))

            'http://forum.mysql.com/read.php?20,647,648

            Dim dtData = GetDataTable(SQL)
            For Each drData As DataRow In dtData.Rows
                ' The LIKE test only shows that the key appears somewhere. The real value is read
                ' after the params text is cleaned, and a scheme with several firmware rows is
                ' checked once per row.
                Param_Salt = Params.GetParamValue(Params.GetCleanParams(drData("params"), False), "\WebApp\ParamSalt", Params.paramsListDelimiter.ParamsSeparator)
                ' VB string comparison treats Nothing as "", so both an empty salt and a missing
                ' salt are skipped.
                If Param_Salt > "" Then retList.Add(New Structures.BrandParamSalt(drData("GUID"), Param_Salt))
            Next
            Return retList
        End Function

        ''' <summary>
        ''' Loads all non-deleted schemes and parameters and passes both tables to
        ''' Profiles.GetAllProfiles, which builds the profiles.
        ''' </summary>
        Public Shared Function GetAllProfiles() As List(Of AutoprovProfile)
            Dim dtSchemes = SELECT_FROM_TABLE(DbTables.Schemes, "Deleted=0", 0)
            Dim dtParams = SELECT_FROM_TABLE(DbTables.Params, "Deleted=0", 0)
            Return Profiles.GetAllProfiles(dtSchemes, dtParams)
        End Function

    End Class

    Partial Public Class Sync


#Region "NINJA KEYS LICENSE CODES LOGS PHONES-IDS"

        ''' <summary>
        ''' Returns rows stamped strictly after timeStamp. A row stamped exactly at timeStamp is
        ''' excluded, so passing the newest stamp from the previous pull does not fetch that row
        ''' again.
        ''' </summary>
        Public Shared Function GetLicenseCodes(timeStamp As Date) As List(Of Structures.DB.ninja_keys_license_codes)
            Dim sWhere As String
            sWhere = String.Format("RoboTimeStamp>'{0}'", MySqlDate(timeStamp, True))
            Dim dt = SQL2.SELECT_FROM_TABLE(DbTables.LicenseCodes, sWhere, 0)
            ' Each DataRow is mapped onto the structure type by DataTableToList.
            Return HelpersBrileVia.Data.DataTableToList(Of Structures.DB.ninja_keys_license_codes)(dt)
        End Function

        ''' <summary>
        ''' Works the same way as GetLicenseCodes, for the licence-code params table.
        ''' </summary>
        Public Shared Function GetLicenseCodesParams(timeStamp As Date) As List(Of Structures.DB.ninja_keys_license_codes_params)
            Dim sWhere As String
            sWhere = String.Format("RoboTimeStamp>'{0}'", MySqlDate(timeStamp, True))
            Dim dt = SQL2.SELECT_FROM_TABLE(DbTables.LicenseCodesParams, sWhere, 0)
            Return HelpersBrileVia.Data.DataTableToList(Of Structures.DB.ninja_keys_license_codes_params)(dt)
        End Function

        ''' <summary>
        ''' Works the same way as GetLicenseCodes, for the phone-ID table.
        ''' </summary>
        Public Shared Function GetLicenseCodesPhoneIDs(timeStamp As Date) As List(Of Structures.DB.ninja_keys_license_codes_phoneids)
            Dim sWhere As String
            sWhere = String.Format("RoboTimeStamp>'{0}'", MySqlDate(timeStamp, True))
            Dim dt = SQL2.SELECT_FROM_TABLE(DbTables.LicenseCodesPhoneIDs, sWhere, 0)
            Return HelpersBrileVia.Data.DataTableToList(Of Structures.DB.ninja_keys_license_codes_phoneids)(dt)
        End Function

        ''' <summary>
        ''' Works the same way as GetLicenseCodes, for the licence-code log table.
        ''' </summary>
        Public Shared Function GetLicenseCodesLogs(timeStamp As Date) As List(Of Structures.DB.ninja_keys_license_codes_logs)
            Dim sWhere As String
            sWhere = String.Format("RoboTimeStamp>'{0}'", MySqlDate(timeStamp, True))
            Dim dt = SQL2.SELECT_FROM_TABLE(DbTables.LicenseCodesLogs, sWhere, 0)
            Return HelpersBrileVia.Data.DataTableToList(Of Structures.DB.ninja_keys_license_codes_logs)(dt)
        End Function

        ''' <summary>
        ''' Returns the delete records that DeletePhoneIDs later consumes. The filter on
        ''' RoboTimeStamp is the same as for the other tables.
        ''' </summary>
        Public Shared Function GetLicenseCodesPhoneIDsDeletes(timeStamp As Date) As List(Of Structures.DB.ninja_keys_license_codes_phoneids_deletes)
            Dim sWhere As String
            sWhere = String.Format("RoboTimeStamp>'{0}'", MySqlDate(timeStamp, True))
            Dim dt = SQL2.SELECT_FROM_TABLE(DbTables.LicenseCodesPhoneIDsDeletes, sWhere, 0)
            Return HelpersBrileVia.Data.DataTableToList(Of Structures.DB.ninja_keys_license_codes_phoneids_deletes)(dt)
        End Function


        ''' <summary>
        ''' Writes each licence code with SaveRow, keyed on its GUID. Every row that saves adds one
        ''' to cntUpdates, and every row that fails adds one to cntErrors. Because the counters are
        ''' ByRef and only added to, the caller must start them at zero. The Boolean result does not
        ''' reflect per-row failures.
        ''' </summary>
        Public Shared Function SaveLicenseCodes(licensingUseInternRequest As Boolean, licenseCodes As List(Of Structures.DB.ninja_keys_license_codes), ByRef cntErrors As Integer, ByRef cntInserts As Integer, ByRef cntUpdates As Integer) As Boolean
            For Each licenseCode In licenseCodes
                Dim dbFields As New List(Of FieldValue)
                ' The four shop and customer GUID columns are written only in this mode; otherwise
                ' the existing values in those columns are not touched.
                If licensingUseInternRequest Then
                    dbFields.Add(New FieldValue("CustomerGUID", licenseCode.CustomerGUID))
                    dbFields.Add(New FieldValue("ShopCustomerGUID", licenseCode.ShopCustomerGUID))
                    dbFields.Add(New FieldValue("ShopInvoiceGUID", licenseCode.ShopInvoiceGUID))
                    dbFields.Add(New FieldValue("ShopArticleGUID", licenseCode.ShopArticleGUID))
                End If
                dbFields.Add(New FieldValue("CustomerNumber", licenseCode.CustomerNumber))
                dbFields.Add(New FieldValue("InvoiceNumber", licenseCode.InvoiceNumber))
                dbFields.Add(New FieldValue("SchemeGUID", licenseCode.SchemeGUID))
                dbFields.Add(New FieldValue("BrandID", licenseCode.BrandID))
                dbFields.Add(New FieldValue("RequestedOn", licenseCode.RequestedOn))
                dbFields.Add(New FieldValue("LicenseKey", licenseCode.LicenseKey))
                dbFields.Add(New FieldValue("LicenseCounter", licenseCode.LicenseCounter))
                dbFields.Add(New FieldValue("Factor", licenseCode.Factor))
                ' The Booleans are stored as 1 or 0, which matches the IsActive=1 and IsTestKey=1
                ' tests in Licensing.
                dbFields.Add(New FieldValue("IsActive", IIf(licenseCode.IsActive, 1, 0)))
                dbFields.Add(New FieldValue("IsTestKey", IIf(licenseCode.IsTestKey, 1, 0)))
                dbFields.Add(New FieldValue("LicenseDate", licenseCode.LicenseDate))
                dbFields.Add(New FieldValue("ValidUntil", licenseCode.ValidUntil))
                dbFields.Add(New FieldValue("Firstname", licenseCode.Firstname))
                dbFields.Add(New FieldValue("Lastname", licenseCode.Lastname))
                dbFields.Add(New FieldValue("Company", licenseCode.Company))
                dbFields.Add(New FieldValue("CustomerNumber2", licenseCode.CustomerNumber2))
                dbFields.Add(New FieldValue("CreatedDate", licenseCode.CreatedDate))
                dbFields.Add(New FieldValue("ChangedDate", licenseCode.ChangedDate))
                ' The source's RoboTimeStamp is written as is, not a new time, so this copy keeps
                ' the source's change stamps.
                dbFields.Add(New FieldValue("RoboTimeStamp", licenseCode.RoboTimeStamp))
                ' The GUID is the key column and value. The counters do not tell an insert from an
                ' update: both land in cntUpdates.
                Dim ok = SQL2.SaveRow(DbTables.LicenseCodes, dbFields, "GUID", licenseCode.GUID, False)
                If ok Then
                    cntUpdates += 1
                Else
                    cntErrors += 1
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Uses the same save-and-count pattern as SaveLicenseCodes, for the params table.
        ''' </summary>
        Public Shared Function SaveLicenseCodesParams(licenseCodeParams As List(Of Structures.DB.ninja_keys_license_codes_params), ByRef cntErrors As Integer, ByRef cntInserts As Integer, ByRef cntUpdates As Integer) As Boolean
            For Each licenseCodeParam In licenseCodeParams
                Dim dbFields As New List(Of FieldValue)
                dbFields.Add(New FieldValue("LicenseCodeGUID", licenseCodeParam.LicenseCodeGUID))
                dbFields.Add(New FieldValue("Params", licenseCodeParam.Params))
                dbFields.Add(New FieldValue("CreatedDate", licenseCodeParam.CreatedDate))
                dbFields.Add(New FieldValue("RoboTimeStamp", licenseCodeParam.RoboTimeStamp))
                Dim ok = SQL2.SaveRow(DbTables.LicenseCodesParams, dbFields, "GUID", licenseCodeParam.GUID, False)
                If ok Then
                    cntUpdates += 1
                Else
                    cntErrors += 1
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Uses the same save-and-count pattern, for the phone-ID table. The MD5 is copied from the
        ''' incoming row, not computed here.
        ''' </summary>
        Public Shared Function SaveLicenseCodesPhoneIDs(phoneIDs As List(Of Structures.DB.ninja_keys_license_codes_phoneids), ByRef cntErrors As Integer, ByRef cntInserts As Integer, ByRef cntUpdates As Integer) As Boolean
            For Each phoneID In phoneIDs
                Dim dbFields As New List(Of FieldValue)
                dbFields.Add(New FieldValue("LicenseKey", phoneID.LicenseKey))
                dbFields.Add(New FieldValue("PhoneId", phoneID.PhoneId))
                dbFields.Add(New FieldValue("MD5", phoneID.MD5))
                dbFields.Add(New FieldValue("PhoneStatus", phoneID.PhoneStatus))
                dbFields.Add(New FieldValue("SoftwareVersion", phoneID.SoftwareVersion))
                dbFields.Add(New FieldValue("LocalIP", phoneID.LocalIP))
                dbFields.Add(New FieldValue("WinUser", phoneID.WinUser))
                dbFields.Add(New FieldValue("LastVersionUpdate", phoneID.LastVersionUpdate))
                dbFields.Add(New FieldValue("CreatedDate", phoneID.CreatedDate))
                dbFields.Add(New FieldValue("RoboTimeStamp", phoneID.RoboTimeStamp))
                Dim ok = SQL2.SaveRow(DbTables.LicenseCodesPhoneIDs, dbFields, "GUID", phoneID.GUID, False)
                If ok Then
                    cntUpdates += 1
                Else
                    cntErrors += 1
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Uses the same save-and-count pattern, for the log table.
        ''' </summary>
        Public Shared Function SaveLicenseCodesLogs(logs As List(Of Structures.DB.ninja_keys_license_codes_logs), ByRef cntErrors As Integer, ByRef cntInserts As Integer, ByRef cntUpdates As Integer) As Boolean
            For Each log In logs
                Dim dbFields As New List(Of FieldValue)
                dbFields.Add(New FieldValue("LicenseKey", log.LicenseKey))
                dbFields.Add(New FieldValue("PhoneId", log.PhoneId))
                dbFields.Add(New FieldValue("PhoneStatus", log.PhoneStatus))
                dbFields.Add(New FieldValue("SoftwareVersion", log.SoftwareVersion))
                dbFields.Add(New FieldValue("Reason", log.Reason))
                dbFields.Add(New FieldValue("ReasonString", log.ReasonString))
                dbFields.Add(New FieldValue("CreatedDate", log.CreatedDate))
                dbFields.Add(New FieldValue("RoboTimeStamp", log.RoboTimeStamp))
                Dim ok = SQL2.SaveRow(DbTables.LicenseCodesLogs, dbFields, "GUID", log.GUID, False)
                If ok Then
                    cntUpdates += 1
                Else
                    cntErrors += 1
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Makes a value fit inside a single-quoted MySQL literal by doubling backslashes and
        ''' single quotes. For example, O'Brien becomes O''Brien and C:\x becomes C:\\x.
        ''' </summary>
        Private Shared Function SqlEscape(value As String) As String
            Return Replace(Replace(value, "\", "\\"), "'", "''")
        End Function

        ''' <summary>
        ''' Deletes the logs of each listed phone one by one, then removes all the listed phone-ID
        ''' rows in a single statement. cntDeletes is set, not added to, and holds the number of
        ''' GUIDs requested, not the number of rows the database removed.
        ''' </summary>
        Public Shared Function DeletePhoneIDs(phoneIDsDeletes As List(Of Structures.DB.ninja_keys_license_codes_phoneids_deletes), ByRef cntErrors As Integer, ByRef cntDeletes As Integer) As Boolean
            Dim arr As New ArrayList
            For Each phoneIDsDelete In phoneIDsDeletes
                ' The GUID is escaped here because it is later quoted inside the batched IN list.
                arr.Add(SqlEscape(phoneIDsDelete.PhoneIdGUID))

                Dim sWhere As New Text.StringBuilder
                ' Logs are matched by licence key plus phone ID, not by GUID, so every log line of
                ' that phone under that key goes.
                sWhere.AppendFormat("LicenseKey='{0}' AND PhoneID='{1}'", SqlEscape(phoneIDsDelete.LicenseKey), SqlEscape(phoneIDsDelete.PhoneId))
                SQL2.DELETE_FROM_TABLE(DbTables.LicenseCodesLogs, sWhere)
            Next
            ' An empty input list skips the batched delete, and cntDeletes ends at 0.
            If arr.Count > 0 Then
                Dim sWhere As New Text.StringBuilder
                sWhere.AppendFormat("GUID IN ({0})", HelpersBrileVia.Common.ArrayToString(arr, ",", "'", "'"))
                SQL2.DELETE_FROM_TABLE(DbTables.LicenseCodesPhoneIDs, sWhere)
            End If
            cntDeletes = arr.Count
            Return True
        End Function

#End Region

    End Class

    Partial Public Class Licensing
        ''' <summary>
        ''' Both table names are resolved once, when the class is initialised, and are shared by
        ''' every query below.
        ''' </summary>
        Private Shared dbTableCodes As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes)
        Private Shared dbTablePhoneIds As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_phoneids)

        Private Shared Function SqlEscape(value As String) As String
            Return Replace(Replace(value, "\", "\\"), "'", "''")
        End Function

        ''' <summary>
        ''' Updates one phone-ID row by its GUID. PhoneId and MD5 are set in the same statement, so
        ''' the stored hash always matches the new ID. The MD5 is the hex hash of newPhoneID.
        ''' </summary>
        Public Shared Function UpdatePhoneID(phoneIdGUID As String, newPhoneID As String) As Boolean
            Dim sql As New Text.StringBuilder
            sql.AppendFormat("UPDATE {0}", dbTablePhoneIds)
            sql.AppendFormat(" SET PhoneId='{0}', MD5='{1}'", SqlEscape(newPhoneID), HelpersBrileVia.Crypt.MD5.MD5Hash(newPhoneID, HelpersBrileVia.Crypt.MD5.MD5Format.Hex))
            sql.AppendFormat(" WHERE GUID='{0}'", SqlEscape(phoneIdGUID))
            Return SQL2.ExecuteCommand(sql)
        End Function

        ''' <summary>
        ''' Targets rows by licence key and the old phone ID instead of by GUID. Every row with that
        ''' pair is updated, and all of them get the same new ID and hash.
        ''' </summary>
        Public Shared Function UpdatePhoneID(licenseKey As String, oldPhoneID As String, newPhoneID As String) As Boolean
            Dim sql As New Text.StringBuilder
            sql.AppendFormat("UPDATE {0}", dbTablePhoneIds)
            sql.AppendFormat(" SET PhoneId='{0}', MD5='{1}'", SqlEscape(newPhoneID), HelpersBrileVia.Crypt.MD5.MD5Hash(newPhoneID, HelpersBrileVia.Crypt.MD5.MD5Format.Hex))
            sql.AppendFormat(" WHERE LicenseKey='{0}'", SqlEscape(licenseKey))
            sql.AppendFormat(" AND PhoneId='{0}'", SqlEscape(oldPhoneID))
            Return SQL2.ExecuteCommand(sql)
        End Function

        ''' <summary>
        ''' Returns the licence key of an active test key in the scheme that is registered under
        ''' either LICID or LICID_Left, or "" when there is none. With several matches and no ORDER
        ''' BY, which row comes back is up to GetDataRow and the database.
        ''' </summary>
        Public Shared Function GetTestLicenseKey(schemeGUID As String, LICID As String, LICID_Left As String) As String
            Dim retVal As String = ""
            Dim sql As New Text.StringBuilder
            sql.AppendFormat("SELECT LC.LicenseKey, LCP.GUID AS PhoneIdGUID, LCP.PhoneId FROM {0} AS LC, {1} AS LCP", dbTableCodes, dbTablePhoneIds)
            sql.Append(" WHERE LC.LicenseKey = LCP.LicenseKey")
            sql.AppendFormat(" AND LC.SchemeGUID='{0}'", SqlEscape(schemeGUID))
            sql.AppendFormat(" AND (LCP.PhoneId='{0}' OR LCP.PhoneId='{1}')", SqlEscape(LICID), SqlEscape(LICID_Left))
            sql.Append(" AND LC.IsActive=1")
            sql.Append(" AND LC.IsTestKey=1")
            Dim dr = SQL2.GetDataRow(sql.ToString)
            If Not IsNothing(dr) Then
                retVal = dr("LicenseKey")

                Dim phoneIdGUID As String = dr("PhoneIdGUID")
                Dim existingPhoneID As String = dr("PhoneId")
                ' A stored ID of 36 characters or fewer is overwritten with LICID. For example, a
                ' row found through a 36-character LICID_Left is upgraded to LICID, while a longer
                ' stored ID stays as it is. The update runs even when the stored ID already equals
                ' LICID.
                If existingPhoneID.Length <= 36 Then
                    UpdatePhoneID(phoneIdGUID, LICID)
                End If
            End If
            Return retVal
        End Function

        ''' <summary>
        ''' Same lookup and phone-ID upgrade as GetTestLicenseKey, but without the IsActive and
        ''' IsTestKey filters, so inactive keys and test keys also match.
        ''' </summary>
        Public Shared Function GetExistingLicenseKey(schemeGUID As String, LICID As String, LICID_Left As String) As String
            Dim retVal As String = ""
            Dim sql As New Text.StringBuilder
            sql.AppendFormat("SELECT LC.LicenseKey, LCP.GUID AS PhoneIdGUID, LCP.PhoneId FROM {0} AS LC, {1} AS LCP", dbTableCodes, dbTablePhoneIds)
            sql.Append(" WHERE LC.LicenseKey = LCP.LicenseKey")
            sql.AppendFormat(" AND LC.SchemeGUID='{0}'", SqlEscape(schemeGUID))
            sql.AppendFormat(" AND (LCP.PhoneId='{0}' OR LCP.PhoneId='{1}')", SqlEscape(LICID), SqlEscape(LICID_Left))
            Dim dr = SQL2.GetDataRow(sql.ToString)
            If Not IsNothing(dr) Then
                retVal = dr("LicenseKey")

                Dim phoneIdGUID As String = dr("PhoneIdGUID")
                Dim existingPhoneID As String = dr("PhoneId")
                If existingPhoneID.Length <= 36 Then
                    UpdatePhoneID(phoneIdGUID, LICID)
                End If
            End If
            Return retVal
        End Function

        ''' <summary>
        ''' Uses the same join and filters as GetExistingLicenseKey, but only counts the matches and
        ''' never rewrites a phone ID. Any match at all, including an inactive or test key, gives
        ''' True.
        ''' </summary>
        Public Shared Function HasBrandLicense(schemeGUID As String, LICID As String, LICID_Left As String) As Boolean
            Dim sqlHasLicense As New Text.StringBuilder
            sqlHasLicense.AppendFormat("SELECT COUNT(*) FROM {0} AS LC, {1} AS LCP", dbTableCodes, dbTablePhoneIds)
            sqlHasLicense.Append(" WHERE LC.LicenseKey = LCP.LicenseKey")
            sqlHasLicense.AppendFormat(" AND LC.SchemeGUID='{0}'", SqlEscape(schemeGUID))
            sqlHasLicense.AppendFormat(" AND (LCP.PhoneId='{0}' OR LCP.PhoneId='{1}')", SqlEscape(LICID), SqlEscape(LICID_Left))
            Return SQL2.GetScalar(sqlHasLicense) > 0
        End Function

    End Class


End Class

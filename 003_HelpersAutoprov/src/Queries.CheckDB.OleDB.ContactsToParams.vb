Imports HelpersBrileVia

Partial Public Class Queries
    Partial Public Class CheckDB


        Partial Private Class OleDB
            Inherits HelpersBrileVia.SQL2.OleDB.CheckDB

            ''' <summary>
            ''' Layout for the contacts table. Unlike files and logs, its CreatedDate column gets an
            ''' empty third argument rather than an OleDbDate value.
            ''' </summary>
            Private Shared Sub contacts()
                Dim tableFields As New ArrayList
                ' In every layout here, GUID is the first entry and the only one whose last
                ' argument is True. Any column added later should keep that flag False unless it
                ' is meant to behave like GUID.
                tableFields.Add(New TableField("GUID", FieldType.ftString, "", True))
                ' ExternGUID is declared as a memo field, while the other GUID columns in this sub
                ' use ftString.
                tableFields.Add(New TableField("ExternGUID", FieldType.ftMemo, "", False))
                tableFields.Add(New TableField("SchemeGUID", FieldType.ftString, "", False))
                tableFields.Add(New TableField("GroupGUID", FieldType.ftString, "", False))

                ' Persistent and ReadOnly pass an empty third argument, whereas boolean columns in
                ' the other subs pass "0".
                tableFields.Add(New TableField("Persistent", FieldType.ftBoolean, "", False))
                tableFields.Add(New TableField("ReadOnly", FieldType.ftBoolean, "", False))

                tableFields.Add(New TableField("Firstname", FieldType.ftCharacter, "", False))
                tableFields.Add(New TableField("Lastname", FieldType.ftCharacter, "", False))
                tableFields.Add(New TableField("Company", FieldType.ftVarchar255, "", False))
                tableFields.Add(New TableField("Position", FieldType.ftCharacter, "", False))
                tableFields.Add(New TableField("Email", FieldType.ftVarchar255, "", False))
                tableFields.Add(New TableField("WebSite", FieldType.ftVarchar255, "", False))
                tableFields.Add(New TableField("Street", FieldType.ftCharacter, "", False))
                ' Zip is declared ftNumeric, so a value with letters or leading zeros would not
                ' match this column's declared type.
                tableFields.Add(New TableField("Zip", FieldType.ftNumeric, "", False))
                tableFields.Add(New TableField("City", FieldType.ftCharacter, "", False))
                tableFields.Add(New TableField("Country", FieldType.ftCharacter, "", False))
                ' SDI is the only ftDecimal column in this table. The other contact details are
                ' ftCharacter or ftVarchar255.
                tableFields.Add(New TableField("SDI", FieldType.ftDecimal, "", False))
                tableFields.Add(New TableField("Phone1", FieldType.ftCharacter, "", False))
                tableFields.Add(New TableField("Phone2", FieldType.ftCharacter, "", False))
                tableFields.Add(New TableField("Phone3", FieldType.ftCharacter, "", False))
                tableFields.Add(New TableField("Phone4", FieldType.ftCharacter, "", False))
                tableFields.Add(New TableField("Entity", FieldType.ftCharacter, "", False))
                tableFields.Add(New TableField("AccountSlot", FieldType.ftInt, "", False))
                tableFields.Add(New TableField("IsPresenceRelevant", FieldType.ftBoolean, "", False))

                tableFields.Add(New TableField("Remark", FieldType.ftVarchar255, "", False))

                tableFields.Add(New TableField("CreatedDate", FieldType.ftDate, "", False))
                tableFields.Add(New TableField("RoboTimeStamp", FieldType.ftDate, "", False))
                ' The whole list is handed over in one call, so all columns above must be added
                ' before this line. Anything added after the call is not part of the check.
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contacts), tableFields)
            End Sub

            ''' <summary>
            ''' Layout for the files table, which holds a file's name, size and raw content in one
            ''' row.
            ''' </summary>
            Private Shared Sub files()
                Dim tableFields As New ArrayList
                tableFields.Add(New TableField("GUID", FieldType.ftString, "", True))
                tableFields.Add(New TableField("SchemeGUID", FieldType.ftString, "", False))
                tableFields.Add(New TableField("FileName", FieldType.ftCharacter, "", False))
                ' FileSize is the first column in this document to pass "0" as its third argument.
                ' Columns with an empty string there pass nothing beyond the name and type.
                tableFields.Add(New TableField("FileSize", FieldType.ftLong, "0", False))
                ' FileBytes uses ftVarBinary, the only binary column type in these layouts.
                tableFields.Add(New TableField("FileBytes", FieldType.ftVarBinary, "", False))
                ' The third argument is computed when the sub runs, by calling OleDbDate with
                ' Nothing and True, rather than being a fixed string. The same call appears for
                ' CreatedDate in logs.
                tableFields.Add(New TableField("CreatedDate", FieldType.ftDate, HelpersBrileVia.Common.OleDbDate(Nothing, True), False))
                tableFields.Add(New TableField("RoboTimeStamp", FieldType.ftDate, "", False))
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_files), tableFields)
            End Sub

            ''' <summary>
            ''' Layout for the forms table. It has no SchemeGUID column, unlike files, groups, logs
            ''' and params.
            ''' </summary>
            Private Shared Sub forms()
                Dim tableFields As New ArrayList
                tableFields.Add(New TableField("GUID", FieldType.ftString, "", True))

                ' Integer and boolean columns here pass "0" as the third argument. The text
                ' columns description and content pass an empty string.
                tableFields.Add(New TableField("isActive", FieldType.ftBoolean, "0", False))
                tableFields.Add(New TableField("formType", FieldType.ftInt, "0", False))
                tableFields.Add(New TableField("description", FieldType.ftCharacter, "", False))
                tableFields.Add(New TableField("content", FieldType.ftVarchar255, "", False))
                tableFields.Add(New TableField("width", FieldType.ftInt, "0", False))
                tableFields.Add(New TableField("height", FieldType.ftInt, "0", False))
                tableFields.Add(New TableField("positioning", FieldType.ftInt, "0", False))

                ' Deleted followed by RoboTimeStamp closes the forms, groups, logs, messages and
                ' params layouts in the same order.
                tableFields.Add(New TableField("Deleted", FieldType.ftBoolean, "0", False))
                tableFields.Add(New TableField("RoboTimeStamp", FieldType.ftDate, "", False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_forms), tableFields)
            End Sub

            ''' <summary>
            ''' Layout for the groups table, keyed by GUID and tied to a scheme through SchemeGUID.
            ''' </summary>
            Private Shared Sub groups()
                Dim tableFields As New ArrayList
                tableFields.Add(New TableField("GUID", FieldType.ftString, "", True))
                tableFields.Add(New TableField("SchemeGUID", FieldType.ftString, "", False))

                tableFields.Add(New TableField("active", FieldType.ftBoolean, "0", False))
                tableFields.Add(New TableField("description", FieldType.ftCharacter, "", False))
                ' priorPoll and pollIndex are a boolean and an integer, each with "0" as the third
                ' argument. The longer params text goes into a ftVarchar255 column.
                tableFields.Add(New TableField("priorPoll", FieldType.ftBoolean, "0", False))
                tableFields.Add(New TableField("pollIndex", FieldType.ftInt, "0", False))
                tableFields.Add(New TableField("params", FieldType.ftVarchar255, "", False))

                tableFields.Add(New TableField("Deleted", FieldType.ftBoolean, "0", False))
                tableFields.Add(New TableField("RoboTimeStamp", FieldType.ftDate, "", False))
                ' The table name comes from the ninja_groups member, so renaming the physical
                ' table means changing what DB.GetTableName returns, not this list.
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_groups), tableFields)
            End Sub

            ''' <summary>
            ''' Layout for the logs table. Most of its request columns are ftString or ftCharacter
            ''' with an empty third argument.
            ''' </summary>
            Private Shared Sub logs()
                Dim tableFields As New ArrayList
                tableFields.Add(New TableField("GUID", FieldType.ftString, "", True))
                tableFields.Add(New TableField("schemeGUID", FieldType.ftString, "", False))
                tableFields.Add(New TableField("accountGUID", FieldType.ftString, "", False))
                ' The reqID, reqLIC and reqLCID request identifiers are declared as ftString
                ' alongside the other GUID-like columns. The display and credential columns
                ' further down use ftCharacter.
                tableFields.Add(New TableField("reqID", FieldType.ftString, "", False))
                tableFields.Add(New TableField("reqLIC", FieldType.ftString, "", False))
                tableFields.Add(New TableField("reqLCID", FieldType.ftString, "", False))
                tableFields.Add(New TableField("LicenseKey", FieldType.ftString, "", False))
                tableFields.Add(New TableField("VersionID", FieldType.ftString, "", False))
                tableFields.Add(New TableField("windowsUser", FieldType.ftString, "", False))
                tableFields.Add(New TableField("LocalIP", FieldType.ftString, "", False))
                tableFields.Add(New TableField("reqDisplayName", FieldType.ftCharacter, "", False))
                tableFields.Add(New TableField("reqUsername", FieldType.ftCharacter, "", False))
                tableFields.Add(New TableField("reqAuthUsername", FieldType.ftCharacter, "", False))
                tableFields.Add(New TableField("reqPassword", FieldType.ftCharacter, "", False))
                tableFields.Add(New TableField("reqIntUsername", FieldType.ftCharacter, "", False))
                tableFields.Add(New TableField("reqIntPassword", FieldType.ftCharacter, "", False))

                ' errorIndex is the only integer column in logs, and it passes "0" as its third
                ' argument.
                tableFields.Add(New TableField("errorIndex", FieldType.ftInt, "0", False))
                tableFields.Add(New TableField("responseParams", FieldType.ftVarchar255, "", False))

                ' CreatedDate here uses the same computed OleDbDate argument as in files, not the
                ' empty string used in contacts.
                tableFields.Add(New TableField("CreatedDate", FieldType.ftDate, HelpersBrileVia.Common.OleDbDate(Nothing, True), False))
                tableFields.Add(New TableField("Deleted", FieldType.ftBoolean, "0", False))
                tableFields.Add(New TableField("RoboTimeStamp", FieldType.ftDate, "", False))
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_logs), tableFields)
            End Sub


            ''' <summary>
            ''' Layout for the message_editor table. It has neither a Deleted nor a RoboTimeStamp
            ''' column, unlike the other layouts apart from files.
            ''' </summary>
            Private Shared Sub message_editor()
                Dim tableFields As New ArrayList
                tableFields.Add(New TableField("GUID", FieldType.ftString, "", True))
                tableFields.Add(New TableField("Message", FieldType.ftVarchar255, "", False))
                ' Width and Height are ftDecimal with third arguments "300" and "200", the only
                ' non-zero fixed values in this document.
                tableFields.Add(New TableField("Width", FieldType.ftDecimal, "300", False))
                tableFields.Add(New TableField("Height", FieldType.ftDecimal, "200", False))
                tableFields.Add(New TableField("Modal", FieldType.ftBoolean, "0", False))
                tableFields.Add(New TableField("FadeInMS", FieldType.ftDecimal, "0", False))
                tableFields.Add(New TableField("FormBorder", FieldType.ftBoolean, "0", False))
                ' Position is ftDecimal here, while the contacts Position column is ftCharacter
                ' under the same name.
                tableFields.Add(New TableField("Position", FieldType.ftDecimal, "0", False))
                tableFields.Add(New TableField("TopMost", FieldType.ftBoolean, "0", False))
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_message_editor), tableFields)
            End Sub


            ''' <summary>
            ''' Layout for the messages table, with no SchemeGUID column.
            ''' </summary>
            Private Shared Sub messages()
                Dim tableFields As New ArrayList
                tableFields.Add(New TableField("GUID", FieldType.ftString, "", True))
                tableFields.Add(New TableField("active", FieldType.ftBoolean, "0", False))
                tableFields.Add(New TableField("messageType", FieldType.ftInt, "0", False))
                ' LCID is ftNumeric with an empty third argument, while the neighbouring integer
                ' columns pass "0".
                tableFields.Add(New TableField("LCID", FieldType.ftNumeric, "", False))
                tableFields.Add(New TableField("messageId", FieldType.ftInt, "0", False))
                tableFields.Add(New TableField("messageXML", FieldType.ftVarchar255, "", False))
                tableFields.Add(New TableField("Deleted", FieldType.ftBoolean, "0", False))
                tableFields.Add(New TableField("RoboTimeStamp", FieldType.ftDate, "", False))
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_messages), tableFields)
            End Sub

            ''' <summary>
            ''' Layout for the params table, which mirrors groups in its GUID, SchemeGUID, active,
            ''' Deleted and RoboTimeStamp columns.
            ''' </summary>
            Private Shared Sub params()
                Dim tableFields As New ArrayList
                tableFields.Add(New TableField("GUID", FieldType.ftString, "", True))
                tableFields.Add(New TableField("SchemeGUID", FieldType.ftString, "", False))

                tableFields.Add(New TableField("active", FieldType.ftBoolean, "0", False))
                ' paramsType is declared ftBoolean, so it holds only two states, while messageType
                ' below is an integer.
                tableFields.Add(New TableField("paramsType", FieldType.ftBoolean, "0", False))
                tableFields.Add(New TableField("lcid", FieldType.ftNumeric, "", False))
                tableFields.Add(New TableField("messageType", FieldType.ftInt, "0", False))
                tableFields.Add(New TableField("params", FieldType.ftVarchar255, "", False))

                tableFields.Add(New TableField("Deleted", FieldType.ftBoolean, "0", False))
                tableFields.Add(New TableField("RoboTimeStamp", FieldType.ftDate, "", False))
                ' This is the last CheckDBTable call in the OleDB class shown here, and it checks
                ' the ninja_params table.
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_params), tableFields)
            End Sub

        End Class

    End Class
End Class

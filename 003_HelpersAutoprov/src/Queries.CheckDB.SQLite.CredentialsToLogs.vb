' Declares the expected column layout of several database tables and hands each layout to one
' shared table-check routine. Each Private Shared Sub builds a fresh ArrayList of TableField
' descriptors (name, field type, default text and two flags), then passes it with a table name
' resolved by DB.GetTableName from an AutoprovConsts.dbTables member to
' HelpersBrileVia.SQL2.CheckDBTable. The subs share no state and none calls another, so they can
' run in any order. Adding a column means adding one TableField line to the matching sub before
' its CheckDBTable call.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices.Marshal
Imports System.Web
Imports System.Web.HttpUtility
Imports HelpersBrileVia.Common
Imports HelpersBrileVia.SQL2
Imports HelpersBrileVia.SQL2.SQLite


Partial Public Class Queries

    Partial Public Class CheckDB


        Partial Private Class SQLite
            Inherits HelpersBrileVia.SQL2.SQLite.CheckDB


            ''' <summary>
            ''' Describes the account credentials table with eight fields, in list order from GUID
            ''' to RoboTimeStamp.
            ''' </summary>
            Private Shared Sub account_credentials()
                ' The list is untyped, so any object could be added; only TableField instances are
                ' added here and in every other sub of this class.
                Dim fields As New ArrayList

                ' In every sub the GUID field is the first entry and the only one whose fourth
                ' argument is True; all other fields pass False, False.
                fields.Add(New TableField("GUID", FieldType.Text, "", True, False))
                fields.Add(New TableField("AccountGUID", FieldType.Text, "", False, False))
                ' CredentialsIndex gets "0" as its default text, while the text fields get an
                ' empty string.
                fields.Add(New TableField("CredentialsIndex", FieldType.Number, "0", False, False))
                fields.Add(New TableField("DisplayName", FieldType.Text, "", False, False))
                fields.Add(New TableField("Username", FieldType.Text, "", False, False))
                fields.Add(New TableField("AuthUsername", FieldType.Text, "", False, False))
                fields.Add(New TableField("Password", FieldType.Text, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.Date, "", False, False))
                ' The table name comes from the enum through DB.GetTableName rather than a
                ' literal, so renaming is handled there and the field list stays unchanged.
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials), fields)

            End Sub
            ''' <summary>
            ''' Describes the autobackup table with six fields: GUID, three counters, a length and a
            ''' creation date.
            ''' </summary>
            Private Shared Sub autobackup()
                Dim fields As New ArrayList

                fields.Add(New TableField("GUID", FieldType.Text, "", True, False))
                ' Unlike the Number fields in account_credentials, forms, groups and logs, these
                ' four Number fields pass an empty default text instead of "0".
                fields.Add(New TableField("DataLength", FieldType.Number, "", False, False))
                fields.Add(New TableField("CntTables", FieldType.Number, "", False, False))
                fields.Add(New TableField("CntRows", FieldType.Number, "", False, False))
                fields.Add(New TableField("CntErrors", FieldType.Number, "", False, False))
                ' The default is produced by OleDbDate from Date.MinValue with True as its second
                ' argument, rather than the empty string other date fields use; files and logs use
                ' the same default for CreatedDate.
                fields.Add(New TableField("CreatedDate", FieldType.Date, OleDbDate(Date.MinValue, True), False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_autobackup), fields)

            End Sub
            ''' <summary>
            ''' Describes the contact groups table with nine fields; Persistent, ReadOnly and
            ''' Expanded are Number fields with empty default text.
            ''' </summary>
            Private Shared Sub contact_groups()
                Dim fields As New ArrayList

                fields.Add(New TableField("GUID", FieldType.Text, "", True, False))
                fields.Add(New TableField("ExternGUID", FieldType.Text, "", False, False))
                fields.Add(New TableField("SchemeGUID", FieldType.Text, "", False, False))
                fields.Add(New TableField("Persistent", FieldType.Number, "", False, False))
                fields.Add(New TableField("ReadOnly", FieldType.Number, "", False, False))
                fields.Add(New TableField("Expanded", FieldType.Number, "", False, False))
                fields.Add(New TableField("Designation", FieldType.Text, "", False, False))
                ' Here CreatedDate keeps an empty default, unlike the OleDbDate(Date.MinValue,
                ' True) default in autobackup, files and logs.
                fields.Add(New TableField("CreatedDate", FieldType.Date, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.Date, "", False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contact_groups), fields)

            End Sub
            ''' <summary>
            ''' Describes the contacts table, the widest here at 27 fields, from GUID through
            ''' RoboTimeStamp.
            ''' </summary>
            Private Shared Sub contacts()
                Dim fields As New ArrayList

                fields.Add(New TableField("GUID", FieldType.Text, "", True, False))
                fields.Add(New TableField("ExternGUID", FieldType.Text, "", False, False))
                fields.Add(New TableField("SchemeGUID", FieldType.Text, "", False, False))
                ' GroupGUID is plain Text with no link declared to the contact groups table; any
                ' relation between the two tables is not expressed in this field list.
                fields.Add(New TableField("GroupGUID", FieldType.Text, "", False, False))
                fields.Add(New TableField("Persistent", FieldType.Number, "", False, False))
                fields.Add(New TableField("ReadOnly", FieldType.Number, "", False, False))
                fields.Add(New TableField("Firstname", FieldType.Text, "", False, False))
                fields.Add(New TableField("Lastname", FieldType.Text, "", False, False))
                fields.Add(New TableField("Company", FieldType.Text, "", False, False))
                fields.Add(New TableField("Position", FieldType.Text, "", False, False))
                fields.Add(New TableField("Email", FieldType.Text, "", False, False))
                fields.Add(New TableField("WebSite", FieldType.Text, "", False, False))
                fields.Add(New TableField("Street", FieldType.Text, "", False, False))
                fields.Add(New TableField("Zip", FieldType.Text, "", False, False))
                fields.Add(New TableField("City", FieldType.Text, "", False, False))
                fields.Add(New TableField("Country", FieldType.Text, "", False, False))
                ' SDI, AccountSlot and IsPresenceRelevant are the only Number fields besides
                ' Persistent and ReadOnly in this table; all take an empty default text.
                fields.Add(New TableField("SDI", FieldType.Number, "", False, False))
                fields.Add(New TableField("Phone1", FieldType.Text, "", False, False))
                fields.Add(New TableField("Phone2", FieldType.Text, "", False, False))
                fields.Add(New TableField("Phone3", FieldType.Text, "", False, False))
                fields.Add(New TableField("Phone4", FieldType.Text, "", False, False))
                fields.Add(New TableField("Entity", FieldType.Text, "", False, False))
                fields.Add(New TableField("AccountSlot", FieldType.Number, "", False, False))
                fields.Add(New TableField("IsPresenceRelevant", FieldType.Number, "", False, False))
                fields.Add(New TableField("Remark", FieldType.Text, "", False, False))
                ' As in contact_groups, CreatedDate has an empty default here.
                fields.Add(New TableField("CreatedDate", FieldType.Date, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.Date, "", False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contacts), fields)

            End Sub
            ''' <summary>
            ''' Describes the files table with seven fields, including a size counter and the raw
            ''' content.
            ''' </summary>
            Private Shared Sub files()
                Dim fields As New ArrayList

                fields.Add(New TableField("GUID", FieldType.Text, "", True, False))
                fields.Add(New TableField("SchemeGUID", FieldType.Text, "", False, False))
                fields.Add(New TableField("FileName", FieldType.Text, "", False, False))
                ' FileSize defaults to "0", while FileBytes below defaults to an empty string.
                fields.Add(New TableField("FileSize", FieldType.Number, "0", False, False))
                ' FileBytes is the only field in this class declared as FieldType.Blob; every
                ' other field is Text, Number or Date.
                fields.Add(New TableField("FileBytes", FieldType.Blob, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldType.Date, OleDbDate(Date.MinValue, True), False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.Date, "", False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_files), fields)

            End Sub
            ''' <summary>
            ''' Describes the forms table with ten fields; every Number field, including Deleted,
            ''' gets "0" as its default.
            ''' </summary>
            Private Shared Sub forms()
                Dim fields As New ArrayList

                fields.Add(New TableField("GUID", FieldType.Text, "", True, False))
                fields.Add(New TableField("isActive", FieldType.Number, "0", False, False))
                fields.Add(New TableField("formType", FieldType.Number, "0", False, False))
                fields.Add(New TableField("description", FieldType.Text, "", False, False))
                fields.Add(New TableField("content", FieldType.Text, "", False, False))
                fields.Add(New TableField("width", FieldType.Number, "0", False, False))
                fields.Add(New TableField("height", FieldType.Number, "0", False, False))
                fields.Add(New TableField("positioning", FieldType.Number, "0", False, False))
                ' Deleted is a Number field with default "0"; forms, groups and logs declare it,
                ' the other tables do not.
                fields.Add(New TableField("Deleted", FieldType.Number, "0", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.Date, "", False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_forms), fields)

            End Sub
            ''' <summary>
            ''' Describes the groups table with nine fields, keyed by GUID and carrying a SchemeGUID
            ''' like contacts, files and logs.
            ''' </summary>
            Private Shared Sub groups()
                Dim fields As New ArrayList

                fields.Add(New TableField("GUID", FieldType.Text, "", True, False))
                fields.Add(New TableField("SchemeGUID", FieldType.Text, "", False, False))
                fields.Add(New TableField("active", FieldType.Number, "0", False, False))
                fields.Add(New TableField("description", FieldType.Text, "", False, False))
                ' priorPoll and pollIndex are both Number fields defaulting to "0".
                fields.Add(New TableField("priorPoll", FieldType.Number, "0", False, False))
                fields.Add(New TableField("pollIndex", FieldType.Number, "0", False, False))
                fields.Add(New TableField("params", FieldType.Text, "", False, False))
                fields.Add(New TableField("Deleted", FieldType.Number, "0", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.Date, "", False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_groups), fields)

            End Sub
            ''' <summary>
            ''' Describes the logs table with 21 fields, mostly Text columns of request data plus an
            ''' error index, creation date and Deleted flag.
            ''' </summary>
            Private Shared Sub logs()
                Dim fields As New ArrayList

                fields.Add(New TableField("GUID", FieldType.Text, "", True, False))
                ' The field names here begin in lower case (schemeGUID, accountGUID) while other
                ' tables use SchemeGUID and AccountGUID, so code reading columns by name must use
                ' this exact spelling.
                fields.Add(New TableField("schemeGUID", FieldType.Text, "", False, False))
                fields.Add(New TableField("accountGUID", FieldType.Text, "", False, False))
                fields.Add(New TableField("reqID", FieldType.Text, "", False, False))
                fields.Add(New TableField("reqLIC", FieldType.Text, "", False, False))
                fields.Add(New TableField("reqLCID", FieldType.Text, "", False, False))
                fields.Add(New TableField("LicenseKey", FieldType.Text, "", False, False))
                fields.Add(New TableField("VersionID", FieldType.Text, "", False, False))
                fields.Add(New TableField("windowsUser", FieldType.Text, "", False, False))
                fields.Add(New TableField("LocalIP", FieldType.Text, "", False, False))
                fields.Add(New TableField("reqDisplayName", FieldType.Text, "", False, False))
                fields.Add(New TableField("reqUsername", FieldType.Text, "", False, False))
                fields.Add(New TableField("reqAuthUsername", FieldType.Text, "", False, False))
                fields.Add(New TableField("reqPassword", FieldType.Text, "", False, False))
                fields.Add(New TableField("reqIntUsername", FieldType.Text, "", False, False))
                fields.Add(New TableField("reqIntPassword", FieldType.Text, "", False, False))
                ' errorIndex is the only Number field in this table besides Deleted, and both
                ' default to "0".
                fields.Add(New TableField("errorIndex", FieldType.Number, "0", False, False))
                fields.Add(New TableField("responseParams", FieldType.Text, "", False, False))
                ' CreatedDate uses the same OleDbDate(Date.MinValue, True) default as autobackup
                ' and files.
                fields.Add(New TableField("CreatedDate", FieldType.Date, OleDbDate(Date.MinValue, True), False, False))
                fields.Add(New TableField("Deleted", FieldType.Number, "0", False, False))
                ' Every table in this class ends with a RoboTimeStamp Date field with an empty
                ' default, always declared as the last entry.
                fields.Add(New TableField("RoboTimeStamp", FieldType.Date, "", False, False))
                ' Hands the 21 descriptors to CheckDBTable under the table name resolved for
                ' ninja_logs.
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_logs), fields)

            End Sub

        End Class


    End Class
End Class

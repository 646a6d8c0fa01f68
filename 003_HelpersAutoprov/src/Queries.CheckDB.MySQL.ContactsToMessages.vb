' Describes the column layout that seven MySQL tables are expected to have: contacts, files,
' forms, groups, logs, message editor settings and messages. Each Private Shared Sub fills an
' ArrayList with TableField entries in column order, resolves the physical table name through
' DB.GetTableName from an AutoprovConsts.dbTables member, and hands both to
' HelpersBrileVia.SQL2.CheckDBTable. The subs share no state with one another, so they can run in
' any order. Only the logs routine does more: it first issues two ALTER TABLE statements, each in
' its own Try, and then runs the same check on the adjusted table.
Imports AutoprovConsts
Imports HelpersBrileVia.Consts

Partial Public Class Queries
    Partial Public Class CheckDB
        Partial Private Class MySQL
            Inherits HelpersBrileVia.SQL2.MySQL.CheckDB

            ''' <summary>
            ''' Builds the contacts layout, from the GUID key through personal, address, phone and
            ''' account fields, and ends with the CreatedDate and RoboTimeStamp pair that several
            ''' other tables also use.
            ''' </summary>
            Private Shared Sub contacts()
                ' An untyped ArrayList keeps TableField entries in insertion order, and that order
                ' is the intended column sequence, so Add calls must stay in the order the columns
                ' should appear.
                Dim listFields As New ArrayList
                ' GUID leads every list in this class; it leaves the third argument out because
                ' nothing comes before it, and it passes True in the sixth position, which no
                ' other field here sets.
                listFields.Add(New TableField("GUID", FieldType.CharGUID, , , , True))
                ' The third argument names the field added just before, e.g. ExternGUID points at
                ' GUID and SchemeGUID at ExternGUID; a new column inserted mid-list needs its
                ' predecessor here, and the field after it must then point at the new column.
                listFields.Add(New TableField("ExternGUID", FieldType.VarChar128, "GUID"))
                listFields.Add(New TableField("SchemeGUID", FieldType.CharGUID, "ExternGUID"))
                listFields.Add(New TableField("GroupGUID", FieldType.CharGUID, "SchemeGUID"))
                listFields.Add(New TableField("Persistent", FieldType.Int, "GroupGUID"))
                listFields.Add(New TableField("ReadOnly", FieldType.Int, "Persistent"))
                listFields.Add(New TableField("Firstname", FieldType.VarChar255, "ReadOnly"))
                listFields.Add(New TableField("Lastname", FieldType.VarChar255, "Firstname"))
                listFields.Add(New TableField("Company", FieldType.Text, "Lastname"))
                listFields.Add(New TableField("Position", FieldType.VarChar255, "Company"))
                listFields.Add(New TableField("Email", FieldType.Text, "Position"))
                listFields.Add(New TableField("WebSite", FieldType.Text, "Email"))
                listFields.Add(New TableField("Street", FieldType.VarChar255, "WebSite"))
                listFields.Add(New TableField("Zip", FieldType.UnsignedInt, "Street"))
                listFields.Add(New TableField("City", FieldType.VarChar255, "Zip"))
                listFields.Add(New TableField("Country", FieldType.VarChar255, "City"))
                listFields.Add(New TableField("SDI", FieldType.EnumInt, "Country"))
                listFields.Add(New TableField("Phone1", FieldType.VarChar255, "SDI"))
                listFields.Add(New TableField("Phone2", FieldType.VarChar255, "Phone1"))
                listFields.Add(New TableField("Phone3", FieldType.VarChar255, "Phone2"))
                listFields.Add(New TableField("Phone4", FieldType.VarChar255, "Phone3"))
                listFields.Add(New TableField("Entity", FieldType.VarChar255, "Phone4"))
                listFields.Add(New TableField("AccountSlot", FieldType.EnumInt, "Entity"))
                listFields.Add(New TableField("IsPresenceRelevant", FieldType.Int, "AccountSlot"))
                listFields.Add(New TableField("Remark", FieldType.Text, "IsPresenceRelevant"))
                listFields.Add(New TableField("CreatedDate", FieldType.DateTime, "Remark"))
                ' RoboTimeStamp is the only field here that passes True as the fourth argument,
                ' and it always closes the list when present.
                listFields.Add(New TableField("RoboTimeStamp", FieldType.TimeStamp, "CreatedDate", True))
                ' The table name is not hard-coded; GetTableName maps the enum member to the name
                ' that CheckDBTable receives along with the ordered field list.
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contacts), listFields)
            End Sub

            ''' <summary>
            ''' Lays out the files table: scheme link, file name, a 64-bit size, the raw bytes and
            ''' the creation and timestamp pair.
            ''' </summary>
            Private Shared Sub files()
                Dim listFields As New ArrayList
                listFields.Add(New TableField("GUID", FieldType.CharGUID, , , , True))
                listFields.Add(New TableField("SchemeGUID", FieldType.CharGUID, "GUID"))
                listFields.Add(New TableField("FileName", FieldType.VarChar255, "SchemeGUID"))
                listFields.Add(New TableField("FileSize", FieldType.Int64, "FileName"))
                ' FileBytes stores the content as a blob, while FileSize is a separate column;
                ' nothing in this routine derives one from the other.
                listFields.Add(New TableField("FileBytes", FieldType.MediumBlob, "FileSize"))
                listFields.Add(New TableField("CreatedDate", FieldType.DateTime, "FileBytes"))
                listFields.Add(New TableField("RoboTimeStamp", FieldType.TimeStamp, "CreatedDate", True))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_files), listFields)
            End Sub

            ''' <summary>
            ''' Lays out the forms table, whose rows carry an active flag, a form type, text
            ''' content, width and height, a positioning value and a Deleted flag ahead of the
            ''' timestamp.
            ''' </summary>
            Private Shared Sub forms()
                Dim listFields As New ArrayList
                listFields.Add(New TableField("GUID", FieldType.CharGUID, , , , True))
                listFields.Add(New TableField("isActive", FieldType.Int, "GUID"))
                listFields.Add(New TableField("formType", FieldType.EnumInt, "isActive"))
                listFields.Add(New TableField("description", FieldType.VarChar255, "formType"))
                listFields.Add(New TableField("content", FieldType.Text, "description"))
                listFields.Add(New TableField("width", FieldType.MediumInt, "content"))
                listFields.Add(New TableField("height", FieldType.MediumInt, "width"))
                listFields.Add(New TableField("positioning", FieldType.EnumInt, "height"))
                listFields.Add(New TableField("Deleted", FieldType.Int, "positioning"))
                listFields.Add(New TableField("RoboTimeStamp", FieldType.TimeStamp, "Deleted", True))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_forms), listFields)
            End Sub

            ''' <summary>
            ''' Lays out the groups table, each group tied to a scheme and carrying poll settings
            ''' (priorPoll, pollIndex) and free-text params before the Deleted flag.
            ''' </summary>
            Private Shared Sub groups()
                Dim listFields As New ArrayList
                listFields.Add(New TableField("GUID", FieldType.CharGUID, , , , True))
                listFields.Add(New TableField("SchemeGUID", FieldType.CharGUID, "GUID"))
                listFields.Add(New TableField("active", FieldType.Int, "SchemeGUID"))
                listFields.Add(New TableField("description", FieldType.VarChar255, "active"))
                listFields.Add(New TableField("priorPoll", FieldType.Int, "description"))
                listFields.Add(New TableField("pollIndex", FieldType.EnumInt, "priorPoll"))
                listFields.Add(New TableField("params", FieldType.Text, "pollIndex"))
                listFields.Add(New TableField("Deleted", FieldType.Int, "params"))
                listFields.Add(New TableField("RoboTimeStamp", FieldType.TimeStamp, "Deleted", True))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_groups), listFields)
            End Sub

            ''' <summary>
            ''' Lays out the logs table of request details and response data, but unlike the other
            ''' routines adjusts two existing columns with direct ALTER statements before running
            ''' the shared check.
            ''' </summary>
            Private Shared Sub logs()
                ' The name is resolved once and reused by both ALTER statements and by
                ' CheckDBTable, so all three act on the same table.
                Dim tableName As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_logs)
                Dim listFields As New ArrayList
                listFields.Add(New TableField("GUID", FieldType.CharGUID, , , , True))
                listFields.Add(New TableField("schemeGUID", FieldType.CharGUID, "GUID"))
                listFields.Add(New TableField("accountGUID", FieldType.CharGUID, "SchemeGUID"))
                listFields.Add(New TableField("reqID", FieldType.CharGUID, "accountGUID"))
                listFields.Add(New TableField("reqLIC", FieldType.VarChar255, "reqID"))
                listFields.Add(New TableField("reqLCID", FieldType.CharGUID, "reqLIC"))
                listFields.Add(New TableField("LicenseKey", FieldType.CharGUID, "reqLCID"))
                listFields.Add(New TableField("VersionID", FieldType.CharGUID, "LicenseKey"))
                listFields.Add(New TableField("WindowsUser", FieldType.VarChar255, "VersionID"))
                listFields.Add(New TableField("LocalIP", FieldType.CharGUID, "WindowsUser"))
                listFields.Add(New TableField("reqDisplayName", FieldType.VarChar255, "LocalIP"))
                listFields.Add(New TableField("reqUsername", FieldType.VarChar255, "reqDisplayName"))
                listFields.Add(New TableField("reqAuthUsername", FieldType.VarChar255, "reqUsername"))
                listFields.Add(New TableField("reqPassword", FieldType.VarChar255, "reqAuthUsername"))
                listFields.Add(New TableField("reqIntUsername", FieldType.VarChar255, "reqPassword"))
                listFields.Add(New TableField("reqIntPassword", FieldType.VarChar255, "reqIntUsername"))
                listFields.Add(New TableField("errorIndex", FieldType.EnumInt, "reqIntPassword"))
                listFields.Add(New TableField("responseParams", FieldType.Text, "errorIndex"))
                listFields.Add(New TableField("CreatedDate", FieldType.DateTime, "responseParams"))
                listFields.Add(New TableField("Deleted", FieldType.Int, "CreatedDate"))
                listFields.Add(New TableField("RoboTimeStamp", FieldType.TimeStamp, "Deleted", True))
                Try
                    ' Forces reqLIC to VARCHAR(255) NOT NULL with a default, the same size the
                    ' field list gives it. A failure here is ignored and does not stop the ALTER
                    ' below.
                    Dim strQuery As String = String.Format("ALTER TABLE {0} MODIFY {1} {2} NOT NULL DEFAULT '';", tableName, "reqLIC", "VARCHAR(255)")
                    HelpersBrileVia.SQL2.ExecuteCommand(strQuery)
                Catch ex As Exception

                End Try
                ' Brings reqID to the type the field list gives it (a GUID, VARCHAR(40)) and keeps
                ' the values it holds.
                Try
                    ' String.Format fills {0} with the table name, {1} with the column and {2}
                    ' with the type, giving for example ALTER TABLE <name> MODIFY reqID
                    ' VARCHAR(40) NOT NULL DEFAULT ''; which then goes straight to ExecuteCommand.
                    Dim strQuery As String = String.Format("ALTER TABLE {0} MODIFY {1} {2} NOT NULL DEFAULT '';", tableName, "reqID", "VARCHAR(40)")
                    HelpersBrileVia.SQL2.ExecuteCommand(strQuery)
                Catch ex As Exception

                End Try
                ' Runs after both ALTER attempts, so the check compares the field list against
                ' columns that have already been modified whenever those statements succeeded.
                HelpersBrileVia.SQL2.CheckDBTable(tableName, listFields)
            End Sub

            ''' <summary>
            ''' Lays out the message editor settings: message text, window width and height, a modal
            ''' flag, a fade-in duration, border, position and topmost flags; this list ends at
            ''' TopMost and has no CreatedDate, Deleted or RoboTimeStamp field.
            ''' </summary>
            Private Shared Sub message_editor()
                Dim listFields As New ArrayList
                listFields.Add(New TableField("GUID", FieldType.CharGUID, , , , True))
                listFields.Add(New TableField("Message", FieldType.Text, "GUID"))
                listFields.Add(New TableField("Width", FieldType.MediumInt, "Message"))
                listFields.Add(New TableField("Height", FieldType.MediumInt, "Width"))
                listFields.Add(New TableField("Modal", FieldType.Int, "Height"))
                ' FadeInMS is declared LongInt while the neighbouring flags are plain Int.
                listFields.Add(New TableField("FadeInMS", FieldType.LongInt, "Modal"))
                listFields.Add(New TableField("FormBorder", FieldType.Int, "FadeInMS"))
                listFields.Add(New TableField("Position", FieldType.EnumInt, "FormBorder"))
                listFields.Add(New TableField("TopMost", FieldType.Int, "Position"))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_message_editor), listFields)
            End Sub

            ''' <summary>
            ''' Lays out the messages table: an active flag, a message type, an unsigned LCID, a
            ''' 64-bit enum message id and the message body as XML text, followed by Deleted and the
            ''' timestamp.
            ''' </summary>
            Private Shared Sub messages()
                Dim listFields As New ArrayList
                listFields.Add(New TableField("GUID", FieldType.CharGUID, , , , True))
                listFields.Add(New TableField("active", FieldType.Int, "GUID"))
                listFields.Add(New TableField("messageType", FieldType.EnumInt, "active"))
                listFields.Add(New TableField("LCID", FieldType.UnsignedInt, "messageType"))
                listFields.Add(New TableField("messageId", FieldType.EnumInt64, "LCID"))
                listFields.Add(New TableField("messageXML", FieldType.Text, "messageId"))
                listFields.Add(New TableField("Deleted", FieldType.Int, "messageXML"))
                listFields.Add(New TableField("RoboTimeStamp", FieldType.TimeStamp, "Deleted", True))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_messages), listFields)
            End Sub

        End Class
    End Class
End Class

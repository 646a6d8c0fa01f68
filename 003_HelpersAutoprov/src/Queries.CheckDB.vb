' Describes the expected column layout of several MySQL tables and hands each layout to
' HelpersBrileVia.SQL2.CheckDBTable to be checked against the database. Each private shared
' routine builds an ArrayList of TableField descriptors in column order. It then looks up the
' physical table name through DB.GetTableName with an AutoprovConsts.dbTables value and passes the
' name and the list together to CheckDBTable. The routines share no fields; each builds and
' discards its own list. Only the license-code routine changes its layout, controlled by a Boolean
' parameter.
Imports AutoprovConsts.dbTables
Imports System.Security.Cryptography

Partial Public Class Queries
    Partial Public Class CheckDB

        Partial Private Class MySQL
            Inherits HelpersBrileVia.SQL2.MySQL.CheckDB

            ''' <summary>
            ''' Builds the nine-column layout of the ninja_params table. Every field except the
            ''' first passes, as its third argument, the name of the field added just before it. The
            ''' list therefore forms an unbroken chain GUID, SchemeGUID, active, paramsType, lcid,
            ''' messageType, params, Deleted, RoboTimeStamp. Adding a column means giving it its
            ''' predecessor's name and pointing the following column at the new one, so the chain
            ''' stays continuous.
            ''' </summary>
            Private Shared Sub params()

                ' ArrayList is untyped and holds TableField objects; the order of the Add calls is
                ' the order in which CheckDBTable receives the fields.
                Dim fields As New ArrayList
                ' The key column always comes first in each list. In every routine it is the only
                ' entry built with False as the fourth argument and True as the sixth. It has no
                ' third argument because no column precedes it.
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID,, False,, True))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("SchemeGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "GUID"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("active", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.bool_, "SchemeGUID"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("paramsType", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.number32, "active"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("lcid", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.number24, "paramsType"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("messageType", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.number16, "lcid"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("params", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.longtext, "messageType"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("Deleted", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.bool_, "params"))
                ' RoboTimeStamp passes True as the fourth argument here, as it does in schemes,
                ' db_logs and the license-code table. The poll_counter and poll_incoming routines
                ' leave that argument out.
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.timestamp, "Deleted", True))
                ' The table name comes from DB.GetTableName applied to the enum value rather than
                ' from a literal, so the layout and the resolved name reach CheckDBTable in the
                ' same call.
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_params), fields)
            End Sub

            ''' <summary>
            ''' Builds the five-column layout of ninja_poll_requests. Unlike most tables here, its
            ''' key column is LICID, typed varchar_512 rather than GUID. The remaining columns chain
            ''' LCID, SchemeGUID, AccountGUID and PollDate in that order.
            ''' </summary>
            Private Shared Sub poll_requests()
                Dim fields As New ArrayList
                ' LICID takes the key position, with False fourth and True sixth, even though it
                ' is a string column; every other table in this file except poll_requests is keyed
                ' by a GUID column.
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("LICID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.varchar_512,, False,, True))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("LCID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.number32, "LICID"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("SchemeGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "LCID"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("AccountGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "SchemeGUID"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("PollDate", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.datetime, "AccountGUID"))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_requests), fields)
            End Sub

            ''' <summary>
            ''' Builds the five-column layout of ninja_poll_reload: a GUID key followed by
            ''' SchemeGUID, PollActionID, AccountGUID and the PollDateLimit datetime, each naming
            ''' its predecessor.
            ''' </summary>
            Private Shared Sub poll_reload()
                Dim fields As New ArrayList
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID,, False,, True))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("SchemeGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "GUID"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("PollActionID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "SchemeGUID"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("AccountGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "PollActionID"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("PollDateLimit", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.datetime, "AccountGUID"))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_reload), fields)
            End Sub

            ''' <summary>
            ''' Builds the nine-column layout of ninja_poll_messages. The GUID key is followed by
            ''' five GUID reference columns (MessageEditorGUID, SchemeGUID, GroupGUID, AccountGUID,
            ''' PollMessageID), then MessageLevel as number16 and two datetimes, MessageDateLimit
            ''' and CreatedDate.
            ''' </summary>
            Private Shared Sub poll_messages()
                Dim fields As New ArrayList
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID,, False,, True))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("MessageEditorGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "GUID"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("SchemeGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "MessageEditorGUID"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("GroupGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "SchemeGUID"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("AccountGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "GroupGUID"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("PollMessageID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "AccountGUID"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("MessageLevel", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.number16, "PollMessageID"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("MessageDateLimit", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.datetime, "MessageLevel"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("CreatedDate", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.datetime, "MessageDateLimit"))
                ' Passes the ninja_poll_messages enum value to DB.GetTableName, so a renamed table
                ' only needs the enum or the name lookup changed, not this list.
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_messages), fields)
            End Sub

            ''' <summary>
            ''' Builds the five-column layout of ninja_poll_counter: GUID key, SchemeGUID, a
            ''' PollCount counter, CreatedDate and RoboTimeStamp.
            ''' </summary>
            Private Shared Sub poll_counter()
                Dim fields As New ArrayList
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID,, False,, True))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("SchemeGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "GUID"))
                ' PollCount is the only field in this file given a fifth argument, the value 0,
                ' and the only one typed unsigned32.
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("PollCount", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.unsigned32, "SchemeGUID",, 0))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("CreatedDate", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.datetime, "PollCount"))
                ' This RoboTimeStamp omits the True fourth argument that the params, schemes,
                ' db_logs and license-code tables pass for the same column.
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.timestamp, "CreatedDate"))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_counter), fields)
            End Sub

            ''' <summary>
            ''' Builds the five-column layout of ninja_poll_incoming. LICID appears here as an
            ''' ordinary varchar_512 column after SchemeGUID, not as the key it is in poll_requests.
            ''' </summary>
            Private Shared Sub poll_incoming()
                Dim fields As New ArrayList
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID,, False,, True))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("SchemeGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "GUID"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("LICID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.varchar_512, "SchemeGUID"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("CreatedDate", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.datetime, "LICID"))
                ' As in poll_counter, RoboTimeStamp names only its predecessor and passes no
                ' fourth argument.
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.timestamp, "CreatedDate"))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_incoming), fields)
            End Sub

            ''' <summary>
            ''' Builds the 22-column layout of ninja_schemes, the longest list in the file. It mixes
            ''' flags (active, isBrand, disablePoll, priorPoll, the force flags, ACSActive,
            ''' Deleted), numeric settings, text settings and a validUntil date. Each field names
            ''' the one before it, so the chain runs unbroken from GUID to RoboTimeStamp.
            ''' </summary>
            Private Shared Sub schemes()
                Dim fields As New ArrayList
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID,, False,, True))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("Description", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.varchar_512, "GUID"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("active", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.bool_, "Description"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("isBrand", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.bool_, "active"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("fetchUrlSequence", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.number16, "isBrand"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("phoneId", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.varchar_512, "fetchUrlSequence"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("disablePoll", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.bool_, "phoneId"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("priorPoll", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.bool_, "disablePoll"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("pollTimer", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.number32, "priorPoll"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("pollIndex", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.number16, "pollTimer"))
                ' brandId is number64 here, while the license-code table stores BrandID as a GUID;
                ' the two columns use different field types.
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("brandId", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.number64, "pollIndex"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("setupTemplate", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.varchar_512, "brandId"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("ACSActive", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.bool_, "setupTemplate"))
                ' ACSServer is the only longtext column in this table; every other text column
                ' here is varchar_512.
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("ACSServer", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.longtext, "ACSActive"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("maxLicences", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.number64, "ACSServer"))

                ' The blank line above does not split the list, because validUntil names
                ' maxLicences as its predecessor and the chain continues.
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("validUntil", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.datetime, "maxLicences"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("forceDisplayName", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.bool_, "validUntil"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("forceUsername", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.bool_, "forceDisplayName"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("forceAuthUsername", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.bool_, "forceUsername"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("forcePassword", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.bool_, "forceAuthUsername"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("Deleted", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.bool_, "forcePassword"))
                ' The Deleted and RoboTimeStamp pair ends the list, with the same types and the
                ' True fourth argument used in the params table.
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.timestamp, "Deleted", True))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes), fields)
            End Sub

            ''' <summary>
            ''' Builds the seven-column layout of ninja_db_logs. Unlike every other routine here, no
            ''' field passes a third argument, so these entries name no predecessor. Their only
            ''' ordering is the order of the Add calls.
            ''' </summary>
            Private Shared Sub db_logs()
                Dim fields As New ArrayList
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID,, False,, True))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("agentGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("callerFunction", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.varchar_512))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("dbTable", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("sqlQuery", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.longtext))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("CreatedDate", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.datetime))
                ' The two commas skip the third argument so that True still lands in the fourth
                ' position, matching the RoboTimeStamp entries that do name a predecessor.
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.timestamp,, True))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_db_logs), fields)
            End Sub

            ''' <summary>
            ''' Builds the layout of ninja_keys_license_codes. useInternRequest decides whether four
            ''' extra GUID columns are inserted between the key and CustomerNumber: 20 fields when
            ''' it is False and 24 when it is True.
            ''' </summary>
            Private Shared Sub ninja_keys_license_codes(useInternRequest As Boolean)
                Dim fields As New ArrayList
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID,, False,, True))
                ' When useInternRequest is True, CustomerGUID, ShopCustomerGUID, ShopInvoiceGUID
                ' and ShopArticleGUID are added directly after GUID, each naming its predecessor.
                ' When it is False, none of them appear in the list.
                If useInternRequest Then
                    fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("CustomerGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "GUID"))
                    fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("ShopCustomerGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "CustomerGUID"))
                    fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("ShopInvoiceGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "ShopCustomerGUID"))
                    fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("ShopArticleGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "ShopInvoiceGUID"))
                End If
                ' IIf makes the predecessor of CustomerNumber follow the branch above. With
                ' useInternRequest True, the chain is GUID, CustomerGUID, ShopCustomerGUID,
                ' ShopInvoiceGUID, ShopArticleGUID, CustomerNumber. With False, it is GUID,
                ' CustomerNumber. Both operands are constant strings, so the fact that IIf
                ' evaluates both operands has no effect here.
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("CustomerNumber", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, IIf(useInternRequest, "ShopArticleGUID", "GUID")))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("InvoiceNumber", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "CustomerNumber"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("SchemeGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "InvoiceNumber"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("BrandID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "SchemeGUID"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("RequestedOn", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.datetime, "BrandID"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("LicenseKey", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.number8, "RequestedOn"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("LicenseCounter", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.number64, "LicenseKey"))
                ' Factor is the only double_ column in the file, and LicenseCounter above it is
                ' number64.
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("Factor", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.double_, "LicenseCounter"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("IsActive", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.bool_, "Factor"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("IsTestKey", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.bool_, "IsActive"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("LicenseDate", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.datetime, "IsTestKey"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("ValidUntil", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.datetime, "LicenseDate"))
                ' Firstname, Lastname and Company are longtext, with no length bound, unlike the
                ' varchar_512 text columns elsewhere in this file.
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("Firstname", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.longtext, "ValidUntil"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("Lastname", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.longtext, "Firstname"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("Company", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.longtext, "Lastname"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("CustomerNumber2", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.GUID, "Company"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("CreatedDate", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.datetime, "Company"))
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("ChangedDate", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.datetime, "CreatedDate"))
                ' RoboTimeStamp comes last, after ChangedDate, and passes True as the fourth
                ' argument, as in the params and schemes tables.
                fields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.timestamp, "ChangedDate", True))

                ' The same CheckDBTable call receives whichever of the two layouts was built, so
                ' the table name does not depend on useInternRequest.
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes), fields)
            End Sub

        End Class

    End Class
End Class

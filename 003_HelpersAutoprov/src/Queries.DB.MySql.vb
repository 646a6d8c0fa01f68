' Declares, for a MySQL and an OleDB back end, the expected column layout of several database
' tables and passes each layout to a shared checking routine. Every table method is Shared and
' self-contained: it fills a fresh ArrayList with TableField descriptors, each giving a column
' name, a FieldType and optional positional settings. It then hands that list and the name
' DB.GetTableName returns for a dbTables member to HelpersBrileVia.SQL2.CheckDBTable. No state is
' kept between calls, so any table method can run on its own. On the OleDB side, CheckDB calls the
' table methods in one fixed sequence.
Imports HelpersBrileVia.Common

Partial Public Class Queries
    Partial Public Class CheckDB

        Partial Private Class MySQL
            Inherits HelpersBrileVia.SQL2.MySQL.CheckDB

#Region "Tables"
            ''' <summary>
            ''' Describes the cancellation table: besides the key and timestamp columns it holds
            ''' customer, scheme, invoice, customer-number and license-key text plus a
            ''' CalculationMonth date. The header comment names a literal table, but the code checks
            ''' whatever name DB.GetTableName returns for the matching dbTables member, so the
            ''' comment and the checked name can differ.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license_calculation_cancellations()
                '----------------------------------------------------
                ' Tabelle:		1001_ninja_keys_request_license_calculation_cancellations
                ' ----------------------------------------------------
                Dim TableFields As New ArrayList
                ' In each MySQL table here, GUID is the only column that gets True in the sixth
                ' constructor position. The skipped positions keep the constructor's own defaults,
                ' so moving the True by one comma changes which setting it sets.
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.CHAR, , , , True))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("CustomerGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.CHAR))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("SchemeGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.CHAR))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("InvoiceNumber", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.CHAR))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("CustomerNumber", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.CHAR))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("LicenseKey", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.CHAR))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("CalculationMonth", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.DATE))
                ' In every MySQL table in this class, RoboTimeStamp gets True in the fourth
                ' position instead. The MySQL and OleDB TableField types are separate, so
                ' positions must be matched against this constructor, not the OleDB one.
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.TIMESTAMP, , True))
                ' The check happens only here, once the list is complete, and the columns reach
                ' the checker in the order they were added above.
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_calculation_cancellations), TableFields)
                ' ----------------------------------------------------
            End Sub
            ''' <summary>
            ''' Repeats the cancellation table's customer, scheme and month columns. It drops
            ''' invoice number, customer number and license key, and adds a PDF column.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license_calculation_hardcopy()
                '----------------------------------------------------
                ' Tabelle:		1001_ninja_keys_request_license_calculation_hardcopy
                ' ----------------------------------------------------
                Dim TableFields As New ArrayList
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.CHAR, , , , True))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("CustomerGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.CHAR))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("SchemeGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.CHAR))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("CalculationMonth", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.DATE))
                ' The PDF body is declared BLOB, whereas the error-log table's ErrorString uses
                ' BLOBTEXT.
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("PDF", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.BLOB))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.TIMESTAMP, , True))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_calculation_hardcopy), TableFields)
                ' ----------------------------------------------------
            End Sub
            ''' <summary>
            ''' Pricing rows tie a customer and scheme to a start date and a unit price. SchemeDesc
            ''' is TEXT, while the identifier columns stay CHAR.
            ''' </summary>
            Private Shared Sub ninja_keys_license_pricing()
                '----------------------------------------------------
                ' Tabelle:		1001_ninja_keys_license_pricing
                ' ----------------------------------------------------
                Dim TableFields As New ArrayList
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.CHAR, , , , True))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("CustomerGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.CHAR))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("SchemeGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.CHAR))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("SchemeDesc", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.TEXT))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("CalculationStart", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.DATE))
                ' UnitPrice is the only column in this class with the KOMMAZAHL field type.
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("UnitPrice", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.KOMMAZAHL))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.TIMESTAMP, , True))

                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_pricing), TableFields)
                ' ----------------------------------------------------
            End Sub
            ''' <summary>
            ''' The error-log table has no CustomerGUID column. It identifies a request by scheme,
            ''' customer number, license key, PhoneId and MD5, and records an integer BrandID and
            ''' ErrorType with a text ErrorString.
            ''' </summary>
            Private Shared Sub ninja_keys_license_error_logs()
                '----------------------------------------------------
                ' Tabelle:		1001_ninja_keys_license_error_logs
                ' ----------------------------------------------------
                Dim TableFields As New ArrayList
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.CHAR, , , , True))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("SchemeGUID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.CHAR))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("CustomerNumber", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.CHAR))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("LicenseKey", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.CHAR))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("PhoneId", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.TEXT))
                ' MD5 is declared CHAR like the key and identifier columns, while PhoneId above
                ' uses TEXT.
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("MD5", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.CHAR))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("BrandID", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.INTEGER))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("ErrorType", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.INTEGER))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("ErrorString", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.BLOBTEXT))
                ' CreatedDate is a DATETIME column kept alongside RoboTimeStamp, so this table has
                ' two time columns of different field types.
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("CreatedDate", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.DATETIME))
                TableFields.Add(New HelpersBrileVia.SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.MySQL.CheckDB.FieldType.TIMESTAMP, , True))

                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_error_logs), TableFields)
                ' ----------------------------------------------------
            End Sub
#End Region

        End Class

        Partial Private Class OleDB
            Inherits HelpersBrileVia.SQL2.OleDB.CheckDB

#Region "Tables"
            ''' <summary>
            ''' Runs the OleDB table checks one after another in this fixed order. If one check
            ''' throws, the checks after it do not run. Inside this class the bare name CheckDB
            ''' refers to this method, so type references keep the full
            ''' HelpersBrileVia.SQL2.OleDB.CheckDB qualification. The class is Private, so this
            ''' Friend method can only be reached from the enclosing CheckDB class.
            ''' </summary>
            Friend Shared Sub CheckDB()
                ' agents is checked first and schemes last. The order of this call list, not the
                ' order in which the methods are declared below, decides when each table is
                ' checked.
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
                schemes()
            End Sub
            ''' <summary>
            ''' Configuration holds two flags and several long text settings. CheckDB checks it
            ''' sixth, after agents, accounts, account_credentials, app_settings and autobackup,
            ''' even though it is declared first here.
            ''' </summary>
            Private Shared Sub configuration()
                '----------------------------------------------------
                ' Tabelle:		1000_ninja_configuration
                ' ----------------------------------------------------
                Dim TableFields As New ArrayList
                ' In the OleDB constructor the flag sits in the fourth position. Every OleDB table
                ' in this class sets it on its first column: GUID here, and SettingType in
                ' app_settings.
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringFirstEntry, , True))
                ' The third position carries a string value. Boolean columns such as Active and
                ' Deleted pass "0".
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Active", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.boolDBboolean, "0"))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("AprTemplatePath", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringLong))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("DownloadContentType", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringLong))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("DownloadFileName", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringLong))
                ' UseCryptedParams is declared with textDBstringLong rather than boolDBboolean,
                ' unlike the Active and Deleted flags beside it.
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("UseCryptedParams", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringLong))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Deleted", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.boolDBboolean, "0"))
                ' Unlike the MySQL RoboTimeStamp columns, the OleDB ones pass no arguments beyond
                ' name and type.
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.dateDBTimestamp))

                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_configuration), TableFields)
                ' ----------------------------------------------------
            End Sub
            ''' <summary>
            ''' The settings table has no GUID column. SettingType comes first and carries both "0"
            ''' and the fourth-position flag.
            ''' </summary>
            Private Shared Sub app_settings()
                '----------------------------------------------------
                ' Tabelle:		1000_ninja_app_settings
                ' ----------------------------------------------------
                Dim TableFields As New ArrayList
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("SettingType", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.intDBinteger, "0", True))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("SettingName", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringFirstEntry))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("SettingValue", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringLong))
                ' SettingData uses the binary long-text type, while SettingValue above is plain
                ' long text.
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("SettingData", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringLongBinary))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.dateDBTimestamp))

                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_app_settings), TableFields)
                ' ----------------------------------------------------
            End Sub
            ''' <summary>
            ''' Agent rows hold login data, rights and scheme lists as long text, plus a salutation
            ''' flag, names and an e-mail address.
            ''' </summary>
            Private Shared Sub agents()
                '----------------------------------------------------
                ' Tabelle:		1000_ninja_agents
                ' ----------------------------------------------------
                Dim TableFields As New ArrayList
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringFirstEntry, , True))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Active", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.boolDBboolean, "0"))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("IsSuperAdmin", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.boolDBboolean, "0"))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Rights", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringLong))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Schemes", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringLong))
                ' LoginName and LoginPsw use textDBstringFirstEntry, the same type as GUID, while
                ' Firstname and Lastname use TEXTKEY.
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("LoginName", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringFirstEntry))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("LoginPsw", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringFirstEntry))
                ' Salutation is declared boolean with "0", like the Active and Deleted flags, not
                ' as text.
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Salutation", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.boolDBboolean, "0"))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Firstname", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.TEXTKEY))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Lastname", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.TEXTKEY))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Email", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringLong))
                ' Here the third value is not a literal but the string OleDbDate builds from
                ' DateTime.MinValue and True. It is recomputed each time agents runs.
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("CreatedDate", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.dateDBTimestamp, OleDbDate(DateTime.MinValue, True)))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Deleted", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.boolDBboolean, "0"))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.dateDBTimestamp))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_agents), TableFields)
                ' ----------------------------------------------------
            End Sub
            ''' <summary>
            ''' Accounts link to a scheme and a group through GUID columns of the same text type as
            ''' their own key.
            ''' </summary>
            Private Shared Sub accounts()
                '----------------------------------------------------
                ' Tabelle:		1000_ninja_accounts
                ' ----------------------------------------------------
                Dim TableFields As New ArrayList
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringFirstEntry, , True))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("SchemeGUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringFirstEntry))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("GroupGUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringFirstEntry))
                ' These column names start lower-case, unlike the Active and Deleted columns in
                ' other tables. The strings are passed exactly as written.
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("active", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.boolDBboolean, "0"))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("description", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.TEXTKEY))
                ' pollIndex is an integer that passes "0" in the third position, the same pattern
                ' as the boolean columns.
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("pollIndex", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.intDBinteger, "0"))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("intUsername", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.TEXTKEY))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("intPassword", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.TEXTKEY))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("pcInfo", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringLong))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("CostUnit", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringLong))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Deleted", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.boolDBboolean, "0"))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.dateDBTimestamp))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts), TableFields)
                ' ----------------------------------------------------
            End Sub
            ''' <summary>
            ''' Credential rows point to an account through AccountGUID and are numbered by
            ''' CredentialsIndex. This table has no Deleted column.
            ''' </summary>
            Private Shared Sub account_credentials()
                '----------------------------------------------------
                ' Tabelle:		1000_ninja_account_credentials
                ' ----------------------------------------------------
                Dim TableFields As New ArrayList
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringFirstEntry, , True))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("AccountGUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringFirstEntry))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("CredentialsIndex", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.intDBinteger, "0"))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("DisplayName", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.TEXTKEY))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Username", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.TEXTKEY))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("AuthUsername", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.TEXTKEY))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Password", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.TEXTKEY))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.dateDBTimestamp))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials), TableFields)
                ' ----------------------------------------------------
            End Sub
            ''' <summary>
            ''' The backup table records a data length and counts of tables, rows and errors. It is
            ''' the only OleDB table here without a RoboTimeStamp column, and like
            ''' account_credentials and app_settings it has no Deleted column.
            ''' </summary>
            Private Shared Sub autobackup()
                '----------------------------------------------------
                ' Tabelle:		1000_ninja_autobackup
                ' ----------------------------------------------------
                Dim TableFields As New ArrayList
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringFirstEntry, , True))
                ' These integer columns pass no third value, unlike pollIndex and
                ' CredentialsIndex, which pass "0".
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("DataLength", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.intDBinteger))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("CntTables", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.intDBinteger))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("CntRows", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.intDBinteger))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("CntErrors", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.intDBinteger))
                ' CreatedDate passes the same OleDbDate(DateTime.MinValue, True) value as in
                ' agents.
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("CreatedDate", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.dateDBTimestamp, OleDbDate(DateTime.MinValue, True)))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_autobackup), TableFields)
                ' ----------------------------------------------------
            End Sub
            ''' <summary>
            ''' Contact groups carry both a text GUID key and an ExternGUID of the dedicated GUID
            ''' field type.
            ''' </summary>
            Private Shared Sub contact_groups()
                '----------------------------------------------------
                ' Tabelle:		1000_ninja_contact_groups
                ' ----------------------------------------------------
                Dim TableFields As New ArrayList
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("GUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringFirstEntry, , True))
                ' ExternGUID is the only column in this class declared with guidDBGUID. GUID on
                ' the line above uses textDBstringFirstEntry instead.
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("ExternGUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.guidDBGUID))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("SchemeGUID", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.textDBstringFirstEntry))
                ' Persistent, ReadOnly and Expanded pass no "0", unlike the boolean columns in the
                ' other OleDB tables.
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Persistent", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.boolDBboolean))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("ReadOnly", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.boolDBboolean))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Expanded", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.boolDBboolean))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Designation", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.TEXTKEY))
                ' CreatedDate here passes no OleDbDate value, unlike agents and autobackup.
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("CreatedDate", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.dateDBTimestamp))
                TableFields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("RoboTimeStamp", HelpersBrileVia.SQL2.OleDB.CheckDB.FieldType.dateDBTimestamp))

                ' As in every table method here, each call builds a new list and runs the check
                ' again, so calling the method twice repeats the check instead of reusing an
                ' earlier result.
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contact_groups), TableFields)
                ' ----------------------------------------------------
            End Sub
#End Region

        End Class

    End Class
End Class

' Describes the expected column layout of eleven MySQL tables in code. Each private shared routine
' fills an ArrayList with TableField entries in column order, then passes it to SQL2.CheckDBTable
' together with a table name resolved through DB.GetTableName. The routines share no state and
' none calls another, so they can run in any order. Every list opens with a GUID field of
' FieldType._ID_ built with six arguments, and every list ends with a RoboTimeStamp field of
' FieldType._TimeStamp_.
Imports HelpersBrileVia
Imports System.Math

Partial Public Class Queries

#Region "DB check"
    Partial Public Class CheckDB

        Partial Private Class MySQL
            Inherits HelpersBrileVia.SQL2.MySQL.CheckDB


            ''' <summary>
            ''' Column list for the phone id table. From LicenseKey through LastVersionUpdate, each
            ''' field's third argument is the name of the field added just before it: LicenseKey
            ''' gets "GUID", PhoneId gets "LicenseKey", and so on. CreatedDate and RoboTimeStamp
            ''' pass an empty string instead. To keep the pattern when inserting a column in that
            ''' run, also change the third argument of the field that follows it.
            ''' </summary>
            Private Shared Sub ninja_keys_license_codes_phoneids()
                Dim fields As New ArrayList
                ' GUID is the only field built with the six-argument form, which ends in True; the
                ' same form opens every table in this class.
                fields.Add(New TableField("GUID", FieldType._ID_, "", False, "", True))
                fields.Add(New TableField("LicenseKey", FieldType._Link_, "GUID"))
                fields.Add(New TableField("PhoneId", FieldType._String_, "LicenseKey"))
                ' MD5 uses the same FieldType._ID_ as GUID rather than _String_ like PhoneId.
                fields.Add(New TableField("MD5", FieldType._ID_, "PhoneId"))
                fields.Add(New TableField("PhoneStatus", FieldType._Int16_, "MD5"))
                fields.Add(New TableField("SoftwareVersion", FieldType._Link_, "PhoneStatus"))
                fields.Add(New TableField("LocalIP", FieldType._Link_, "SoftwareVersion"))
                fields.Add(New TableField("WinUser", FieldType._String_, "LocalIP"))
                fields.Add(New TableField("LastVersionUpdate", FieldType._DateTime_, "WinUser"))
                fields.Add(New TableField("CreatedDate", FieldType._DateTime_, ""))
                fields.Add(New TableField("RoboTimeStamp", FieldType._TimeStamp_, ""))

                ' The table is chosen by the AutoprovConsts.dbTables member passed to
                ' DB.GetTableName, not by the name of this sub.
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_phoneids), fields)
            End Sub

            ''' <summary>
            ''' Here the chain of predecessor names runs unbroken down to the last field.
            ''' RoboTimeStamp also gets a fourth argument of True, which the phone id and log tables
            ''' leave out.
            ''' </summary>
            Private Shared Sub ninja_keys_license_codes_params()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType._ID_, "", False, "", True))
                fields.Add(New TableField("LicenseCodeGUID", FieldType._ID_, "GUID"))
                ' Params is the only field of this table typed _String_Max_, while LicenseCodeGUID
                ' is a plain _ID_ value.
                fields.Add(New TableField("Params", FieldType._String_Max_, "LicenseCodeGUID"))
                fields.Add(New TableField("CreatedDate", FieldType._DateTime_, "Params"))
                fields.Add(New TableField("RoboTimeStamp", FieldType._TimeStamp_, "CreatedDate", True))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_params), fields)
            End Sub

            ''' <summary>
            ''' Repeats LicenseKey, PhoneId, SoftwareVersion and PhoneStatus with the same types as
            ''' the phone id table, but with SoftwareVersion placed before PhoneStatus. It adds a
            ''' numeric Reason next to a free-text ReasonString. As in the phone id table, the
            ''' predecessor chain stops after ReasonString.
            ''' </summary>
            Private Shared Sub ninja_keys_license_codes_logs()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType._ID_, "", False, "", True))
                fields.Add(New TableField("LicenseKey", FieldType._Link_, "GUID"))
                fields.Add(New TableField("PhoneId", FieldType._String_, "LicenseKey"))
                fields.Add(New TableField("SoftwareVersion", FieldType._Link_, "PhoneId"))
                fields.Add(New TableField("PhoneStatus", FieldType._Int16_, "SoftwareVersion"))
                fields.Add(New TableField("Reason", FieldType._Int_, "PhoneStatus"))
                fields.Add(New TableField("ReasonString", FieldType._String_Max_, "Reason"))
                fields.Add(New TableField("CreatedDate", FieldType._DateTime_, ""))
                fields.Add(New TableField("RoboTimeStamp", FieldType._TimeStamp_, ""))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_logs), fields)
            End Sub

            ''' <summary>
            ''' DeletedDate stands where the other tables put CreatedDate. LicenseKey and PhoneId
            ''' keep the _Link_ and _String_ types they have in the phone id table, and PhoneIdGUID
            ''' is an _ID_ field.
            ''' </summary>
            Private Shared Sub ninja_keys_license_codes_phoneids_deletes()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType._ID_, "", False, "", True))
                fields.Add(New TableField("PhoneIdGUID", FieldType._ID_, "GUID"))
                fields.Add(New TableField("LicenseKey", FieldType._Link_, "PhoneIdGUID"))
                fields.Add(New TableField("PhoneId", FieldType._String_, "LicenseKey"))
                fields.Add(New TableField("DeletedDate", FieldType._DateTime_, ""))
                fields.Add(New TableField("RoboTimeStamp", FieldType._TimeStamp_, ""))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_phoneids_deletes), fields)
            End Sub

            ''' <summary>
            ''' From this table on, every field except GUID passes an empty third argument, and
            ''' every RoboTimeStamp takes the fourth True argument. The constant used below is
            ''' ninja_xwcg_params, so the sub name lacks the ninja_ part of the constant.
            ''' </summary>
            Private Shared Sub xwcg_params()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType._ID_, "", False, "", True))
                fields.Add(New TableField("Sequence", FieldType._String_Max_, ""))
                fields.Add(New TableField("CreatedDate", FieldType._DateTime_, ""))
                fields.Add(New TableField("RoboTimeStamp", FieldType._TimeStamp_, "", True))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_xwcg_params), fields)
            End Sub

            Private Shared Sub xwcg_modules()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType._ID_, "", False, "", True))
                fields.Add(New TableField("paramsGUID", FieldType._ID_, ""))
                ' LICID is the only _Int64_ column across all eleven tables; moduleId next to it
                ' is a plain _Int_.
                fields.Add(New TableField("LICID", FieldType._Int64_, ""))
                fields.Add(New TableField("moduleId", FieldType._Int_, ""))
                fields.Add(New TableField("moduleName", FieldType._String_, ""))
                fields.Add(New TableField("CreatedDate", FieldType._DateTime_, ""))
                fields.Add(New TableField("RoboTimeStamp", FieldType._TimeStamp_, "", True))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_xwcg_modules), fields)
            End Sub

            ''' <summary>
            ''' IsActive is the only _Bool_ field in any of the tables here, and Company is stored
            ''' as _String_Max_.
            ''' </summary>
            Private Shared Sub ninja_keys_request_customers()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType._ID_, "", False, "", True))
                fields.Add(New TableField("IsActive", FieldType._Bool_, ""))
                fields.Add(New TableField("Company", FieldType._String_Max_, ""))
                fields.Add(New TableField("CreatedDate", FieldType._DateTime_, ""))
                fields.Add(New TableField("RoboTimeStamp", FieldType._TimeStamp_, "", True))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_customers), fields)
            End Sub

            ''' <summary>
            ''' Salt and BrandID appear only in this table. LicenseKey is typed _ID_ here, as in the
            ''' other request tables, whereas the phone id and log tables type it _Link_.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType._ID_, "", False, "", True))
                fields.Add(New TableField("CustomerGUID", FieldType._ID_, ""))
                fields.Add(New TableField("SchemeGUID", FieldType._ID_, ""))
                fields.Add(New TableField("Salt", FieldType._ID_, ""))
                fields.Add(New TableField("BrandID", FieldType._Int_, ""))
                fields.Add(New TableField("InvoiceNumber", FieldType._ID_, ""))
                fields.Add(New TableField("CustomerNumber", FieldType._ID_, ""))
                fields.Add(New TableField("Quantity", FieldType._Int_, ""))
                fields.Add(New TableField("LicenseKey", FieldType._ID_, ""))
                fields.Add(New TableField("CreatedDate", FieldType._DateTime_, ""))
                fields.Add(New TableField("RoboTimeStamp", FieldType._TimeStamp_, "", True))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license), fields)
            End Sub

            ''' <summary>
            ''' Has the same columns as the license request table minus Salt and BrandID, with an
            ''' integer RequestType added after SchemeGUID.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license_history()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType._ID_, "", False, "", True))
                fields.Add(New TableField("CustomerGUID", FieldType._ID_, ""))
                fields.Add(New TableField("SchemeGUID", FieldType._ID_, ""))
                fields.Add(New TableField("RequestType", FieldType._Int_, ""))
                fields.Add(New TableField("InvoiceNumber", FieldType._ID_, ""))
                fields.Add(New TableField("CustomerNumber", FieldType._ID_, ""))
                fields.Add(New TableField("Quantity", FieldType._Int_, ""))
                fields.Add(New TableField("LicenseKey", FieldType._ID_, ""))
                fields.Add(New TableField("CreatedDate", FieldType._DateTime_, ""))
                fields.Add(New TableField("RoboTimeStamp", FieldType._TimeStamp_, "", True))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_history), fields)
            End Sub

            ''' <summary>
            ''' Has no CreatedDate column. CalculationMonth is a _Date_ rather than a _DateTime_,
            ''' CalculationDays is _Int16_, and UnitPrice is the only _Float_ field. Quantity sits
            ''' after LicenseKey here, unlike the license and history tables, where it comes before
            ''' it.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license_calculation()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType._ID_, "", False, "", True))
                fields.Add(New TableField("CustomerGUID", FieldType._ID_, ""))
                fields.Add(New TableField("SchemeGUID", FieldType._ID_, ""))
                fields.Add(New TableField("InvoiceNumber", FieldType._ID_, ""))
                fields.Add(New TableField("CustomerNumber", FieldType._ID_, ""))
                fields.Add(New TableField("LicenseKey", FieldType._ID_, ""))
                fields.Add(New TableField("UnitPrice", FieldType._Float_, ""))
                fields.Add(New TableField("Quantity", FieldType._Int_, ""))
                fields.Add(New TableField("CalculationDays", FieldType._Int16_, ""))
                fields.Add(New TableField("CalculationMonth", FieldType._Date_, ""))
                fields.Add(New TableField("RoboTimeStamp", FieldType._TimeStamp_, "", True))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_calculation), fields)
            End Sub

            ''' <summary>
            ''' Matches the calculation table without UnitPrice and CalculationDays, and likewise
            ''' has no CreatedDate. The remaining seven fields keep the same names, types and order.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license_calculation_updates()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType._ID_, "", False, "", True))
                fields.Add(New TableField("CustomerGUID", FieldType._ID_, ""))
                fields.Add(New TableField("SchemeGUID", FieldType._ID_, ""))
                fields.Add(New TableField("InvoiceNumber", FieldType._ID_, ""))
                fields.Add(New TableField("CustomerNumber", FieldType._ID_, ""))
                fields.Add(New TableField("LicenseKey", FieldType._ID_, ""))
                fields.Add(New TableField("Quantity", FieldType._Int_, ""))
                fields.Add(New TableField("CalculationMonth", FieldType._Date_, ""))
                fields.Add(New TableField("RoboTimeStamp", FieldType._TimeStamp_, "", True))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_calculation_updates), fields)
            End Sub

        End Class

    End Class
#End Region

    End Class

Namespace Global.AutoprovLibs.v2.Structures

    ''' <summary>
    ''' The config file (XML, root NinjaAutoprov) as Config.GetConfig reads and SaveConfig writes it.
    ''' A file without AppCheckDB checks the DB, as a new config does.
    ''' </summary>
    Public Class Config
        ''' <summary>
        ''' AppInit has no initializer, so it is False on a new Config and in any file that leaves
        ''' it out, unlike AppCheckDB just below.
        ''' </summary>
        Public Property AppInit As Boolean
        Public Property AppCheckDB As Boolean = True
        ''' <summary>
        ''' Starts as an empty list rather than Nothing, so code reading dbConnections(0) must first
        ''' check Count; a file with no connections still yields a usable list.
        ''' </summary>
        Public Property dbConnections As New List(Of dbConnection)
        Public Property AutoBackup As Boolean
        ''' <summary>
        ''' The timer and count settings have no initializer, so each is 0 unless the file sets it.
        ''' </summary>
        Public Property AutoBackupTimer As Integer
        Public Property PollCounterTimer As Integer
        Public Property DbBackupEnabled As Boolean
        Public Property DbBackupTimer As Integer
        Public Property DbBackupMaxCount As Integer
        Public Property LogLicenseValidation As Boolean
        Public Property LogSoftwareSign As Boolean
        Public Property LogSoftwarePatchInfo As Boolean
        ''' <summary>
        ''' Also an empty list by default. A new config gets its phone licence entry from the
        ''' defaults in Consts.Config.Sync.PhoneLicenses.
        ''' </summary>
        Public Property ServerSyncs As New List(Of ServerSync)

        ''' <summary>
        ''' One DB connection: Type is the number of HelpersBrileVia.SQL2.dbTypes (0 MySQL, 1 OleDB,
        ''' 2 SQLite), ConnectionString as SQL2.BuildConnectionString_* makes it. Index 0 is the one used.
        ''' </summary>
        Public Class dbConnection
            Public Property Index As Integer
            Public Property ID As String
            Public Property Type As Integer
            Public Property ConnectionString As String
        End Class

        Public Class ServerSync
            Public Property Enabled As Boolean
            ''' <summary>
            ''' Type is a plain Integer, so a sync kind such as Sync.SyncType.PhoneLicenses is
            ''' stored by its number, 151.
            ''' </summary>
            Public Property Type As Integer
            ''' <summary>
            ''' A new phone licence entry starts at the early default TimeStamp from
            ''' Consts.Config.Sync.PhoneLicenses.
            ''' </summary>
            Public Property TimeStamp As Date
            Public Property Description As String
            Public Property IsBgTask As Boolean
            Public Property BgTaskTimerInMinutes As Integer
            Public Property SaveXmlResults As Boolean
            ''' <summary>
            ''' The default folder in Consts ends with a backslash, so a file name can be appended
            ''' to it without adding a separator.
            ''' </summary>
            Public Property XmlResultsFolder As String
        End Class
    End Class

    ''' <summary>
    ''' A scheme with its global (params type 9) and configuration (type 0) params, as the site caches it.
    ''' </summary>
    Public Class AutoprovProfile
        ''' <summary>
        ''' Inside this namespace Scheme means Structures.Scheme, not DB.Scheme. Creating it up
        ''' front means a profile from the empty constructor has a Scheme with GUID "" instead of
        ''' Nothing.
        ''' </summary>
        Public Property Scheme As New Scheme
        ''' <summary>
        ''' Both params strings default to "", so a profile built without params returns empty
        ''' strings rather than Nothing.
        ''' </summary>
        Public Property GlobalParams As String = ""
        Public Property ConfigParams As String = ""

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Passing Nothing for either params argument replaces the "" default with Nothing.
        ''' </summary>
        Public Sub New(ByVal schemeRow As DataRow, ByVal xmlGlobalParams As String, ByVal xmlConfigParams As String)
            ' DataRowToGeneric fills the properties whose names match the row's columns, which is
            ' why the DB classes name their properties after the columns.
            Scheme = HelpersBrileVia.Data.DataRowToGeneric(Of Scheme)(schemeRow)
            GlobalParams = xmlGlobalParams
            ConfigParams = xmlConfigParams
        End Sub
    End Class

    ''' <summary>
    ''' SerializableAttribute is not inherited, so this subclass has to carry it itself even though
    ''' DB.Scheme already has it.
    ''' </summary>
    <Serializable>
    Public Class Scheme
        Inherits DB.Scheme
    End Class

    ''' <summary>
    ''' There is no parameterless constructor, so a salt entry can only be built with both the
    ''' scheme GUID and the salt key.
    ''' </summary>
    Public Class BrandParamSalt
        Public Property SchemeGUID As String
        Public Property SaltKey As String

        Public Sub New(ByVal _schemeGUID As String, ByVal _saltKey As String)
            SchemeGUID = _schemeGUID
            SaltKey = _saltKey
        End Sub
    End Class

    ''' <summary>
    ''' Rows of the tables, the properties named as the columns.
    ''' </summary>
    Namespace DB

        <Serializable>
        Public Class Scheme
            ''' <summary>
            ''' GUID is the only property with an initializer. Queries.Scheme.GetScheme returns a
            ''' new Scheme when no row matches, so a GUID of "" marks a scheme that was not found.
            ''' </summary>
            Public Property GUID As String = ""
            Public Property Description As String
            Public Property active As Boolean
            Public Property isBrand As Boolean
            ''' <summary>
            ''' Holds the number of AutoprovConsts.fetchUrlSequence: 0 is PrimaryFirst and 1 is
            ''' FallbackFirst.
            ''' </summary>
            Public Property fetchUrlSequence As Integer
            Public Property phoneId As String
            Public Property disablePoll As Boolean
            Public Property priorPoll As Boolean
            Public Property pollTimer As Integer
            ''' <summary>
            ''' Holds the number of AutoprovConsts.Polls. The default 0 equals Polls.none, so an
            ''' empty Scheme has no poll set.
            ''' </summary>
            Public Property pollIndex As Integer
            Public Property brandId As Integer
            Public Property setupTemplate As String
            Public Property ACSActive As Boolean
            Public Property ACSServer As String
            Public Property maxLicences As Integer
            Public Property validUntil As Date
            Public Property forceDisplayName As Boolean
            Public Property forceUsername As Boolean
            Public Property forceAuthUsername As Boolean
            Public Property forcePassword As Boolean
            Public Property Deleted As Boolean
        End Class

        <Serializable>
        Public Class ninja_keys_license_codes
            Public Property GUID As String
            Public Property CustomerGUID As String
            Public Property ShopCustomerGUID As String
            Public Property ShopInvoiceGUID As String
            Public Property ShopArticleGUID As String
            Public Property CustomerNumber As String
            Public Property InvoiceNumber As String
            Public Property SchemeGUID As String
            ''' <summary>
            ''' BrandID is a String here, while Scheme.brandId is an Integer, so copying one to the
            ''' other needs a conversion.
            ''' </summary>
            Public Property BrandID As String
            Public Property RequestedOn As Date
            Public Property LicenseKey As String
            Public Property LicenseCounter As Integer
            Public Property Factor As Double
            Public Property IsActive As Boolean
            Public Property IsTestKey As Boolean
            Public Property LicenseDate As Date
            Public Property ValidUntil As Date
            Public Property Firstname As String
            Public Property Lastname As String
            Public Property Company As String
            Public Property CustomerNumber2 As String
            Public Property CreatedDate As Date
            Public Property ChangedDate As Date
            Public Property RoboTimeStamp As Date
        End Class

        <Serializable>
        Public Class ninja_keys_license_codes_params
            Public Property GUID As String
            Public Property LicenseCodeGUID As String
            Public Property Params As String
            Public Property CreatedDate As Date
            Public Property RoboTimeStamp As Date
        End Class

        <Serializable>
        Public Class ninja_keys_license_codes_phoneids
            Public Property GUID As String
            Public Property LicenseKey As String
            Public Property PhoneId As String
            Public Property MD5 As String
            Public Property PhoneStatus As Integer
            Public Property SoftwareVersion As String
            Public Property LocalIP As String
            Public Property WinUser As String
            Public Property LastVersionUpdate As Date
            Public Property CreatedDate As Date
            Public Property RoboTimeStamp As Date
        End Class

        <Serializable>
        Public Class ninja_keys_license_codes_logs
            Public Property GUID As String
            Public Property LicenseKey As String
            Public Property PhoneId As String
            Public Property PhoneStatus As Integer
            Public Property SoftwareVersion As String
            Public Property Reason As Integer
            Public Property ReasonString As String
            Public Property CreatedDate As Date
            Public Property RoboTimeStamp As Date
        End Class

        <Serializable>
        Public Class ninja_keys_license_codes_phoneids_deletes
            Public Property GUID As String
            ''' <summary>
            ''' PhoneIdGUID holds the GUID of the ninja_keys_license_codes_phoneids row that was
            ''' deleted. LicenseKey and PhoneId repeat that row's values.
            ''' </summary>
            Public Property PhoneIdGUID As String
            Public Property LicenseKey As String
            Public Property PhoneId As String
            Public Property DeletedDate As Date
            Public Property RoboTimeStamp As Date
        End Class

    End Namespace

    ''' <summary>
    ''' What two servers exchange in the licence sync (dbSync.PhoneLicensing), serialized and encrypted
    ''' with the licence's salt key.
    ''' </summary>
    Namespace Sync

        Public Enum SyncType
            ''' <summary>
            ''' The value 151 is set explicitly, so inserting other members does not shift it.
            ''' </summary>
            PhoneLicenses = 151
        End Enum

        ''' <summary>
        ''' The members have no explicit values, so they number 0 to 11 in the order declared:
        ''' Exception is 0, and a new Error() carries it. Inserting a member in the middle renumbers
        ''' every member after it.
        ''' </summary>
        Public Enum ErrorType
            Exception
            Sync_response_is_null
            No_data_received
            Could_not_find_server_sync_type_phone_licences
            Could_not_update_sync_time_stamp
            Server_license_could_not_be_loaded
            Empty_input_stream_incomming
            Empty_data_buffer_in_incoming_stream
            Target_server_does_not_match
            Request_server_does_not_match
            Wrong_request_type
            Could_not_convert_incoming_data_to_SyncRequest_object
        End Enum

        <Serializable>
        Public Class [Error]
            Public Property ErrorType As ErrorType
            Public Property Message As String

            ''' <summary>
            ''' The parameterless constructor sits beside the two-argument one so the object can be
            ''' rebuilt when deserialized.
            ''' </summary>
            Public Sub New()
            End Sub

            Public Sub New(ByVal _errorType As ErrorType, ByVal _message As String)
                ErrorType = _errorType
                Message = _message
            End Sub
        End Class

        <Serializable>
        Public Class SyncRequest
            Public Property RequestType As HelpersAutoprov.Enums.Sync.RequestType
            ''' <summary>
            ''' TimeStamp is the point the requester asks the other server to send changes from.
            ''' </summary>
            Public Property TimeStamp As Date
            Public Property RequestServer As String
            Public Property TargetServer As String
        End Class

        <Serializable>
        Public Class SyncResponse
            Public Property ResponseServer As String
            ''' <summary>
            ''' Every list starts empty, so a response that carries only errors, or no data at all,
            ''' still has non-Nothing lists to read.
            ''' </summary>
            Public Property Errors As New List(Of [Error])
            Public Property LicenseCodes As New List(Of DB.ninja_keys_license_codes)
            Public Property LicenseCodesParams As New List(Of DB.ninja_keys_license_codes_params)
            Public Property LicenseCodesPhoneIDs As New List(Of DB.ninja_keys_license_codes_phoneids)
            Public Property LicenseCodesPhoneIDsDeletes As New List(Of DB.ninja_keys_license_codes_phoneids_deletes)
        End Class

        ''' <summary>
        ''' Unlike SyncRequest and SyncResponse, SyncResult is not marked Serializable. It holds the
        ''' counts and errors of one run on the requesting side.
        ''' </summary>
        Public Class SyncResult
            Public Property RequesterServer As Server
            Public Property TargetServer As Server
            Public Property Errors As New List(Of [Error])
            ''' <summary>
            ''' The counts have no initializer, so a run that fails before counting leaves them at
            ''' 0.
            ''' </summary>
            Public Property CountLicenseCodes As Integer
            Public Property CountLicenseCodesParams As Integer
            Public Property CountLicenseCodesPhoneIDs As Integer
            Public Property CountLicenseCodesLogs As Integer
            Public Property CountLicenseCodesPhoneIDsDeletes As Integer
            Public Property CountUpdateErrors As Integer
            ''' <summary>
            ''' TimeStampUpdatedTo is the time stamp the run moved the server sync entry to.
            ''' </summary>
            Public Property TimeStampUpdatedTo As Date

            ''' <summary>
            ''' Server holds only the GUID, Description and URI needed to name either end of the
            ''' sync.
            ''' </summary>
            Public Class Server
                Public Property GUID As String
                Public Property Description As String
                Public Property URI As String
            End Class
        End Class

    End Namespace

End Namespace

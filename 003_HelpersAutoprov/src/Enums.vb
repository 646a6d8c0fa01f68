''' <summary>
''' Groups the numeric codes the helpers exchange: sync request types, phone registration states,
''' reasons for a registration change, response statuses for service calls, service request kinds
''' and skip-list values. The types hold no behaviour. Each member's explicit number is what a cast
''' to Integer gives, so code relying on these values depends on the numbers, not on the declaration
''' order. ResponseStatus also gives most members a text key in a Description attribute.
''' </summary>
Public Class Enums


    Public Class Sync

        ''' <summary>
        ''' The sync code sets SendLicensesSyncRequest on each outgoing request. The receiving side
        ''' adds a Wrong_request_type error for any other value, so the remaining three members fail
        ''' that check if sent.
        ''' </summary>
        Public Enum RequestType
            SendLicensesSyncRequest = 111
            ReceiveLicensesSyncRequest = 121
            SendLicensesSyncResponse = 131
            ReceiveLicensesSyncResponse = 141
        End Enum
        Public Enum SyncType
            PhoneLicenses = 151
        End Enum

    End Class

    ''' <summary>
    ''' NotSet is -1, so a PhoneStatus field left at its default holds 0 and reads as Registered,
    ''' not NotSet. Assign NotSet explicitly where an unknown state is meant.
    ''' </summary>
    Public Enum PhoneStatus
        NotSet = -1
        Registered = 0
        Unregistered = 1
        Banned = 2
    End Enum
    ''' <summary>
    ''' Values are grouped by tens: 11 to 15 are registrations, 21 to 26 unregistrations, 31 to 41
    ''' validation failures that unregister, and 51 a poll result. Numbers such as 14 are unused,
    ''' and the default 0 is NotSet.
    ''' </summary>
    Public Enum RegUnregReason
        NotSet = 0
        Register_Manual = 11
        Register_Auto_Trial = 12
        Register_Manual_Trial = 13
        Register_Auto_dalmeTro = 15

        Unregister_Manual = 21
        Unregister_Auto_TrialExpired = 22
        Unregister_Auto_Expired = 23
        Unregister_Auto_LicenseCount = 25
        Unregister_Auto_NoPhoneStatusFound = 26
        ''' <summary>
        ''' Declared out of numeric order: its value 24 falls between Unregister_Auto_Expired (23)
        ''' and Unregister_Auto_LicenseCount (25), and moving the line does not change it.
        ''' </summary>
        Unregister_Auto_Deinstallation = 24


        ''' <summary>
        ''' Each validation reason maps one failed check to its own number from 31 to 41, so a new
        ''' check needs a new unused number rather than a reused one.
        ''' </summary>
        Validation_Unregister_empty_scheme_guid = 31
        Validation_Unregister_empty_computer_id = 32
        Validation_Unregister_empty_license_key = 33
        Validation_Unregister_wrong_license_key = 34
        Validation_Unregister_no_scheme_found_in_db = 35
        Validation_Unregister_expired_scheme = 36
        Validation_Unregister_license_key_does_not_match_to_scheme = 37
        Validation_Unregister_license_is_not_Active = 38
        Validation_Unregister_no_phone_registered = 39
        Validation_Unregister_phone_deregistered = 40
        Validation_Unregister_phone_banned = 41


        Poll_Unregister_phone_unregitered = 51
    End Enum
    ''' <summary>
    ''' NotSet (the default 0) and TryCatch (1001) carry no Description. Every other member's key is
    ''' ENUMSTR_ followed by its own name, so renaming a member leaves its key unchanged unless the
    ''' attribute is edited too.
    ''' </summary>
    Public Enum ResponseStatus
        NotSet = 0
        TryCatch = 1001
        <ComponentModel.Description("ENUMSTR_Not_allowed_to_use_this_service")>
        Not_allowed_to_use_this_service = 1009


        <ComponentModel.Description("ENUMSTR_Empty_session_id")>
        Empty_session_id = 1011
        <ComponentModel.Description("ENUMSTR_Empty_LICID")>
        Empty_LICID = 1013
        <ComponentModel.Description("ENUMSTR_EmptyCustomerNumber")>
        EmptyCustomerNumber = 1015
        <ComponentModel.Description("ENUMSTR_EmptyLicenseKey")>
        EmptyLicenseKey = 1017
        <ComponentModel.Description("ENUMSTR_Profile_not_found")>
        Profile_not_found = 1021
        <ComponentModel.Description("ENUMSTR_Empty_brand_id")>
        Empty_brand_id = 1023
        <ComponentModel.Description("ENUMSTR_Profile_no_more_valid")>
        Profile_no_more_valid = 1025
        <ComponentModel.Description("ENUMSTR_Wrong_parent_window")>
        Wrong_parent_window = 1031
        <ComponentModel.Description("ENUMSTR_Empty_phone_id")>
        Empty_phone_id = 2021
        <ComponentModel.Description("ENUMSTR_Customer_does_not_match")>
        Customer_does_not_match = 2023


        <ComponentModel.Description("ENUMSTR_Phone_license_combination_not_found")>
        Phone_license_combination_not_found = 2025
        <ComponentModel.Description("ENUMSTR_Scheme_does_not_match")>
        Scheme_does_not_match = 2151
        <ComponentModel.Description("ENUMSTR_Scheme_brand_id_has_a_wrong_format")>
        Scheme_brand_id_has_a_wrong_format = 2171


        <ComponentModel.Description("ENUMSTR_Scheme_brand_id_has_a_negative_value")>
        Scheme_brand_id_has_a_negative_value = 2173
        <ComponentModel.Description("ENUMSTR_Brand_id_is_not_authorized")>
        Brand_id_is_not_authorized = 2277
        <ComponentModel.Description("ENUMSTR_No_corresponding_license_found_into_db")>
        No_corresponding_license_found_into_db = 2279
        <ComponentModel.Description("ENUMSTR_Brand_has_already_a_key")>
        Brand_has_already_a_key = 2281
        <ComponentModel.Description("ENUMSTR_Could_not_save_license_into_db")>
        Could_not_save_license_into_db = 2307
        <ComponentModel.Description("ENUMSTR_Could_not_load_APR_template")>
        Could_not_load_APR_template = 2309
        <ComponentModel.Description("ENUMSTR_Error_while_generating_license")>
        Error_while_generating_license = 2313
        <ComponentModel.Description("ENUMSTR_License_is_not_active")>
        License_is_not_active = 3031
        <ComponentModel.Description("ENUMSTR_License_counter_0_cause_of_update")>
        License_counter_0_cause_of_update = 3041
        <ComponentModel.Description("ENUMSTR_License_is_expired")>
        License_is_expired = 3051
        <ComponentModel.Description("ENUMSTR_Max_number_of_licenses_reached")>
        Max_number_of_licenses_reached = 3061
        <ComponentModel.Description("ENUMSTR_Phone_banned")>
        Phone_banned = 4011
        <ComponentModel.Description("ENUMSTR_Activation_status_not_registered")>
        Activation_status_not_registered = 5001
        ''' <summary>
        ''' Members from 9001 upward are named as successful or already-reached outcomes; the
        ''' members below them are named as failures or missing input.
        ''' </summary>
        <ComponentModel.Description("ENUMSTR_Phone_new_registeration_succeeded")>
        Phone_new_registeration_succeeded = 9001
        <ComponentModel.Description("ENUMSTR_Phone_already_registered")>
        Phone_already_registered = 9003
        <ComponentModel.Description("ENUMSTR_Phone_reregisteration_succeeded")>
        Phone_reregisteration_succeeded = 9005
        <ComponentModel.Description("ENUMSTR_Phone_deregisteration_succeeded")>
        Phone_deregisteration_succeeded = 9201
        <ComponentModel.Description("ENUMSTR_Phone_already_deregistered")>
        Phone_already_deregistered = 9203
        <ComponentModel.Description("ENUMSTR_Activation_status_registered")>
        Activation_status_registered = 9501
    End Enum
    ''' <summary>
    ''' No explicit values are given, so NOK is 0 and OK is 1, and a variable left at its default
    ''' reads as NOK.
    ''' </summary>
    Public Enum ResponseValidateStatus
        NOK
        OK
    End Enum

    ''' <summary>
    ''' NotSet (0) is the default, and 1 to 6 name the request kinds in declaration order.
    ''' </summary>
    Public Enum ServiceRequestType
        NotSet = 0
        request_license = 1
        update_license = 2
        remove_license = 3
        request_shop_customer_license_codes = 4
        create_shop_customer_license_code = 5
        decrease_shop_customer_license_counter = 6
    End Enum
    ''' <summary>
    ''' NOTEXISTS shares 4 with NoExists, so Enum.Parse accepts either spelling for the same value.
    ''' Which name ToString returns for 4 is not guaranteed.
    ''' </summary>
    Public Enum SkipListValue
        NotSet = 0
        Always = 1
        Never = 2
        Exists = 3
        NoExists = 4
        DefaultValue = 5
        ' 005 writes and reads this value as NOTEXISTS.
        NOTEXISTS = NoExists
    End Enum

End Class

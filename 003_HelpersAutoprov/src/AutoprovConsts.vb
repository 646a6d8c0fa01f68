Namespace Global.AutoprovConsts

    ''' <summary>
    ''' The application's tables. DB.GetTableName gives the ninja_ name; the short names that 001 and
    ''' 006 use carry the same values.
    ''' </summary>
    Public Enum dbTables
        ninja_account_credentials
        ninja_accounts
        ninja_agents
        ninja_app_settings
        ninja_autobackup
        ninja_configuration
        ninja_contact_groups
        ninja_contacts
        ninja_db_logs
        ninja_files
        ninja_forms
        ninja_groups
        ninja_keys_license_codes
        ninja_keys_license_codes_logs
        ninja_keys_license_codes_params
        ninja_keys_license_codes_phoneids
        ninja_keys_license_codes_phoneids_deletes
        ninja_keys_license_error_logs
        ninja_keys_license_pricing
        ninja_keys_request_customers
        ninja_keys_request_license
        ninja_keys_request_license_calculation
        ninja_keys_request_license_calculation_cancellations
        ninja_keys_request_license_calculation_hardcopy
        ninja_keys_request_license_calculation_updates
        ninja_keys_request_license_history
        ninja_logs
        ninja_message_editor
        ninja_messages
        ninja_params
        ninja_poll_counter
        ninja_poll_incoming
        ninja_poll_messages
        ninja_poll_reload
        ninja_poll_requests
        ninja_schemes
        ninja_xwcg_modules
        ninja_xwcg_params

        Schemes = ninja_schemes
        Groups = ninja_groups
        Accounts = ninja_accounts
        Credentials = ninja_account_credentials
        Files = ninja_files
        Params = ninja_params
    End Enum

    ''' <summary>
    ''' Which server a phone fetches its params from first: this one (primary) or the fallback.
    ''' </summary>
    Public Enum fetchUrlSequence
        PrimaryFirst = 0
        FallbackFirst = 1
    End Enum

    ''' <summary>
    ''' Poll setting of a scheme, group or account (pollIndex); none is "not set".
    ''' </summary>
    Public Enum Polls
        none = 0
    End Enum

    ''' <summary>
    ''' Kinds of params rows (ninja_params.paramsType). Profiles reads 9 as the global ("G") params and 0
    ''' as the configuration ("C") params; the brand salts are read from type 9 too.
    ''' </summary>
    Public Enum ParamsTypes
        configuration = 0
        BaseParams = 1
        Scheme = 2
        Settings = 3
        Firmware = 9
    End Enum

    Public Class Software

        ''' <summary>
        ''' Query string of the fetch URL a phone calls back with.
        ''' </summary>
        Public Class FetchURL

            Public Class Names
                Public Const Base As String = "lic"
                Public Const SipUserData As String = "sipuser"
                Public Const SipUserPwd As String = "sippwd"
            End Class

            ' Placeholders the phone fills in (the echo link replaces %%license_id%% itself).
            Public Class Values
                Public Const Base As String = "%%license_id%%"
                Public Const SipUserData As String = "%%sipuserdata%%"
                Public Const SipUserPwd As String = "%%sipuserpwd%%"
            End Class

        End Class

    End Class

End Namespace

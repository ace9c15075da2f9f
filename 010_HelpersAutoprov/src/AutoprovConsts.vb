''' <summary>
''' Names and values shared by the editor and this library. Enum member names are stored as text
''' (table names through DB.GetTableName, licence element names, setting names), so a renamed
''' member no longer finds its stored data.
''' </summary>
Public Class AutoprovConsts

    ''' <summary>
    ''' Separates the items of a "\SkipList" value, e.g. "x=ALWAYS::y=NEVER".
    ''' </summary>
    Public Const PARAM_SPLIT As String = "::"
    ''' <summary>
    ''' Separates the entries of a params string, e.g. "name=value|name=value".
    ''' </summary>
    Public Const PARAM_DELIMITER As String = "|"

    ''' <summary>
    ''' The tables that Queries.CheckDB creates; the member name is the table name.
    ''' </summary>
    Public Enum dbTables
        ninja_agents
        ninja_accounts
        ninja_account_credentials
        ninja_app_settings
        ninja_autobackup
        ninja_configuration
        ninja_contact_groups
        ninja_contacts
        ninja_files
        ninja_forms
        ninja_groups
        ninja_logs
        ninja_message_editor
        ninja_messages
        ninja_params
        ninja_poll_requests
        ninja_poll_messages
        ninja_poll_reload
        ninja_poll_counter
        ninja_poll_incoming
        ninja_schemes
        ninja_db_logs
        ninja_keys_license_codes
        ninja_keys_license_codes_phoneids
        ninja_keys_license_codes_params
        ninja_keys_license_codes_logs
        ninja_xwcg_params
        ninja_xwcg_modules
        ninja_keys_request_customers
        ninja_keys_request_license
        ninja_keys_request_license_history
        ninja_keys_request_license_calculation
        ninja_keys_request_license_calculation_updates
        ninja_keys_request_license_calculation_cancellations
        ninja_keys_request_license_calculation_hardcopy
    End Enum

    ''' <summary>
    ''' The paramsType column of ninja_params. 1 is the error params (Queries2 exports them by
    ''' that number). Scheme and PhoneConfig_Extra name the same set: the scheme's APR params.
    ''' </summary>
    Public Enum ParamsTypes
        tParams = 0
        tInstallation = 2
        GlobalSet = 3
        Phone = 4
        Scheme = 5
        PhoneConfig_Extra = Scheme
    End Enum

    ''' <summary>
    ''' The pollIndex of schemes and accounts. The scheme list offers every member except
    ''' tBackground.
    ''' </summary>
    Public Enum Polls
        tForeground = 0
        tBackground = 1
    End Enum

    ''' <summary>
    ''' Order of the fetch URLs in the APR: the licence's own server first, or the other one.
    ''' Stored as a byte in the schemes table.
    ''' </summary>
    Public Enum fetchUrlSequence
        PrimaryServer = 0
        FallbackServer = 1
    End Enum

    ''' <summary>
    ''' Placeholders "%name%" replaced in params lines (Params.ReplaceParamsVariables).
    ''' </summary>
    Public Enum paramsVariables
        AutoprovURL
    End Enum

    ''' <summary>
    ''' The messageType column of messages and params.
    ''' </summary>
    Public Enum MessageTypes
        individualMessage = 1
    End Enum

    ''' <summary>
    ''' The formType column of ninja_forms.
    ''' </summary>
    Public Enum FormType
        NotSet = 0
    End Enum

    Public Class Software
        ''' <summary>
        ''' Query parts of the xwcg.aspx fetch URL: Names(i)=%%Values(i)%% (Software.BuildFetchUrlQS);
        ''' the phone fills each %%value%% with its own encrypted data.
        ''' </summary>
        Public Class FetchURL
            Public Class Names
                Public Shared ReadOnly Base As String() = {"lic", "lcid", "tagstr", "intusername", "intpassword", "winuser", "winworkgroup", "windomain", "wincomputername", "winlocalip"}
                Public Shared ReadOnly SipUserData As String() = {"userid", "authusername", "displayname"}
                Public Shared ReadOnly SipUserPwd As String() = {"password"}
                Public Shared ReadOnly ACS As String() = {"acsusername", "acspassword"}
            End Class
            Public Class Values
                Public Shared ReadOnly Base As String() = {"license_id", "lcid", "tagstr", "intusername", "intpassword", "winuser", "winworkgroup", "windomain", "wincomputername", "winlocalip"}
                Public Shared ReadOnly SipUserData As String() = {"userid", "authusername", "displayname"}
                Public Shared ReadOnly SipUserPwd As String() = {"password"}
                Public Shared ReadOnly ACS As String() = {"acsusername", "acspassword"}
            End Class
        End Class
    End Class

    Public Class Intern
        ''' <summary>
        ''' Element names of the "license" table of a licence file.
        ''' </summary>
        Public Enum LicVars
            force_is_demo
            enable_branding
            enable_xwcg_echos
            license_date
            customer_guid
            cpu_id
            holder_cpu_id
            salt_key
            server_type
            server_guid
            enable_fallback
            seats
            allow_disable_polling
            activate_poll_timer
            poll_timer
            autoprov_url
            fallback_autoprov_url
            append_is_demo_to_poll_fetch_url
            brand_id
            brand_name
            setup_download_url
        End Enum

        ''' <summary>
        ''' Param names of the old licence format (rows Param/Value of table "Licence").
        ''' </summary>
        Public Enum LicVarsOld
            ACTIVATE_POLL_TIMER
            AUTOPROV_URL
            AUTOPROV_URL_MASTER
            AUTOPROV_URL_SECONDARY
            BRAND_ID
            BRAND_NAME
            CPU_ID
            ENABLE_BRANDING
            ENABLE_XWCG_ECHOS
            IS_SECONDARY_LICENSE
            LICENSE_DATE
            POLL_TIMER
            SALT_KEY
            SETUP_DOWNLOAD_URL
            SIMULTANEOUS_POLLS
        End Enum

        ''' <summary>
        ''' The SettingType column of ninja_app_settings; the name is stored as SettingName.
        ''' </summary>
        Public Enum SettingType
            layoutLogoBig = 1
            systemAprTemplatePath_brand0 = 2
            systemAprTemplatePath_brand1 = 3
            _brand0_jtapi = 4
            _brand1_jtapi = 5
        End Enum

        ''' <summary>
        ''' The MessageLevel column of ninja_poll_messages.
        ''' </summary>
        Public Enum MessageLevel
            tSchemeLevel = 1
            tGroupLevel = 2
            tAccountLevel = 3
        End Enum

        Public Enum MessagePosition
            NotSet = 0
        End Enum

        ''' <summary>
        ''' Compared with HelpersBrileVia.Enums.AgentType: types below reseller are administrators.
        ''' </summary>
        Public Enum AgentType
            reseller = HelpersBrileVia.Enums.AgentType.Agent
        End Enum

        Public Class Application
            ''' <summary>
            ''' When this library was built (the write time of its assembly file).
            ''' </summary>
            Public Shared ReadOnly CompilationDate As Date = IO.File.GetLastWriteTime(GetType(AutoprovConsts).Assembly.Location)
        End Class
    End Class

End Class

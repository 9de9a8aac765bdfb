' Holds shared compile-time constants: display and branding text, registry value names paired with
' their default values, default paths and folder names, a mail header name and value, and event
' sink display names.
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports Common.Strings
Imports System.reflection



Public Class Strings

    Public Const PRODUCT_NAME As String = "SpamKiller ESB"
    Public Const PRODUCT_NAME_2 As String = "ZenleRen SpamKiller 2.0"
    Public Const MANUFACTURER As String = "Fabrikam Labs"
    Public Const COPYRIGHT As String = "(c) 2002-2003 Fabrikam Labs. All Rights Reserved."
    Public Const ASSEMBLY_DESCRIPTION As String = "Spam filtering plugin and configuration for Exchange Server"
    Public Const TRADEMARK As String = "SpamKiller and SpamKiller ESB are registered trademarks of Fabrikam Labs."

    Public Const DEFAULT_USER_GROUP_NAME As String = "SpamKiller Users"
    Public Const LOG_CATEGORY_NAME As String = "SpamKiller ESB"
    Public Const PERFORMANCE_CATEGORY_NAME As String = "SpamKiller ESB"
    Public Const COMPLUS_APPLICATION_NAME As String = "SpamKiller ESB"

    ''' <summary>
    ''' Absolute default path, used as written whatever the actual install location is.
    ''' </summary>
    Public Const DEFAULT_RULES_PATH As String = "C:\program files\Network Associates\SpamKiller ESB\rules"

    ''' <summary>
    ''' Header name that is paired with the version text below.
    ''' </summary>
    Public Const XSPAM_CHECKER_HEADER As String = "X-Spam-Checker-Version"
    Public Const XSPAM_CHECKER_VALUE As String = "ZenleRen SpamKiller for Microsoft Exchange Small Business 2.0"

    Public Const DEFAULT_SPAMD_POOL_KEY As Integer = 1

    'Default action for the organization
    Public Const DEFAULT_MOVE_TO_USER As Integer = 5
    ''' <summary>
    ''' Integer option codes; each DEFAULT_ value is the fallback for the registry value named by
    ''' the matching _REG_KEY constant further down.
    ''' </summary>
    Public Const DEFAULT_MOVE_TO_SYSTEM As Integer = 0
    Public Const DEFAULT_ATTACH_REPORT As Integer = 2

    ''' <summary>
    ''' How many times the marker character is repeated; see SPAM_LEVEL_HEADER_REG_KEY for the
    ''' registry name of this setting.
    ''' </summary>
    Public Const DEFAULT_SPAM_LEVEL_STARS As Integer = 1
    Public Const DEFAULT_SPAM_LEVEL_CHAR As String = "*"

    Public Const DEFAULT_REWRITE_SUBJECT As Integer = 0

    Public Const DEFAULT_SUBJECT_TAG As String = "***SPAM***"
    Public Const DEFAULT_SYSTEM_JUNK_FOLDER As String = "Junk Mail"
    ''' <summary>
    ''' Registry value name, with DEFAULT_ALLUSERS as its fallback.
    ''' </summary>
    Public Const ALLUSERS_REG_KEY As String = "allusers_protection"
    Public Const DEFAULT_ALLUSERS As Integer = 0
    Public Const DEFAULT_CACHE_TIMEOUT As Integer = 1440

    Public Const MOVE_TO_USER_REG_KEY As String = "move_to_user"
    Public Const MOVE_TO_SYSTEM_REG_KEY As String = "move_to_system"
    Public Const ATTACH_REPORT_REG_KEY As String = "attach_report"
    Public Const SPAM_LEVEL_HEADER_REG_KEY As String = "spam_level_stars"

    Public Const REWRITE_SUBJECT_REG_KEY As String = "rewrite_subject"

    'Event Sink constants
    Public Const SMTP_EVENT_DISPLAY_NAME As String = "SpamKillerSMTPEventSink"
    ''' <summary>
    ''' EventControl.GetEvent opens its registration record using the same text as a literal rather
    ''' than this constant, so both must change together.
    ''' </summary>
    Public Const MAIL_EVENT_DISPLAY_NAME As String = "SpamKillerNewMailEvent"
    Public Const CONTACT_EVENT_DISPLAY_NAME As String = "SpamKillerNewContactEvent"
    Public Const VERSION_REG_KEY_NAME As String = "Version"

    Public Const ENGINE_VERSION_REG_KEY_NAME As String = "SAEngineVersion"


End Class

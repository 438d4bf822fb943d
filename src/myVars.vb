' Holds the program-wide state that the modules share: fixed names and registry paths, registry
' handles, the language strings, one-time flags, the shared XmlDocument, adapter details and log
' settings. The language variables pass through two stages: first they hold element names set by
' initVars, then the texts that getLabelLangua reads from Langua.xml for the chosen language.
' pubInitNew and pubReadLangua start True, so each of those steps runs once after start-up. doc is
' a single XmlDocument instance, so each Load through it replaces what an earlier load put there.
Option Explicit On

Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Diagnostics
Imports System.Xml

Module myVars

    'Declaration of public variables

    Public Const pubAppName = "Wlan Profiles"

    ''' <summary>
    ''' Both paths carry no hive prefix, so they are relative to whichever registry root they are
    ''' opened under.
    ''' </summary>
    Public Const pubdefRegPath = "Software\Teltatec\Wlan Profiles\Profile"
    Public Const pubAdapter = "Software\Drivers\WLAN"

    Public pubRegKey As RegistryKey
    Public pubSubRegKey As RegistryKey

    Public pubDefErrMsg As String

    Public writeReg As New setRegValue

    ''' <summary>
    ''' The leading backslash lets this name be joined directly to a folder path that has no
    ''' trailing separator.
    ''' </summary>
    Public Const pubIniFileName = "\Config.xml"

    Public xn As XmlNode

    Public Const pubWifiOnOff = "Wifi_ON-OFF.exe"

    ''' <summary>
    ''' Checked and cleared by getLabelLangua. While it is False, calls to getLabelLangua leave
    ''' every language variable as it is.
    ''' </summary>
    Public pubReadLangua As Boolean = True

    ''' <summary>
    ''' Checked and cleared by initVars. While it is False, calls to initVars leave the element-name
    ''' keys and any translated texts unchanged.
    ''' </summary>
    Public pubInitNew As Boolean = True

    'Sprachvariablen

    Public pubMsg_Lang_CheckInput As String
    ''' <summary>
    ''' Each of these variables is Nothing at start-up. After initVars it holds its Langua.xml
    ''' element name, and after getLabelLangua it holds the display text.
    ''' </summary>
    Public pubMsg_Lang_WrongInput As String
    Public pubMsg_Lang_Error_RegKey As String
    Public pubMsg_Lang_Error As String
    Public pubMsg_Lang_Check_Profil_Exist As String
    Public pubMsg_Lang_Yes As String
    Public pubMsg_Lang_No As String
    Public pubMsg_Lang_Ok As String
    Public pubMsg_Lang_DelError As String
    Public pubMsg_Lang_Question As String
    Public pubMsg_Lang_Profildel As String
    Public pubMsg_Lang_Profilactive As String
    Public pubMsg_Lang_Profilcreated As String
    Public pubMsg_Lang_Profilcreate As String
    Public pubMsg_Lang_Profil_edit As String
    Public pubMsg_Lang_Profil_success_edit As String
    Public pubMsg_Lang_Adapterinfo As String
    Public pubMsg_Lang_Adaptername As String
    Public pubMsg_Lang_Status As String
    Public pubMsg_Lang_Driver As String
    Public pubMsg_Lang_Firmware As String
    Public pubMsg_Lang_InfoErr As String
    Public pubMsg_Lang_Info As String
    Public pubMsg_Lang_onoffErr As String
    Public pubMsg_Lang_CurrentSettings As String
    Public pubMsg_Lang_Excp As String
    Public pubMsg_Lang_Success As String
    Public pubMsg_Lang_XMLReadError As String
    Public pubMsg_Lang_WrongXML As String
    Public pubMsg_Lang_NoSIP As String
    Public pubMsg_Lang_ProfilExist As String
    Public pubMsg_Lang_Import_Info As String
    Public pubMsg_Lang_Export_Info As String
    Public pubMsg_Lang_Import_Ignore As String
    Public pubMsg_Lang_No_Import_File As String
    Public pubMsg_Lang_No_Export_File As String
    Public pubMsg_Lang_Export_Success As String
    Public pubMsg_Lang_No_Status_Regkey As String
    Public pubMsg_Lang_no_Wlan As String
    Public pubMsg_Lang_Wlan_can_not_activated As String
    Public pubMsg_Lang_OnOff_not_found As String
    Public pubMsg_Lang_from_Import As String
    Public pubMsg_Lang_active_Profil As String
    Public pubMsg_Lang_other_Profil As String
    Public pubMsg_Lang_active As String
    Public pubMsg_Lang_inactive As String
    Public pubMsg_Lang_BackupFile As String
    Public pubMsg_Lang_TempPath As String
    Public pubMsg_Lang_TempPath_not_Exist As String
    Public pubMsg_Lang_LogLevel As String
    Public pubMsg_Lang_LogConfig As String
    Public pubMsg_Lang_PrimaryLogText As String
    Public pubMsg_Lang_SecondaryLogText As String
    Public pubMsg_Lang_PrimaryLogDays As String
    Public pubMsg_Lang_SecondaryLogDays As String
    Public pubMsg_Lang_LogfileSize As String
    Public pubMsg_Lang_TRC As String
    Public pubMsg_Lang_WRN As String
    Public pubMsg_Lang_ERR As String

    Public pubMi_Lang_Exit As String
    Public pubMi_Lang_Mainmenu As String
    Public pubMi_Lang_About As String
    Public pubMi_Lang_Log As String
    Public pubMi_Lang_Back As String
    Public pubMi_Lang_newProfil As String
    Public pubMi_Lang_ActiveStatus As String
    Public pubMi_Lang_Config As String
    Public pubMi_Lang_Langua As String
    Public pubMi_Lang_Extra As String
    Public pubMi_Lang_Import As String
    Public pubMi_Lang_Export As String
    Public pubMi_Lang_CurrentSetting As String
    Public pubMi_Lang_Save_CurrentSetting As String
    Public pubMi_Lang_Adapterinfo As String

    Public pubMsg_Lang_ProfilName As String
    Public pubMsg_Lang_IP As String
    Public pubMsg_Lang_Subnet As String
    Public pubMsg_Lang_Gateway As String
    Public pubMsg_Lang_DNS1 As String
    Public pubMsg_Lang_DNS2 As String
    Public pubMsg_Lang_DHCP As String
    Public pubMsg_Lang_WlanActive As String

    Public pubcm_Activ As String
    Public pubcm_Edit As String
    Public pubcm_Delete As String

    Public pubbtn_Save As String


    ''' <summary>
    ''' When this value is passed to getLabelLangua, it names the attribute read from every element.
    ''' Each element in Langua.xml therefore needs an attribute with this name, or the read stops
    ''' with an error.
    ''' </summary>
    Public pubGUILangua As String = "de"

    Public pubAvailLangua As New DataSet

    Public pubEditstr As String
    Public pubFormname As String

    Public pubName As String = ""
    Public pubIndex As String = ""

    Public pubProfilUpdate As Boolean = False

    Public pubDefErrFlg As Boolean = False

    Public pubConfigErr As Boolean = False

    Public pubChangeName As Boolean = False

    Public pubLanguads As New DataSet

    Public Wifi As New Process

    Public pubxmlCounter As Integer = 0
    Public pubxmlFromCnt As Integer = 0
    Public pubBackupfile As String = "\Profiles(Backup).xml"
    Public pubTempPath As String = "\Temp\"
    Public pubmaxProfilcnt As Integer = 9

    ''' <summary>
    ''' This is the one XmlDocument shared by all modules, and getLabelLangua loads Langua.xml into
    ''' it.
    ''' </summary>
    Public doc As New XmlDocument

    Public pubAdapterName As String = ""
    Public pubDriver As String = ""
    Public pubFirmware As String = ""
    Public pubAdapterSettings As String = ""
    Public pubActive As String = ""

    Public pubLogFileName As String = "log.txt"
    Public pubLogFileSize As Integer = 1000000
    ''' <summary>
    ''' Starts at 0, which is the TRC value of LOGLEVEL below.
    ''' </summary>
    Public pubLogLevel As Integer = 0
    Public pubMaxLogfiles As Integer = 5

    ''' <summary>
    ''' Levels passed to writetoFile, which prints 0, 1 and 2 as TRC, WRN and ERR.
    ''' </summary>
    Public Enum TraceLevel
        Debug = 0
        Warning = 1
        Exception = 2
    End Enum

    ''' <summary>
    ''' Values of the log level combo in frmEditConf, saved as LogLevel in Config.xml.
    ''' </summary>
    Public Enum LOGLEVEL
        TRC = 0
        WRN = 1
        ERR = 2
    End Enum

End Module

' Fills the shared language strings of myVars in two steps. First, initVars sets each variable to
' the name of its element in Langua.xml. Then getLabelLangua loads that file into the shared doc
' and overwrites each variable with the text of that element's attribute named after the chosen
' language. Because getLabelLangua uses a variable's current value as the tag to look up, initVars
' has to run before it. The flags pubInitNew and pubReadLangua start True in myVars and are
' cleared on entry, so showing another language needs both set back to True and both steps run
' again in the same order.
Option Explicit On
Imports Microsoft.VisualBasic
Imports OpenNETCF.Win32
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO

Module myLangua

    ' Initialize values for the vars of the declare file myVars

    Public Sub initVars()

        ' Once the keys are set this returns at once, so a repeated call cannot overwrite
        ' translated text with element names. To restore the keys before translating again,
        ' pubInitNew has to be set back to True.
        If pubInitNew = False Then Exit Sub
        writetoFile("initVars", "initialize vars", TraceLevel.Debug)

        ' The flag is cleared before the assignments below, which are plain string stores, so
        ' after this call every listed variable holds its key.
        pubInitNew = False

        ' Each value is the exact, case-sensitive element name that getLabelLangua passes to
        ' GetElementsByTagName. Changing a value here means the matching element in Langua.xml
        ' must carry the new name too.
        pubMsg_Lang_CheckInput = "Msg_CheckInput"
        pubMsg_Lang_WrongInput = "Msg_WrongInput"
        pubMsg_Lang_Error_RegKey = "Msg_Error_RegKey"
        pubMsg_Lang_Error = "Msg_Error"
        pubMsg_Lang_Check_Profil_Exist = "Msg_Check_Profil_Exist"
        pubMsg_Lang_Yes = "Msg_Yes"
        pubMsg_Lang_No = "Msg_No"
        pubMsg_Lang_Ok = "Msg_Ok"
        pubMsg_Lang_DelError = "Msg_DelError"
        pubMsg_Lang_Question = "Msg_Question"
        pubMsg_Lang_Profildel = "Msg_Profildel"
        pubMsg_Lang_Profilactive = "Msg_Profilactive"
        pubMsg_Lang_Profilcreated = "Msg_Profilcreated"
        pubMsg_Lang_Profilcreate = "Msg_Profilcreate"
        pubMsg_Lang_Profil_edit = "Msg_Profil_edit"
        pubMsg_Lang_Profil_success_edit = "Msg_Profil_success_edit"
        pubMsg_Lang_Adapterinfo = "Msg_Adapterinfo"
        pubMsg_Lang_Adaptername = "Msg_Adaptername"
        pubMsg_Lang_Status = "Msg_Status"
        pubMsg_Lang_Driver = "Msg_Driver"
        pubMsg_Lang_Firmware = "Msg_Firmware"
        pubMsg_Lang_InfoErr = "Msg_InfoErr"
        pubMsg_Lang_Info = "Msg_Info"
        pubMsg_Lang_onoffErr = "Msg_onoffErr"
        pubMsg_Lang_CurrentSettings = "Msg_CurrentSettings"
        pubMsg_Lang_Excp = "Msg_Excp"
        pubMsg_Lang_Success = "Msg_Success"
        pubMsg_Lang_XMLReadError = "Msg_XMLReadError"
        pubMsg_Lang_active_Profil = "Msg_active_Profil"
        pubMsg_Lang_other_Profil = "Msg_other_Profil"
        pubMsg_Lang_active = "Msg_active"
        pubMsg_Lang_inactive = "Msg_inactive"
        pubMsg_Lang_BackupFile = "Msg_BackupFile"
        pubMsg_Lang_TempPath = "Msg_TempPath"
        pubMsg_Lang_TempPath_not_Exist = "Msg_TempPath_not_Exist"
        pubMsg_Lang_LogLevel = "Msg_LogLevel"
        pubMsg_Lang_LogConfig = "Msg_LogConfig"
        pubMsg_Lang_PrimaryLogText = "Msg_PrimaryLogText"
        pubMsg_Lang_SecondaryLogText = "Msg_SecondaryLogText"
        pubMsg_Lang_PrimaryLogDays = "Msg_PrimaryLogDays"
        pubMsg_Lang_SecondaryLogDays = "Msg_SecondaryLogDays"
        pubMsg_Lang_LogfileSize = "Msg_LogfileSize"
        pubMsg_Lang_TRC = "Msg_TRC"
        pubMsg_Lang_WRN = "Msg_WRN"
        pubMsg_Lang_ERR = "Msg_ERR"
        pubMsg_Lang_NoSIP = "Msg_NoSIP"
        pubMsg_Lang_ProfilExist = "Msg_ProfilExist"
        pubMsg_Lang_Import_Info = "Msg_Import_Info"
        pubMsg_Lang_Import_Ignore = "Msg_Import_Ignore"
        pubMsg_Lang_No_Import_File = "Msg_No_Import_File"
        pubMsg_Lang_No_Export_File = "Msg_No_Export_File"
        pubMsg_Lang_Export_Info = "Msg_Export_Info"
        pubMsg_Lang_Export_Success = "Msg_Export_Success"
        pubMsg_Lang_No_Status_Regkey = "Msg_No_Status_Regkey"
        pubMsg_Lang_no_Wlan = "Msg_no_Wlan"
        pubMsg_Lang_Wlan_can_not_activated = "Msg_Wlan_can_not_activated"
        pubMsg_Lang_OnOff_not_found = "Msg_OnOff_not_found"
        pubMsg_Lang_from_Import = "Msg_from_Import"
        ' Msg_WrongXML is set last here but read in the middle of getLabelLangua. The order inside
        ' these lists does not matter, because each lookup depends only on its own variable.
        pubMsg_Lang_WrongXML = "Msg_WrongXML"

        ' Menu item keys use the Mi_ prefix, and the context menu and button keys further down use
        ' Cm_ and Btn_. The prefix is simply part of the element name and has no other effect on
        ' the lookup.
        pubMi_Lang_Exit = "Mi_Exit"
        pubMi_Lang_Mainmenu = "Mi_Mainmenu"
        pubMi_Lang_About = "Mi_About"
        pubMi_Lang_Log = "Mi_Log"
        pubMi_Lang_Back = "Mi_Back"
        pubMi_Lang_newProfil = "Mi_newProfil"
        pubMi_Lang_ActiveStatus = "Mi_ActiveStatus"
        pubMi_Lang_Langua = "Mi_Langua"
        pubMi_Lang_Config = "Mi_Config"
        pubMi_Lang_Extra = "Mi_Extra"
        pubMi_Lang_Import = "Mi_Import"
        pubMi_Lang_Export = "Mi_Export"
        ' The key ends in CurrentSettings, with a trailing s, although the variable ends in
        ' CurrentSetting. The lookup goes by this string, so Langua.xml must name the element
        ' Mi_CurrentSettings.
        pubMi_Lang_CurrentSetting = "Mi_CurrentSettings"
        pubMi_Lang_Save_CurrentSetting = "Mi_Save_CurrentSetting"
        pubMi_Lang_Adapterinfo = "Mi_Adapterinfo"

        ' These keys for the profile input fields use the same Msg_ prefix as the messages above.
        ' They are read the same way as all the others.
        pubMsg_Lang_ProfilName = "Msg_ProfilName"
        pubMsg_Lang_IP = "Msg_IP"
        pubMsg_Lang_Subnet = "Msg_Subnet"
        pubMsg_Lang_Gateway = "Msg_Gateway"
        pubMsg_Lang_DNS1 = "Msg_DNS1"
        pubMsg_Lang_DNS2 = "Msg_DNS2"
        pubMsg_Lang_DHCP = "Msg_DHCP"
        pubMsg_Lang_WlanActive = "Msg_WlanActive"

        pubcm_Activ = "Cm_Activ"
        pubcm_Edit = "Cm_Edit"
        pubcm_Delete = "Cm_Delete"

        pubbtn_Save = "Btn_Save"

    End Sub

    'Load the language variables

    Public Sub getLabelLangua(ByVal GUILangua As String, ByRef Errflg As Boolean, ByRef Errmsg As String)
        ' The error pair is reset first, so it also reads False and empty when the call returns
        ' early because the labels were already read.
        Errflg = False
        Errmsg = ""

        ' Only the file name is fixed here; the folder comes from getApplicationPath when the file
        ' is loaded.
        Dim fname As String = "Langua.xml"

        Try

            ' Returns without touching any variable once they were translated. A second pass would
            ' search for the translated texts as if they were element names.
            If pubReadLangua = False Then Exit Sub
            ' The flag is cleared before the load. Even when loading or a lookup fails, later
            ' calls therefore return above without retrying until the flag is set back to True.
            pubReadLangua = False

            writetoFile("getLabelLangua (myLangua)", "call getLabelLangua (GUILangua:" + GUILangua, TraceLevel.Debug)

            ' With no resolver, Load does not fetch external DTDs or entities that Langua.xml may
            ' reference.
            doc.XmlResolver = Nothing
            ' Loading into the shared doc replaces whatever that document held before, so any
            ' other code using doc afterwards sees the contents of Langua.xml.
            doc.Load(getApplicationPath() & "\" & fname)

            ' Each line takes the first element whose name equals the key set by initVars and
            ' reads its attribute named by GUILangua. For example, with GUILangua "de" and the key
            ' "Msg_CheckInput", the de attribute of the first Msg_CheckInput element becomes the
            ' new value. Later elements with the same name are ignored. A missing element or
            ' attribute yields Nothing, so the following member access throws and control passes
            ' to the Catch.
            pubMsg_Lang_CheckInput = doc.GetElementsByTagName(pubMsg_Lang_CheckInput).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_WrongInput = doc.GetElementsByTagName(pubMsg_Lang_WrongInput).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Error_RegKey = doc.GetElementsByTagName(pubMsg_Lang_Error_RegKey).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Error = doc.GetElementsByTagName(pubMsg_Lang_Error).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Check_Profil_Exist = doc.GetElementsByTagName(pubMsg_Lang_Check_Profil_Exist).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Yes = doc.GetElementsByTagName(pubMsg_Lang_Yes).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_No = doc.GetElementsByTagName(pubMsg_Lang_No).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Ok = doc.GetElementsByTagName(pubMsg_Lang_Ok).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_DelError = doc.GetElementsByTagName(pubMsg_Lang_DelError).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Question = doc.GetElementsByTagName(pubMsg_Lang_Question).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Profildel = doc.GetElementsByTagName(pubMsg_Lang_Profildel).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Profilactive = doc.GetElementsByTagName(pubMsg_Lang_Profilactive).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Profilcreated = doc.GetElementsByTagName(pubMsg_Lang_Profilcreated).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Profilcreate = doc.GetElementsByTagName(pubMsg_Lang_Profilcreate).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Profil_edit = doc.GetElementsByTagName(pubMsg_Lang_Profil_edit).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Profil_success_edit = doc.GetElementsByTagName(pubMsg_Lang_Profil_success_edit).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Adapterinfo = doc.GetElementsByTagName(pubMsg_Lang_Adapterinfo).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Adaptername = doc.GetElementsByTagName(pubMsg_Lang_Adaptername).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Status = doc.GetElementsByTagName(pubMsg_Lang_Status).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Driver = doc.GetElementsByTagName(pubMsg_Lang_Driver).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Firmware = doc.GetElementsByTagName(pubMsg_Lang_Firmware).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_InfoErr = doc.GetElementsByTagName(pubMsg_Lang_InfoErr).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Info = doc.GetElementsByTagName(pubMsg_Lang_Info).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_onoffErr = doc.GetElementsByTagName(pubMsg_Lang_onoffErr).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_CurrentSettings = doc.GetElementsByTagName(pubMsg_Lang_CurrentSettings).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Excp = doc.GetElementsByTagName(pubMsg_Lang_Excp).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Success = doc.GetElementsByTagName(pubMsg_Lang_Success).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_XMLReadError = doc.GetElementsByTagName(pubMsg_Lang_XMLReadError).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_WrongXML = doc.GetElementsByTagName(pubMsg_Lang_WrongXML).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_active_Profil = doc.GetElementsByTagName(pubMsg_Lang_active_Profil).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_other_Profil = doc.GetElementsByTagName(pubMsg_Lang_other_Profil).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_active = doc.GetElementsByTagName(pubMsg_Lang_active).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_inactive = doc.GetElementsByTagName(pubMsg_Lang_inactive).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_BackupFile = doc.GetElementsByTagName(pubMsg_Lang_BackupFile).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_TempPath = doc.GetElementsByTagName(pubMsg_Lang_TempPath).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_TempPath_not_Exist = doc.GetElementsByTagName(pubMsg_Lang_TempPath_not_Exist).Item(0).Attributes(GUILangua).Value

            ' The log settings labels, including the level names TRC, WRN and ERR, are translated
            ' through the same lookup as the messages.
            pubMsg_Lang_LogLevel = doc.GetElementsByTagName(pubMsg_Lang_LogLevel).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_LogConfig = doc.GetElementsByTagName(pubMsg_Lang_LogConfig).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_PrimaryLogText = doc.GetElementsByTagName(pubMsg_Lang_PrimaryLogText).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_SecondaryLogText = doc.GetElementsByTagName(pubMsg_Lang_SecondaryLogText).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_PrimaryLogDays = doc.GetElementsByTagName(pubMsg_Lang_PrimaryLogDays).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_SecondaryLogDays = doc.GetElementsByTagName(pubMsg_Lang_SecondaryLogDays).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_LogfileSize = doc.GetElementsByTagName(pubMsg_Lang_LogfileSize).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_TRC = doc.GetElementsByTagName(pubMsg_Lang_TRC).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_WRN = doc.GetElementsByTagName(pubMsg_Lang_WRN).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_ERR = doc.GetElementsByTagName(pubMsg_Lang_ERR).Item(0).Attributes(GUILangua).Value

            pubMsg_Lang_NoSIP = doc.GetElementsByTagName(pubMsg_Lang_NoSIP).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_ProfilExist = doc.GetElementsByTagName(pubMsg_Lang_ProfilExist).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Import_Info = doc.GetElementsByTagName(pubMsg_Lang_Import_Info).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Import_Ignore = doc.GetElementsByTagName(pubMsg_Lang_Import_Ignore).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_No_Import_File = doc.GetElementsByTagName(pubMsg_Lang_No_Import_File).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_No_Export_File = doc.GetElementsByTagName(pubMsg_Lang_No_Export_File).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Export_Info = doc.GetElementsByTagName(pubMsg_Lang_Export_Info).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Export_Success = doc.GetElementsByTagName(pubMsg_Lang_Export_Success).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_No_Status_Regkey = doc.GetElementsByTagName(pubMsg_Lang_No_Status_Regkey).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_no_Wlan = doc.GetElementsByTagName(pubMsg_Lang_no_Wlan).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Wlan_can_not_activated = doc.GetElementsByTagName(pubMsg_Lang_Wlan_can_not_activated).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_OnOff_not_found = doc.GetElementsByTagName(pubMsg_Lang_OnOff_not_found).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_from_Import = doc.GetElementsByTagName(pubMsg_Lang_from_Import).Item(0).Attributes(GUILangua).Value

            ' Menu captions are read from the Mi_ elements. Mi_Extra comes last here although
            ' initVars sets it before Mi_Import; this is harmless because each line stands alone.
            pubMi_Lang_Exit = doc.GetElementsByTagName(pubMi_Lang_Exit).Item(0).Attributes(GUILangua).Value
            pubMi_Lang_Mainmenu = doc.GetElementsByTagName(pubMi_Lang_Mainmenu).Item(0).Attributes(GUILangua).Value
            pubMi_Lang_About = doc.GetElementsByTagName(pubMi_Lang_About).Item(0).Attributes(GUILangua).Value
            pubMi_Lang_Log = doc.GetElementsByTagName(pubMi_Lang_Log).Item(0).Attributes(GUILangua).Value
            pubMi_Lang_Back = doc.GetElementsByTagName(pubMi_Lang_Back).Item(0).Attributes(GUILangua).Value
            pubMi_Lang_newProfil = doc.GetElementsByTagName(pubMi_Lang_newProfil).Item(0).Attributes(GUILangua).Value
            pubMi_Lang_ActiveStatus = doc.GetElementsByTagName(pubMi_Lang_ActiveStatus).Item(0).Attributes(GUILangua).Value
            pubMi_Lang_Langua = doc.GetElementsByTagName(pubMi_Lang_Langua).Item(0).Attributes(GUILangua).Value
            pubMi_Lang_Config = doc.GetElementsByTagName(pubMi_Lang_Config).Item(0).Attributes(GUILangua).Value
            pubMi_Lang_Import = doc.GetElementsByTagName(pubMi_Lang_Import).Item(0).Attributes(GUILangua).Value
            pubMi_Lang_Export = doc.GetElementsByTagName(pubMi_Lang_Export).Item(0).Attributes(GUILangua).Value
            pubMi_Lang_CurrentSetting = doc.GetElementsByTagName(pubMi_Lang_CurrentSetting).Item(0).Attributes(GUILangua).Value
            pubMi_Lang_Save_CurrentSetting = doc.GetElementsByTagName(pubMi_Lang_Save_CurrentSetting).Item(0).Attributes(GUILangua).Value
            pubMi_Lang_Adapterinfo = doc.GetElementsByTagName(pubMi_Lang_Adapterinfo).Item(0).Attributes(GUILangua).Value
            pubMi_Lang_Extra = doc.GetElementsByTagName(pubMi_Lang_Extra).Item(0).Attributes(GUILangua).Value

            pubMsg_Lang_ProfilName = doc.GetElementsByTagName(pubMsg_Lang_ProfilName).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_IP = doc.GetElementsByTagName(pubMsg_Lang_IP).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Subnet = doc.GetElementsByTagName(pubMsg_Lang_Subnet).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_Gateway = doc.GetElementsByTagName(pubMsg_Lang_Gateway).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_DNS1 = doc.GetElementsByTagName(pubMsg_Lang_DNS1).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_DNS2 = doc.GetElementsByTagName(pubMsg_Lang_DNS2).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_DHCP = doc.GetElementsByTagName(pubMsg_Lang_DHCP).Item(0).Attributes(GUILangua).Value
            pubMsg_Lang_WlanActive = doc.GetElementsByTagName(pubMsg_Lang_WlanActive).Item(0).Attributes(GUILangua).Value

            ' Context menu and button captions end the sequence. A failure anywhere above leaves
            ' them still holding their Cm_ and Btn_ keys.
            pubcm_Activ = doc.GetElementsByTagName(pubcm_Activ).Item(0).Attributes(GUILangua).Value
            pubcm_Edit = doc.GetElementsByTagName(pubcm_Edit).Item(0).Attributes(GUILangua).Value
            pubcm_Delete = doc.GetElementsByTagName(pubcm_Delete).Item(0).Attributes(GUILangua).Value

            pubbtn_Save = doc.GetElementsByTagName(pubbtn_Save).Item(0).Attributes(GUILangua).Value

        Catch ex As Exception
            ' A failure stops the sequence at the failing line: variables already read keep their
            ' translations and the rest keep their keys. For example, if the Msg_Yes element is
            ' missing, Msg_CheckInput through Msg_Check_Profil_Exist are translated, while Msg_Yes
            ' and every later variable still hold their element names.
            Errflg = True
            Errmsg = ex.Message
            writetoFile("getLabelLangua (myLangua)", ex.Message, TraceLevel.Warning)
            ' The caption is pubMsg_Lang_Excp, which holds translated text only when the failure
            ' came after its own lookup. An earlier failure, such as a missing Langua.xml, shows
            ' the key Msg_Excp as the caption instead.
            StedySoft.SenseSDK.DrawingCE.SenseAPIs.SenseMessageBox.Show(ex.Message, pubMsg_Lang_Excp, StedySoft.SenseSDK.SenseMessageBoxButtons.OK)
        Finally
        End Try

    End Sub

End Module

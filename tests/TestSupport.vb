Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32
Imports StedySoft.SenseSDK
Imports Wlan_Profiles

''' <summary>
''' Puts the stand-in device, the profile store, Config.xml, the log and the program's shared state
''' back to a known start before each test, and plays the user at the program's windows.
''' </summary>
Friend Module TestSupport

    Public Const ProfileRoot As String = "Software\Teltatec\Wlan Profiles\Profile"

    ''' <summary>
    ''' The data files beside the program as the build left them.
    ''' </summary>
    Private ReadOnly _pristine As Dictionary(Of String, String) = {"Config.xml", "Langua.xml"}.ToDictionary(Function(name) name, Function(name) File.ReadAllText(Path.Combine(AppFolder, name)))

    Public ReadOnly Property AppFolder() As String
        Get
            Return getApplicationPath()
        End Get
    End Property

    ''' <summary>
    ''' Empties both registry hives, seeds the device with the given name=value settings, restores
    ''' Config.xml and Langua.xml, drops the log and restarts the program.
    ''' </summary>
    Public Sub StartFresh(ByVal ParamArray device As String())
        If Registry.CurrentUser.OpenSubKey("Software\Teltatec") IsNot Nothing Then Registry.CurrentUser.DeleteSubKeyTree("Software\Teltatec")
        For Each key As String In New String() {"Comm", "Software\Drivers", "System\State"}
            If Registry.LocalMachine.OpenSubKey(key) IsNot Nothing Then Registry.LocalMachine.DeleteSubKeyTree(key)
        Next
        DeviceState.Main(device)

        For Each name As String In _pristine.Keys
            File.WriteAllText(Path.Combine(AppFolder, name), _pristine(name))
        Next
        If Directory.Exists(Path.Combine(AppFolder, "log")) Then Directory.Delete(Path.Combine(AppFolder, "log"), True)
        Restart()
    End Sub

    ''' <summary>
    ''' Closes the main window and gives the shared state the values a new start of the program
    ''' has; the registry and the files stay.
    ''' </summary>
    Public Sub Restart()
        Global.Wlan_Profiles.My.MyProject.Forms.frmMain = Nothing
        pubInitNew = True
        pubReadLangua = True
        pubAvailLangua.Tables.Clear()
        pubDefErrFlg = False
        pubConfigErr = False
        pubGUILangua = "de"
        pubBackupfile = "\Profiles(Backup).xml"
        pubTempPath = "\Temp\"
        pubName = ""
        pubIndex = ""
        pubProfilUpdate = False
        pubChangeName = False
        pubxmlCounter = 0
        pubxmlFromCnt = 0
        pubLogLevel = 0
        pubLogFileSize = 1000000
        pubMaxLogfiles = 5
    End Sub

    ''' <summary>
    ''' Stores a profile in a slot the way writeKey does: ten values, flags as DWORD.
    ''' </summary>
    Public Sub StoreProfile(ByVal slot As String, ByVal name As String, ByVal ip As String, ByVal subnet As String, ByVal gateway As String, Optional ByVal dhcp As Integer = 0, Optional ByVal wlan As Integer = 0)
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(ProfileRoot & "\" & slot)
            key.SetValue("Adapter", "WLAN1")
            key.SetValue("Name", name)
            key.SetValue("IP", ip)
            key.SetValue("Subnetmask", subnet)
            key.SetValue("DefaultGateway", gateway)
            key.SetValue("DNS1", "")
            key.SetValue("DNS2", "")
            key.SetValue("EnableDHCP", dhcp, RegistryValueKind.DWord)
            key.SetValue("isActive", 0, RegistryValueKind.DWord)
            key.SetValue("EnableWlan", wlan, RegistryValueKind.DWord)
        End Using
    End Sub

    Public Function ProfileValue(ByVal slot As String, ByVal name As String) As Object
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(ProfileRoot & "\" & slot)
            Return key.GetValue(name)
        End Using
    End Function

    ''' <summary>
    ''' The slot whose Name value is the given name, Nothing where there is none.
    ''' </summary>
    Public Function SlotOf(ByVal name As String) As String
        Using root As RegistryKey = Registry.CurrentUser.OpenSubKey(ProfileRoot)
            For Each slot As String In root.GetSubKeyNames()
                If name.Equals(ProfileValue(slot, "Name")) Then Return slot
            Next
        End Using
        Return Nothing
    End Function

    Public Function AdapterValue(ByVal name As String) As Object
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("Comm\WLAN1\Parms\TcpIp")
            Return key.GetValue(name)
        End Using
    End Function

    Public Function WiFiState() As Integer
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("System\State\Hardware")
            Return CInt(key.GetValue("WiFi"))
        End Using
    End Function

    ''' <summary>
    ''' Opens the main window as the program does: its default instance.
    ''' </summary>
    Public Function ShowMain(ByVal ParamArray steps As Object()) As frmMain
        Dim main As frmMain = Global.Wlan_Profiles.My.MyProject.Forms.frmMain
        User.Does(AddressOf main.Show, steps)
        Return main
    End Function

    Public Function ListOf(ByVal window As Form) As SenseListControl
        Return window.Controls.OfType(Of SenseListControl)().First()
    End Function

    ''' <summary>
    ''' The list row of the profile with that name.
    ''' </summary>
    Public Function Row(ByVal window As Form, ByVal name As String) As SensePanelMoreItem
        Return ListOf(window).Controls.OfType(Of SensePanelMoreItem)().First(Function(item) item.PrimaryText = name)
    End Function

    ''' <summary>
    ''' The texts of the list's rows in display order: a divider's or back row's Text, a more
    ''' item's PrimaryText and SecondaryText.
    ''' </summary>
    Public Function Rows(ByVal window As Form) As String()
        Return ListOf(window).Controls.Cast(Of Control)().Select(Function(c) RowText(c)).ToArray()
    End Function

    Private Function RowText(ByVal row As Control) As String
        If TypeOf row Is SensePanelMoreItem Then
            Return CType(row, SensePanelMoreItem).PrimaryText & "/" & CType(row, SensePanelMoreItem).SecondaryText
        End If
        Return row.Text
    End Function

    ''' <summary>
    ''' A left mouse click at a point of a list row, as the row gets it from the mouse.
    ''' </summary>
    Public Sub Tap(ByVal row As Control, ByVal x As Integer, Optional ByVal y As Integer = 5)
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(row, New Object() {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' A tap on the arrow at a more item's right end, which opens its children.
    ''' </summary>
    Public Sub Open(ByVal row As Control)
        Tap(row, row.Width - 5)
    End Sub

    ''' <summary>
    ''' A click on the Windows Forms control an item hosts: its check box or button.
    ''' </summary>
    Public Sub Press(ByVal item As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(item.Controls(0), New Object() {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    Public Function Box(ByVal list As SenseListControl, ByVal name As String) As SensePanelTextboxItem
        Return CType(list(name), SensePanelTextboxItem)
    End Function

End Module

' Stand-in for the registry state of the Windows Mobile device: it writes the keys that the WLAN
' driver, the TCP/IP stack and the state notifier keep there. Values already present stay, so the
' adapter keeps what the program activated; name=value arguments set values for good, e.g.
'   mono DeviceState.exe IPAddress=10.0.0.5 Subnetmask=255.255.255.0 DNS=10.0.0.1,10.0.0.2 WiFi=off
' An empty address (IPAddress=) means the adapter takes it from DHCP.
Imports Microsoft.Win32

Public Module DeviceState

    Public Const DriverKey As String = "Software\Drivers\WLAN"
    Public Const StateKey As String = "System\State\Hardware"

    Public Sub Main(ByVal args As String())
        Dim given As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each arg As String In args
            Dim pos As Integer = arg.IndexOf("="c)
            If pos < 1 Then
                Console.Error.WriteLine("usage: DeviceState [name=value]...  names: AdapterName DriverVersion FirmwareVersion IPAddress Subnetmask DefaultGateway DNS WiFi")
                Environment.ExitCode = 1
                Exit Sub
            End If
            given(arg.Substring(0, pos)) = arg.Substring(pos + 1)
        Next

        Using driver As RegistryKey = Registry.LocalMachine.CreateSubKey(DriverKey)
            Store(driver, given, "AdapterName", "WLAN1")
            Store(driver, given, "DriverVersion", "1.0")
            Store(driver, given, "FirmwareVersion", "1.0")
            Dim adapter As String = CStr(driver.GetValue("AdapterName"))
            Using tcpip As RegistryKey = Registry.LocalMachine.CreateSubKey("Comm\" & adapter & "\Parms\TcpIp")
                Store(tcpip, given, "IPAddress", "")
                Store(tcpip, given, "Subnetmask", "")
                Store(tcpip, given, "DefaultGateway", "")
                If given.ContainsKey("DNS") OrElse tcpip.GetValue("DNS") Is Nothing Then
                    Dim dns As String() = (If(given.ContainsKey("DNS"), given("DNS"), ",") & ",").Split(","c)
                    tcpip.SetValue("DNS", New String() {dns(0), dns(1)}, RegistryValueKind.MultiString)
                End If
            End Using
        End Using

        ' Above 5 counts as on: 21 is on, 5 is off, as the switch program writes them.
        Using state As RegistryKey = Registry.LocalMachine.CreateSubKey(StateKey)
            If given.ContainsKey("WiFi") OrElse state.GetValue("WiFi") Is Nothing Then
                state.SetValue("WiFi", IIf(If(given.ContainsKey("WiFi"), given("WiFi"), "on") = "on", 21, 5), RegistryValueKind.DWord)
            End If
        End Using
    End Sub

    Private Sub Store(ByVal key As RegistryKey, ByVal given As Dictionary(Of String, String), ByVal name As String, ByVal defaultValue As String)
        If given.ContainsKey(name) Then
            key.SetValue(name, given(name))
        ElseIf key.GetValue(name) Is Nothing Then
            key.SetValue(name, defaultValue)
        End If
    End Sub

End Module

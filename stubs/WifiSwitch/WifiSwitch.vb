' Stand-in for Wifi_ON-OFF.exe, the radio switch of the Windows Mobile device. It flips the radio
' state that the device keeps in HKLM\System\State\Hardware\WiFi: above 5 counts as on, so on
' becomes 5 and off becomes 21 (5 with the power bit 16 set).
Imports Microsoft.Win32

Module WifiSwitch

    Private Const StateKey As String = "System\State\Hardware"

    Sub Main()
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(StateKey)
            Dim state As Integer = CInt(key.GetValue("WiFi", 5))
            key.SetValue("WiFi", IIf(state > 5, 5, 21), RegistryValueKind.DWord)
        End Using
    End Sub

End Module

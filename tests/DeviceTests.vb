Imports System.IO
Imports StedySoft.SenseSDK
Imports Xunit

''' <summary>
''' Each test starts from StartFresh with the given device values, opens the main window through
''' ShowMain and then checks the registry values or the texts of the message boxes that the menu
''' items produce.
''' </summary>
Public Class DeviceTests

    <Fact>
    Public Sub WlanMenuSwitchesTheRadioThroughTheSwitchProgramAndBack()
        StartFresh("WiFi=on")
        Dim main As Wlan_Profiles.frmMain = ShowMain()
        Assert.True(main.mnuActiveStatus.Checked)

        ' The switch program flips the stored state, so a state above 5 becomes 5 and the
        ' unchecked menu follows. The next click takes 5 back to 21 and checks the menu again.
        Assert.Empty(User.Does(AddressOf main.mnuActiveStatus.PerformClick).Boxes)
        Assert.Equal(5, WiFiState())
        Assert.False(main.mnuActiveStatus.Checked)

        Assert.Empty(User.Does(AddressOf main.mnuActiveStatus.PerformClick).Boxes)
        Assert.Equal(21, WiFiState())
        Assert.True(main.mnuActiveStatus.Checked)
    End Sub

    <Fact>
    Public Sub WlanMenuWithTheTempFolderGoneSaysSoAndLeavesTheRadio()
        StartFresh("WiFi=on")
        Dim main As Wlan_Profiles.frmMain = ShowMain()
        ' The temp path is stored with backslashes and a trailing separator. It is turned into a
        ' plain directory path so that it can be deleted and then replaced by a file of the same
        ' name.
        Dim temp As String = Wlan_Profiles.pubTempPath.Replace("\", "/").TrimEnd("/"c)
        Directory.Delete(temp, True)
        File.WriteAllText(temp, "")
        Try
            ' With a file in place of the folder, the menu reports the missing temp folder and the
            ' radio state stays at 21.
            Assert.Equal({"Fehler: Tempordner nicht vorhanden"}, User.Does(AddressOf main.mnuActiveStatus.PerformClick, "OK").Boxes)
            Assert.Equal(21, WiFiState())
        Finally
            File.Delete(temp)
        End Try
    End Sub

    <Fact>
    Public Sub InfoShowsTheAdapterFromTheDeviceState()
        StartFresh("AdapterName=WLAN1", "DriverVersion=2.5", "FirmwareVersion=7.1", "WiFi=off")
        Dim main As Wlan_Profiles.frmMain = ShowMain()

        Dim user As User = User.Does(AddressOf main.mnuAdapterInfo.PerformClick, "OK")

        ' Carriage returns are stripped, so the four lines are compared joined by vbLf alone,
        ' whatever line ending the box uses.
        Assert.Equal({"Adapterinfo: Adapter: WLAN1" & vbLf & "Status: Off" & vbLf & "Treiber: 2.5" & vbLf & "Firmware: 7.1"}, user.Boxes.Select(Function(b) b.Replace(vbCr, "")))
    End Sub

    <Fact>
    Public Sub CurrentSettingsShowTheAdapterAddressesAndDhcpWhereEmpty()
        StartFresh("IPAddress=10.1.0.5", "Subnetmask=255.255.0.0", "DefaultGateway=", "DNS=10.1.0.2")
        Dim main As Wlan_Profiles.frmMain = ShowMain()

        Dim user As User = User.Does(AddressOf main.mnuCurrentSettings.PerformClick, "OK")

        ' The gateway is empty and the DNS value holds only one entry, so both the gateway and the
        ' second DNS are shown as DHCP.
        Assert.Equal({"Aktuelle Einstellungen: IP 10.1.0.5" & vbLf & "Subnet 255.255.0.0" & vbLf & "Gateway DHCP" & vbLf & "DNS1 10.1.0.2" & vbLf & "DNS2 DHCP"}, user.Boxes.Select(Function(b) b.Replace(vbCr, "")))
    End Sub

    <Fact>
    Public Sub FocusedTextBoxLowInTheEditPanelIsScrolledAboveTheInputPanel()
        StartFresh()
        StoreProfile("1", "Office", "10.2.0.5", "255.255.0.0", "10.2.0.1")
        Dim main As Wlan_Profiles.frmMain = ShowMain()
        Dim list As SenseListControl = ListOf(main)
        Open(Row(main, "Office"))

        Dim dns2 As SensePanelTextboxItem = CType(list("txtDNS2"), SensePanelTextboxItem)
        ' The DNS2 row's bottom edge, measured in the list's parent, first lies below 188. After
        ' the focus and one message pump it lies exactly at 188, and the row is the list's focused
        ' item.
        Assert.True(dns2.ClientRectangle.Bottom + list.Top > 188)
        dns2.Textbox.Focus()
        Application.DoEvents()

        Assert.Same(dns2, list.FocusedItem)
        Assert.Equal(188, dns2.ClientRectangle.Bottom + list.Top)
    End Sub

End Class

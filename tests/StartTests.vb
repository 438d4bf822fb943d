Imports Xunit

Public Class StartTests

    <Fact>
    Public Sub MainWindowListsTheProfileWhoseAddressesTheAdapterHasAsActive()
        StartFresh("IPAddress=10.1.0.5", "Subnetmask=255.255.0.0", "DefaultGateway=10.1.0.1")
        ' Slot 1 gets the same IP, subnet mask and gateway that the device was seeded with, so the
        ' window should count this profile as active.
        StoreProfile("1", "Office", "10.1.0.5", "255.255.0.0", "10.1.0.1")

        Dim main As Wlan_Profiles.frmMain = ShowMain()

        ' Rows gives a divider's Text and a profile row's "PrimaryText/SecondaryText", in display
        ' order.
        Assert.Equal(New String() {"Aktives Profil", "Office/aktiv"}, Rows(main))
        Assert.Equal("Neues Profil", main.mnuProfil.Text)
        Assert.Equal("Ende", main.mnuExit.Text)
    End Sub

    <Fact>
    Public Sub MainWindowListsAProfileWithOtherAddressesUnderTheOtherProfiles()
        StartFresh("IPAddress=10.1.0.5", "Subnetmask=255.255.0.0", "DefaultGateway=10.1.0.1")
        ' The IP and gateway differ from the device's settings.
        StoreProfile("1", "Office", "10.2.0.5", "255.255.0.0", "10.2.0.1")

        Assert.Equal(New String() {"Andere Profile", "Office/inaktiv"}, Rows(ShowMain()))
    End Sub

End Class

Imports System.IO
Imports Microsoft.Win32
Imports StedySoft.SenseSDK
Imports Wlan_Profiles
Imports Xunit

''' <summary>
''' Profiles are driven through the real windows and then checked as values in numbered registry
''' slots under ProfileRoot, as rows of the main list and as message box texts.
''' </summary>
Public Class ProfileTests

    ''' <summary>
    ''' Works the new-profile window (frmEdit): fills the fields, presses Save, then leaves it
    ''' through its back menu.
    ''' </summary>
    Private Shared Function NewProfile(ByVal name As String, ByVal ip As String, Optional ByVal dns2 As String = "", Optional ByVal dhcp As Boolean = False) As Action(Of Form)
        Return Sub(window)
                   Dim list As SenseListControl = ListOf(window)
                   Box(list, "txtName").Text = name
                   Box(list, "txtIP").Text = ip
                   Box(list, "txtGateway").Text = "10.3.0.1"
                   Box(list, "txtDNS1").Text = "10.3.0.2"
                   Box(list, "txtDNS2").Text = dns2
                   If dhcp Then Press(CType(list("cbDHCP"), Control))
                   Press(CType(list("cbAktiv"), Control))
                   Press(CType(list("ButtonItem"), Control))
                   CType(window, frmEdit).mnuExit.PerformClick()
               End Sub
    End Function

    <Fact>
    Public Sub NewProfileIsSavedInAFreeSlotAndListed()
        StartFresh()
        Dim main As frmMain = ShowMain()

        ' User.Does gets the menu click, the action for the window that opens and "OK" for the box
        ' that follows.
        Dim user As User = User.Does(AddressOf main.mnuProfil.PerformClick, NewProfile("Home", "10.3.0.5"), "OK")

        Assert.Equal({"Info: Profil gespeichert (Home)"}, user.Boxes)
        Dim slot As String = SlotOf("Home")
        ' DNS2 is left empty in the form, and it is stored as an empty string rather than as DHCP.
        Assert.Equal({"10.3.0.5", "255.255.255.0", "10.3.0.1", "10.3.0.2", ""}, {"IP", "Subnetmask", "DefaultGateway", "DNS1", "DNS2"}.Select(Function(v) ProfileValue(slot, v)))
        ' These values are read back as integers. Although cbAktiv was pressed, the stored
        ' isActive is 0, which matches the "inaktiv" row.
        Assert.Equal({0, 0, 1}, {"EnableDHCP", "isActive", "EnableWlan"}.Select(Function(v) CInt(ProfileValue(slot, v))))
        Assert.Equal({"Andere Profile", "Home/inaktiv"}, Rows(main))
    End Sub

    <Fact>
    Public Sub TwoNewProfilesInARowTakeTwoSlots()
        StartFresh()
        Dim main As frmMain = ShowMain()

        User.Does(AddressOf main.mnuProfil.PerformClick, NewProfile("Home", "10.3.0.5"), "OK")
        User.Does(AddressOf main.mnuProfil.PerformClick, NewProfile("Office", "10.3.0.6"), "OK")

        Assert.NotEqual(SlotOf("Home"), SlotOf("Office"))
        ' The rows are sorted before the comparison because only their set is checked here, not
        ' their order.
        Assert.Equal({"Andere Profile", "Home/inaktiv", "Office/inaktiv"}, Rows(main).OrderBy(Function(r) r))
    End Sub

    ''' <summary>
    ''' Each row gives one refusal: an empty name, a name already held by slot 1, an octet above
    ''' 255, and a DNS2 with only three parts. The refusals name the field by its control name
    ''' without the txt prefix.
    ''' </summary>
    <Theory>
    <InlineData("", "10.3.0.5", "", "Fehler: Bitte Eingabe prüfen (Name)")>
    <InlineData("Office", "10.3.0.5", "", "Fehler: Ein Profil mit diesem Namen existiert bereits")>
    <InlineData("Home", "10.3.0.256", "", "Fehler: Ungültige Eingabe (IP)")>
    <InlineData("Home", "10.3.0.5", "10.3.0", "Fehler: Ungültige Eingabe (DNS2)")>
    Public Sub NewProfileWithAWrongFieldIsRefused(ByVal name As String, ByVal ip As String, ByVal dns2 As String, ByVal refusal As String)
        StartFresh()
        StoreProfile("1", "Office", "10.2.0.5", "255.255.0.0", "10.2.0.1")
        Dim main As frmMain = ShowMain()

        Dim user As User = User.Does(AddressOf main.mnuProfil.PerformClick, NewProfile(name, ip, dns2), "OK")

        Assert.Equal({refusal}, user.Boxes)
        ' A refused profile must not reach any slot, so no slot holds the name Home afterwards.
        Assert.Null(SlotOf("Home"))
    End Sub

    <Fact>
    Public Sub DhcpCheckboxFillsAndLocksTheAddressesAndGivesBackWhatWasTyped()
        StartFresh()
        Dim main As frmMain = ShowMain()
        Dim fields As String() = {"txtIP", "txtSubnet", "txtGateway", "txtDNS1", "txtDNS2"}
        Dim seen As New List(Of String)
        ' Each field is recorded as its text, with " locked" added when the field is disabled, so
        ' one call adds five entries.
        Dim look As Action(Of SenseListControl) = Sub(list) seen.AddRange(fields.Select(Function(f) Box(list, f).Text & If(Box(list, f).Enabled, "", " locked")))

        User.Does(AddressOf main.mnuProfil.PerformClick,
                  New Action(Of Form)(Sub(window)
                      Dim list As SenseListControl = ListOf(window)
                      Box(list, "txtIP").Text = "10.3.0.5"
                      Press(CType(list("cbDHCP"), Control))
                      look(list)
                      Press(CType(list("cbDHCP"), Control))
                      look(list)
                      CType(window, frmEdit).mnuExit.PerformClick()
                  End Sub))

        ' With DHCP checked, all five fields show DHCP and are disabled. After unchecking, the
        ' typed IP comes back, the subnet shows its default, and the other fields are empty and
        ' enabled again.
        Assert.Equal({"DHCP locked", "DHCP locked", "DHCP locked", "DHCP locked", "DHCP locked", "10.3.0.5", "255.255.255.0", "", "", ""}, seen)
    End Sub

    <Fact>
    Public Sub ProfileEditedInPlaceUpdatesItsSlot()
        StartFresh()
        StoreProfile("3", "Office", "10.2.0.5", "255.255.0.0", "10.2.0.1")
        Dim main As frmMain = ShowMain()
        ' Opening a row edits it inside the main window's own list. While the panel is open the
        ' exit menu text is empty, and after the save it reads "Ende" again.
        Open(Row(main, "Office"))
        Dim list As SenseListControl = ListOf(main)
        Assert.Equal("10.2.0.5", Box(list, "txtIP").Text)
        Assert.Equal("", main.mnuExit.Text)

        Box(list, "txtName").Text = "Office2"
        Box(list, "txtIP").Text = "10.2.0.9"
        Box(list, "txtDNS1").Text = "10.2.0.2"
        Dim user As User = User.Does(Sub() Press(CType(list("ButtonItem"), Control)), "OK")

        Assert.Equal({"Info: Profil geändert (Office2)"}, user.Boxes)
        ' The edit changes slot 3 in place, including the name, and takes no new slot.
        Assert.Equal("Office2", ProfileValue("3", "Name"))
        Assert.Equal("10.2.0.9", ProfileValue("3", "IP"))
        Assert.Equal({"Andere Profile", "Office2/inaktiv"}, Rows(main))
        Assert.Equal("Ende", main.mnuExit.Text)
    End Sub

    ''' <summary>
    ''' The panel first refuses "10.1", then saves the corrected IP into slot 2. After the Office
    ''' and Home panels have each been opened and tapped shut, the next save must still go to the
    ''' slot of the row last opened.
    ''' </summary>
    <Fact>
    Public Sub EditPanelSavesIntoItsOwnSlotAfterARefusalAndAfterOtherPanelsWereOpened()
        StartFresh()
        StoreProfile("1", "Office", "10.2.0.5", "255.255.0.0", "10.2.0.1")
        StoreProfile("2", "Home", "10.1.0.5", "255.255.0.0", "10.1.0.1")
        Dim main As frmMain = ShowMain()
        Dim list As SenseListControl = ListOf(main)
        Dim save As Action = Sub() Press(CType(list("ButtonItem"), Control))
        Open(Row(main, "Home"))
        Box(list, "txtIP").Text = "10.1"
        Box(list, "txtDNS1").Text = "10.1.0.2"
        Dim user As User = User.Does(save, "OK")
        Box(list, "txtIP").Text = "10.1.0.60"
        user.Boxes.AddRange(User.Does(save, "OK").Boxes)

        For Each name As String In {"Office", "Home"}
            Open(Row(main, name))
            Tap(list.Controls(0), 5)
        Next
        Open(Row(main, "Office"))
        Box(list, "txtName").Text = "Work"
        Box(list, "txtDNS1").Text = "10.2.0.2"
        user.Boxes.AddRange(User.Does(save, "OK").Boxes)

        Assert.Equal({"Fehler: Ungültige Eingabe (IP)", "Info: Profil geändert (Home)", "Info: Profil geändert (Work)"}, user.Boxes)
        Assert.Equal({"Work", "10.2.0.5", "Home", "10.1.0.60"}, {ProfileValue("1", "Name"), ProfileValue("1", "IP"), ProfileValue("2", "Name"), ProfileValue("2", "IP")})
    End Sub

    <Fact>
    Public Sub ActivatedProfileIsMarkedAndWrittenToTheAdapter()
        StartFresh("IPAddress=10.1.0.5", "Subnetmask=255.255.0.0", "DefaultGateway=10.1.0.1")
        StoreProfile("1", "Home", "10.1.0.5", "255.255.0.0", "10.1.0.1")
        StoreProfile("2", "Office", "10.2.0.5", "255.255.255.0", "10.2.0.1")
        Dim main As frmMain = ShowMain()
        Dim office As SensePanelMoreItem = Row(main, "Office")

        ' The tap opens the row's context menu. cmActive is chosen from it, and "Yes" answers the
        ' confirmation question.
        Dim user As User = User.Does(Sub() Tap(office, 40), main.cmActive, "Yes")

        Assert.Equal({"Frage: Profil aktivieren? (Office)"}, user.Boxes)
        ' Activation clears the flag in slot 1 and sets it in slot 2, so only one profile is
        ' marked active.
        Assert.Equal({0, 1}, {"1", "2"}.Select(Function(slot) CInt(ProfileValue(slot, "isActive"))))
        Assert.Equal({"10.2.0.5", "255.255.255.0", "10.2.0.1"}, {"IPAddress", "Subnetmask", "DefaultGateway"}.Select(Function(v) AdapterValue(v)))
        ' Once a profile is active, the list gains an "Aktives Profil" divider above it and moves
        ' the others under "Andere Profile".
        Assert.Equal({"Aktives Profil", "Office/aktiv", "Andere Profile", "Home/inaktiv"}, Rows(main))
    End Sub

    <Fact>
    Public Sub ActivatedDhcpProfileEmptiesTheAdapterAndSwitchesTheRadioOn()
        StartFresh("IPAddress=10.1.0.5", "Subnetmask=255.255.0.0", "DefaultGateway=10.1.0.1", "DNS=10.1.0.2,10.1.0.3", "WiFi=off")
        StoreProfile("1", "Roaming", "DHCP", "DHCP", "DHCP", dhcp:=1, wlan:=1)
        Dim main As frmMain = ShowMain()
        Dim roaming As SensePanelMoreItem = Row(main, "Roaming")

        Assert.Equal({"Frage: Profil aktivieren? (Roaming)"}, User.Does(Sub() Tap(roaming, 40), main.cmActive, "Yes").Boxes)

        Assert.Equal({"", "", ""}, {"IPAddress", "Subnetmask", "DefaultGateway"}.Select(Function(v) AdapterValue(v)))
        ' The adapter's DNS value is read as a string array. Appending "" turns Nothing entries
        ' into empty strings, so both null and empty entries pass.
        Assert.Equal({"", ""}, CType(AdapterValue("DNS"), String()).Select(Function(dns) dns & ""))
        ' The profile asks for the radio and the device state was off, so the switch program wrote
        ' 21, the value it writes from any state not above 5.
        Assert.Equal(21, WiFiState())
        Assert.True(main.mnuActiveStatus.Checked)
        Assert.Equal({"Aktives Profil", "Roaming/aktiv"}, Rows(main))
    End Sub

    <Fact>
    Public Sub DeletedProfileLeavesItsSlotEmptyAndTheList()
        StartFresh()
        StoreProfile("2", "Office", "10.2.0.5", "255.255.255.0", "10.2.0.1")
        Dim main As frmMain = ShowMain()
        Dim office As SensePanelMoreItem = Row(main, "Office")

        Assert.Equal({"Frage: Profil löschen? (Office)"}, User.Does(Sub() Tap(office, 40), main.cmDelete, "Yes").Boxes)

        ' The key of slot 2 is still there but holds no values. If the key were removed,
        ' OpenSubKey would return Nothing and the call would throw.
        Assert.Empty(Registry.CurrentUser.OpenSubKey(ProfileRoot & "\2").GetValueNames())
        ' With no profile left, not even a divider row is shown.
        Assert.Empty(Rows(main))
    End Sub

    <Fact>
    Public Sub DeletedSlotIsTakenByTheNextNewProfile()
        StartFresh()
        ' Slots 1 to 9 are all filled, so the only free slot after the delete is the one P4 held.
        For slot As Integer = 1 To 9
            StoreProfile(CStr(slot), "P" & slot, "10.2.0." & slot, "255.255.255.0", "10.2.0.1")
        Next
        Dim main As frmMain = ShowMain()
        Dim p4 As SensePanelMoreItem = Row(main, "P4")
        User.Does(Sub() Tap(p4, 40), main.cmDelete, "Yes")

        User.Does(AddressOf main.mnuProfil.PerformClick, NewProfile("Home", "10.3.0.5"), "OK")

        ' The new profile takes the emptied slot 4 instead of a slot after the last used one.
        Assert.Equal("4", SlotOf("Home"))
    End Sub

    <Fact>
    Public Sub ExportedProfilesAreImportedIntoSlotsOfTheirOwnAndDuplicatesAreAskedAbout()
        StartFresh()
        StoreProfile("1", "My Home", "10.1.0.5", "255.255.0.0", "10.1.0.1")
        StoreProfile("2", "Office", "10.2.0.5", "255.255.255.0", "10.2.0.1")
        StoreProfile("3", "Roaming", "DHCP", "DHCP", "DHCP", dhcp:=1)
        Dim main As frmMain = ShowMain()
        Dim backup As String = Path.Combine(AppFolder, "Profiles(Backup).xml")
        File.Delete(backup)

        ' A cancelled folder choice ends in the "Kein Exportordner" error.
        Assert.Equal({"Fehler: Kein Exportordner gewählt"}, User.Does(AddressOf main.mnuExport.PerformClick, "Cancel", "OK").Boxes)
        ' A directory with the backup file's name makes the export write fail, and the error box
        ' is checked only by its prefix.
        Directory.CreateDirectory(backup)
        Assert.StartsWith("Fehler: ExportXML", User.Does(AddressOf main.mnuExport.PerformClick, "OK", "OK").Boxes.Single())
        Directory.Delete(backup)
        User.Does(AddressOf main.mnuImport.PerformClick, "Cancel", "OK")
        ' Opening the settings and leaving them through the back menu must show no box before the
        ' real export.
        Assert.Empty(User.Does(AddressOf main.mnuConfig.PerformClick, New Action(Of Form)(Sub(window) CType(window, frmEditConf).mnuExit.PerformClick())).Boxes)
        User.Does(AddressOf main.mnuExport.PerformClick, "OK", "OK")
        ' The export writes one element under the root for each of the three stored profiles.
        Assert.Equal(3, Xml.Linq.XDocument.Load(backup).Root.Elements().Count())
        ' The registry tree is deleted so that the import starts with no profiles at all.
        Registry.CurrentUser.DeleteSubKeyTree("Software\Teltatec")

        Dim import As User = User.Does(AddressOf main.mnuImport.PerformClick, "OK", "OK")
        Assert.Equal({"Import: 3 von 3 Profilen übernommen"}, import.Boxes)
        ' Each imported profile lands in a slot of its own, so three names give three distinct
        ' slots, and the DHCP profile keeps DHCP as its IP.
        Assert.Equal(3, {"My Home", "Office", "Roaming"}.Select(Function(n) SlotOf(n)).Distinct().Count())
        Assert.Equal("DHCP", ProfileValue(SlotOf("Roaming"), "IP"))

        ' The second import meets three existing names. Each one raises a question answered "Yes",
        ' yet the closing count still reports 0 of 3 taken, making four boxes in all.
        Dim again As User = User.Does(AddressOf main.mnuImport.PerformClick, "OK", "Yes", "Yes", "Yes", "OK")
        Assert.Equal(4, again.Boxes.Count)
        Assert.StartsWith("Import: Profil existiert bereits (", again.Boxes(0))
        Assert.Equal("Import: 0 von 3 Profilen übernommen", again.Boxes(3))
        File.Delete(backup)
    End Sub

    <Fact>
    Public Sub CurrentSettingsAreSavedAsAProfile()
        StartFresh("IPAddress=10.1.0.5", "Subnetmask=255.255.0.0", "DefaultGateway=10.1.0.1", "DNS=10.1.0.2")
        Dim main As frmMain = ShowMain()

        ' The current adapter values are stored as a profile named CurrentSettings and reported as
        ' a one-profile import.
        Dim user As User = User.Does(AddressOf main.mnugetSettings.PerformClick, "OK")

        Assert.Equal({"Import: 1 von 1 Profilen übernommen"}, user.Boxes)
        Dim slot As String = SlotOf("CurrentSettings")
        ' The adapter has a single DNS entry, so the stored DNS2 is DHCP.
        Assert.Equal({"10.1.0.5", "255.255.0.0", "10.1.0.1", "10.1.0.2", "DHCP"}, {"IP", "Subnetmask", "DefaultGateway", "DNS1", "DNS2"}.Select(Function(v) ProfileValue(slot, v)))
        Assert.Equal({"Aktives Profil", "CurrentSettings/aktiv"}, Rows(main))
    End Sub

    <Theory>
    <InlineData("", False, "Fehler: Bitte Eingabe prüfen (IP)")>
    <InlineData("10.1.0", False, "Fehler: Ungültige Eingabe (IP)")>
    <InlineData("DHCP", True, Nothing)>
    <InlineData("192.168.255.10", True, Nothing)>
    Public Sub CheckIPTakesFourNumbersUpTo255OrDhcp(ByVal text As String, ByVal valid As Boolean, ByVal refusal As String)
        StartFresh()
        ShowMain()
        ' The box is created on its own. Its name txtIP appears in the refusals as IP.
        Dim box As New SensePanelTextboxItem("txtIP") With {.Text = text}
        Dim result As Boolean

        Dim user As User = User.Does(Sub() result = checkIP(box), "OK")

        Assert.Equal(valid, result)
        ' A valid entry must show no box at all. Each refusal must show exactly its one message.
        Assert.Equal(If(refusal Is Nothing, New String() {}, {refusal}), user.Boxes)
    End Sub

    <Fact>
    Public Sub ListShowsADhcpProfileAsActiveOnADhcpAdapterAndSkipsSlotsWithoutTenValues()
        StartFresh()
        StoreProfile("1", "Roaming", "DHCP", "DHCP", "DHCP", dhcp:=1)
        StoreProfile("2", "Broken", "10.2.0.5", "255.255.255.0", "10.2.0.1")
        ' Slot 2 loses one of its ten values and drops out of the list. The DHCP profile counts as
        ' active because the fresh adapter has no addresses.
        Registry.CurrentUser.OpenSubKey(ProfileRoot & "\2", True).DeleteValue("DNS2")

        Assert.Equal({"Aktives Profil", "Roaming/aktiv"}, Rows(ShowMain()))
    End Sub

End Class

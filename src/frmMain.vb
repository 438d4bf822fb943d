' Lists wireless network profiles stored as subkeys of a registry key under the current user and
' lets the user activate, delete, edit or create them through SenseSDK list items, menus and
' context menus. Loading runs frmMain_Load, which sets up the list control, initialises the
' language variables, then calls LoadContent and writeList. The import, language and get-settings
' handlers repeat the same initVars, LoadContent, writeList sequence to rebuild the whole screen.
' State is shared through myVars, notably pubName, pubIndex, pubProfilUpdate, pubRegKey and
' pubDefErrFlg. Helper routines in myFunctions and myLangua set pubDefErrFlg as an error flag, and
' callers test it after each call. Expanding a profile item builds an inline edit panel, and the
' DHCP checkbox handler and the save button later find that panel's text boxes by name.
Imports System.Xml
Imports Microsoft.Win32
Imports System.Reflection
Imports System.IO
Imports StedySoft.SenseSDK.DrawingCE
Imports StedySoft.SenseSDK.DrawingCE.SenseAPIs
Imports StedySoft.SenseSDK
Imports Microsoft.WindowsCE.Forms

Public Class frmMain
    ''' <summary>
    ''' Chooses between the vga_ and qvga_ image resource prefixes when writeList picks profile
    ''' thumbnails.
    ''' </summary>
    Private Function _isVGA() As Boolean
        Return Resolution.ScreenIsVGA
    End Function

    ''' <summary>
    ''' Builds a thumbnail IImage from an embedded PNG. writeList calls it with vga_wifi-on,
    ''' qvga_wifi-on, vga_wifi-off or qvga_wifi-off, so for example "vga_wifi-on" reads the resource
    ''' "Wlan_Profiles.vga_wifi-on.png".
    ''' </summary>
    Private Function _getIImageFromResource(ByVal resource As String) As Microsoft.Drawing.IImage
        Dim ret As Microsoft.Drawing.IImage = Nothing

        ' Resource names take the form "Wlan_Profiles.<name>.png". A missing resource makes
        ' CopyTo throw. The manifest stream is copied, as it need not be a MemoryStream.
        Using ms As New MemoryStream
            Assembly.GetExecutingAssembly().GetManifestResourceStream("Wlan_Profiles." & resource & ".png").CopyTo(ms)
            ' GetBuffer can return an array longer than the data written, so the byte count passed
            ' is ms.Length rather than the array size. The image comes back through the ret
            ' argument.
            Microsoft.Drawing.ImagingFactory.GetImaging().CreateImageFromBuffer(ms.GetBuffer(), Convert.ToUInt32(ms.Length), Microsoft.Drawing.BufferDisposalFlag.None, ret)
        End Using

        Return ret
    End Function

    ''' <summary>
    ''' Reads the configuration and the language file, applies the menu captions, then checks the
    ''' adapter, the backup file setting and the temp path, disabling menus along the way. A failed
    ''' stage ends the method early instead of throwing. frmMain_Load and the rebuild handlers call
    ''' writeList afterwards in either case, so the list is still filled after a failed load.
    ''' </summary>
    Protected Friend Sub LoadContent()

        Try
            myFunctions.writetoFile(Me.Name, "LoadContent", myVars.TraceLevel.Debug)

            ' Removing the AvailableLangua table when present keeps a repeated call, after a
            ' language change or an import, from finding the table left by an earlier load.
            If Not myVars.pubAvailLangua.Tables("AvailableLangua") Is Nothing Then
                myVars.pubAvailLangua.Tables.Remove("AvailableLangua")
            End If
            myVars.pubFormname = Me.Name

            ' get Config
            myFunctions.getConfig(myVars.pubDefErrFlg, myVars.pubDefErrMsg)
            ' getConfig reports failure through the ByRef flag. On failure the captions, the
            ' adapter check and every later check are skipped.
            If myVars.pubDefErrFlg Then Exit Sub

            ' get Languafile
            myLangua.getLabelLangua(myVars.pubGUILangua, myVars.pubDefErrFlg, myVars.pubDefErrMsg)
            ' A language file that fails to load leaves the menu captions as they were, because
            ' setLanguaToLabel is not reached.
            If myVars.pubDefErrFlg Then Exit Sub

            ' Runs after getLabelLangua so that menus and context-menu entries take the captions
            ' of the language just read.
            setLanguaToLabel()

            ' get Adapterinfo
            If Not myFunctions.getAdapterinfo Then
                mnuProfil.Enabled = False
                mnuActiveStatus.Enabled = False
                mnuExtra.Enabled = False
                Exit Sub
            End If

            myFunctions.checkRegistry()
            myFunctions.getWiFiStatus()

            ' check Configxml
            If myVars.pubConfigErr Then
                ' A faulty configuration only produces a warning with the language setting's label
                ' inserted. Loading continues to the backup and temp path checks.
                myVars.pubMsg_Lang_WrongXML = String.Format(myVars.pubMsg_Lang_WrongXML, myVars.pubMi_Lang_Langua)
                SenseMessageBox.Show(vbNewLine & myVars.pubMsg_Lang_WrongXML & vbNewLine, myVars.pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                myFunctions.writetoFile(Me.Name, myVars.pubMsg_Lang_WrongXML, myVars.TraceLevel.Exception)
            End If

            ' A backup file name shorter than three characters counts as missing. This is reported
            ' and logged but does not stop loading.
            If myVars.pubBackupfile Is Nothing OrElse myVars.pubBackupfile.Length < 3 Then
                myVars.pubMsg_Lang_WrongXML = String.Format(myVars.pubMsg_Lang_WrongXML, myVars.pubMsg_Lang_BackupFile)
                SenseMessageBox.Show(vbNewLine & myVars.pubMsg_Lang_WrongXML & vbNewLine, myVars.pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                myFunctions.writetoFile(Me.Name, myVars.pubMsg_Lang_WrongXML, myVars.TraceLevel.Exception)
            End If

            ' A temp path shorter than two characters is treated as unset and ends loading here.
            ' mnuActiveStatus keeps whatever enabled state it already had.
            If myVars.pubTempPath Is Nothing OrElse myVars.pubTempPath.Length < 2 Then
                myVars.pubMsg_Lang_WrongXML = String.Format(myVars.pubMsg_Lang_WrongXML, myVars.pubMsg_Lang_TempPath)
                SenseMessageBox.Show(vbNewLine & myVars.pubMsg_Lang_WrongXML & vbNewLine, myVars.pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                myFunctions.writetoFile(Me.Name, myVars.pubMsg_Lang_WrongXML, myVars.TraceLevel.Exception)
                Exit Sub
            Else
                ' The Wi-Fi toggle menu is enabled only when the temp directory exists. The edit
                ' panel repeats this test to disable its WLAN-active checkbox.
                If Not myFunctions.checkDirectory(myVars.pubTempPath) Then
                    SenseMessageBox.Show(myVars.pubMsg_Lang_TempPath_not_Exist, myVars.pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                    mnuActiveStatus.Enabled = False
                    myFunctions.writetoFile(Me.Name, myVars.pubMsg_Lang_TempPath_not_Exist, myVars.TraceLevel.Exception)
                    Exit Sub
                Else
                    mnuActiveStatus.Enabled = True
                End If
            End If

        Catch ex As Exception
            ' Exceptions are logged and shown but not rethrown, so the caller goes on to
            ' writeList.
            myFunctions.writetoFile("LoadContent (" & Me.Name & ")", ex.Message, myVars.TraceLevel.Exception)
            SenseMessageBox.Show("LoadContent" & vbNewLine & ex.Message, myVars.pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the list from the registry in two passes over the profile subkeys. The first pass
    ''' lists as active each profile whose stored IP, subnet mask and gateway equal the adapter's
    ''' current values. The second pass lists every other profile as inactive. Each group gets one
    ''' divider, added just before its first item, so an empty group shows no divider.
    ''' </summary>
    Protected Friend Sub writeList()
        ' read xml, write name to List and create Picturebox
        Dim regSubKey, regKey As RegistryKey
        Dim img As Microsoft.Drawing.IImage
        Dim iItem, i As Integer

        Dim itemMore As SensePanelMoreItem
        Dim itmCheckActive, itmCheckOther As Boolean
        itmCheckActive = True
        itmCheckOther = True

        Try
            ' clear the  vars
            myFunctions.writetoFile(Me.Name, "writeList", myVars.TraceLevel.Debug)
            senseListCtrl.Clear()

            ' Falls back to "de" as the GUI language when none has been set.
            If myVars.pubGUILangua Is Nothing Then
                myVars.pubGUILangua = "de"
            End If

            ' aktiv Profil suchen und anzeigen
            regKey = Registry.CurrentUser.OpenSubKey("Software\Teltatec\Wlan Profiles\Profile")
            ' With no profile root key the list stays empty, because it was cleared above.
            If regKey Is Nothing Then
                Exit Sub
            End If

            For iItem = 0 To regKey.SubKeyCount - 1
                ' Closes the subkey opened in the previous iteration before the variable is
                ' reused. The Finally block closes the last one.
                myFunctions.closeRegkey(regSubKey)
                regSubKey = Registry.CurrentUser.OpenSubKey("Software\Teltatec\Wlan Profiles\Profile\" & regKey.GetSubKeyNames()(iItem).ToString)
                If Not regSubKey Is Nothing Then
                    ' Exactly ten values is the test for a complete profile, and other subkeys are
                    ' skipped silently. ToUpper runs before Replace, so a stored "dhcp" is removed
                    ' as well. A profile storing "DHCP" therefore compares as an empty string and
                    ' matches only when getRegValues returns an empty string for that setting.
                    If regSubKey.ValueCount = 10 AndAlso
                       regSubKey.GetValue("IP").ToString.ToUpper.Replace("DHCP", "") = myFunctions.getRegValues("IPAddress", False) AndAlso
                       regSubKey.GetValue("Subnetmask").ToString.ToUpper.Replace("DHCP", "") = myFunctions.getRegValues("Subnetmask", False) AndAlso
                       regSubKey.GetValue("DefaultGateway").ToString.ToUpper.Replace("DHCP", "") = myFunctions.getRegValues("DefaultGateway", False) Then
                        If itmCheckActive Then
                            _itmCounter += 1
                            ' _itmCounter is a form field that writeList never resets. It starts
                            ' at -1, so the first divider is "aktiveItem00", and later rebuilds
                            ' get higher numbers. The format "0#" pads the number to at least two
                            ' digits.
                            senseListCtrl.AddItem(New SensePanelDividerItem("aktiveItem" & _itmCounter.ToString("0#"), myVars.pubMsg_Lang_active_Profil))
                            itmCheckActive = False
                        End If
                        ' Item names carry the subkey position, so position 3 gives
                        ' "aktiveMoreItem03".
                        itemMore = New SensePanelMoreItem("aktiveMoreItem" & iItem.ToString("0#"))
                        ' Collects the names of active profiles, each followed by "||", for
                        ' example "Home||Office||". The second loop skips any profile whose name
                        ' is a whole entry of this string, so no profile appears in both groups.
                        _tmpAktiveProfil = IIf(_tmpAktiveProfil Is Nothing OrElse _tmpAktiveProfil.Length = 0, regSubKey.GetValue("Name") & "||", _tmpAktiveProfil & regSubKey.GetValue("Name") & "||")
                        itemMore.ButtonAnimation = _buttonAnimation
                        itemMore.ProcessEntireButton = _processEntireButton
                        itemMore.PrimaryText = CStr(regSubKey.GetValue("Name"))
                        itemMore.SecondaryText = myVars.pubMsg_Lang_active
                        ' IIf evaluates both branches and returns Object. Here it only selects the
                        ' resource name string.
                        img = _getIImageFromResource(IIf(_isVGA, "vga_wifi-on", "qvga_wifi-on"))
                        itemMore.IThumbnail = img
                        ' Tapping an item runs OnClickGeneric to open the context menu. Expanding
                        ' the item runs OnBeforeShowItemChildren to build the edit panel.
                        AddHandler itemMore.OnClick, AddressOf OnClickGeneric
                        senseListCtrl.AddItem(itemMore)
                        myFunctions.writetoFile(Me.Name, "activ profil (" & regSubKey.GetValue("Name") & ")", myVars.TraceLevel.Debug)
                    End If
                End If
            Next

            ' andere Profile suchen und anzeigen
            For i = 0 To regKey.SubKeyCount - 1
                myFunctions.closeRegkey(regSubKey)
                regSubKey = Registry.CurrentUser.OpenSubKey("Software\Teltatec\Wlan Profiles\Profile\" & regKey.GetSubKeyNames()(i).ToString)
                If Not regSubKey Is Nothing Then
                    If regSubKey.ValueCount = 10 Then
                        If _tmpAktiveProfil Is Nothing Then
                            _tmpAktiveProfil = ""
                        End If

                        ' Wrapping both sides in "||" matches whole names only. With
                        ' "Home||Office||", the name "Off" gives "||Off||", which is not found.
                        ' The name "Office" gives "||Office||", which is found, so Office is
                        ' skipped here.
                        If ("||" & _tmpAktiveProfil).IndexOf("||" & regSubKey.GetValue("Name").ToString & "||") < 0 Then
                            If itmCheckOther Then
                                _itmCounter += 1
                                senseListCtrl.AddItem(New SensePanelDividerItem("OtherItem" & _itmCounter.ToString("0#"), myVars.pubMsg_Lang_other_Profil))
                                itmCheckOther = False
                            End If
                            ' Named after the subkey position, so position 5 gives
                            ' "OtherMoreItem05".
                            itemMore = New SensePanelMoreItem("OtherMoreItem" & i.ToString("0#"))
                            itemMore.ButtonAnimation = _buttonAnimation
                            itemMore.ProcessEntireButton = _processEntireButton
                            itemMore.PrimaryText = CStr(regSubKey.GetValue("Name"))
                            itemMore.SecondaryText = myVars.pubMsg_Lang_inactive
                            img = _getIImageFromResource(IIf(_isVGA, "vga_wifi-off", "qvga_wifi-off"))
                            itemMore.IThumbnail = img
                            AddHandler itemMore.OnClick, AddressOf OnClickGeneric
                            senseListCtrl.AddItem(itemMore)
                            myFunctions.writetoFile(Me.Name, "inactiv profil (" & regSubKey.GetValue("Name") & ")", myVars.TraceLevel.Debug)
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            myFunctions.writetoFile("writeList (" & Me.Name & ")", ex.Message, myVars.TraceLevel.Exception)
            SenseMessageBox.Show("writeList" & vbNewLine & ex.Message, myVars.pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
        Finally
            ' Clearing the collected names lets the next call start empty. Both registry keys are
            ' closed whether the passes finished or threw.
            _tmpAktiveProfil = Nothing
            myFunctions.closeRegkey(regSubKey)
            myFunctions.closeRegkey(regKey)
        End Try
    End Sub

    ''' <summary>
    ''' Attaches the list's child-panel events and sets its scrolling behaviour. The list is filled
    ''' between BeginUpdate and EndUpdate so it is drawn once, after both LoadContent and writeList
    ''' have run.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Try
            myFunctions.writetoFile(Me.Name, "Geladen", myVars.TraceLevel.Debug)
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            AddHandler senseListCtrl.OnBeforeShowItemChildren, AddressOf Me.OnBeforeShowItemChildren
            AddHandler senseListCtrl.OnShowItemChildren, AddressOf Me.OnShowItemChildren
            AddHandler senseListCtrl.OnHideItemChildren, AddressOf Me.OnHideItemChildren

            senseListCtrl.MinimumMovement = 15
            senseListCtrl.ThreadSleep = 70
            senseListCtrl.Velocity = 0.5F
            senseListCtrl.Springback = 0.7F
            senseListCtrl.BeginUpdate()

            ' The language variables are initialised before LoadContent and writeList use them for
            ' captions and item texts.
            myLangua.initVars()

            LoadContent()
            writeList()
            senseListCtrl.EndUpdate()
        Catch ex As Exception
            myFunctions.writetoFile(Me.Name, ex.Message, myVars.TraceLevel.Exception)
            SenseMessageBox.Show("frmMain" & vbNewLine & ex.Message, myVars.pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
        Finally
            ' Restores the normal cursor in every case, including after an exception.
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Builds the edit panel the first time a profile item is expanded. The panel holds a header
    ''' divider, six text boxes, DHCP and WLAN-active checkboxes and a save button. Later expansions
    ''' reuse the existing children, but pubProfilUpdate, pubName and pubIndex are still set on each
    ''' one. Fields are filled from the profile's registry key, and the address boxes are disabled
    ''' when the profile has DHCP on.
    ''' </summary>
    Private Sub OnBeforeShowItemChildren(ByVal Sender As SenseListControl.ISenseListItem, ByRef Cancel As Boolean)
        ' edit the choosen Item
        Dim item As SensePanelMoreItem = CType(Sender, SensePanelMoreItem)

        ' Marks edit mode on every expansion. OnUpdateButtonClick reads it to choose between create
        ' and update, and resets it after a save. pubName and pubIndex point at this item's profile.
        myVars.pubProfilUpdate = True
        myVars.pubName = item.PrimaryText
        myVars.pubIndex = myFunctions.getRegkeyIndex(myVars.pubName)

        If item.Children.Count = 0 Then
            ' The exit soft key shows the Back caption. hiddeMenuitem, run from
            ' OnShowItemChildren, also clears and disables this key.
            mnuExit.Text = myVars.pubMi_Lang_Back
            myFunctions.writetoFile(Me.Name, "frmEdit_Load (" & myVars.pubMi_Lang_Back & ")", myVars.TraceLevel.Debug)
            Try
                Dim headerMessage As String
                myFunctions.writetoFile(Me.Name, "edit profil " & myVars.pubName, myVars.TraceLevel.Debug)
                ' An empty name means create mode. It changes only the header texts, and the
                ' fields keep their defaults.
                If myVars.pubName.Length > 0 Then
                    headerMessage = myVars.pubMsg_Lang_Profil_edit & " (" & myVars.pubName & ")"
                    senseHeaderCtrl.Text = myVars.pubMsg_Lang_Profil_edit
                Else
                    headerMessage = myVars.pubMsg_Lang_Profilcreate
                    senseHeaderCtrl.Text = myVars.pubMsg_Lang_Profilcreate
                End If

                myFunctions.writetoFile(Me.Name, "edit profil " & myVars.pubName & ", Index:" & myVars.pubIndex, myVars.TraceLevel.Debug)
                ' Without an index from getRegkeyIndex, no children are added. The item stays
                ' childless, so the next expansion tries again.
                If myVars.pubIndex.Length = 0 Then Exit Sub

                If myVars.pubName.Length > 0 Then
                    ' Opened writable. Closed in Finally once the fields are filled.
                    myVars.pubRegKey = Registry.CurrentUser.OpenSubKey("Software\Teltatec\Wlan Profiles\Profile\" & myVars.pubIndex, True)
                End If

                ' headerMessage is set on both branches above, so the divider always has text.
                item.Children.Add(New SensePanelDividerItem("EditDividerItem", headerMessage))

                Dim iItem As Integer
                ' One loop builds all six text boxes, and iItem picks each box's label, name and
                ' registry value: 1 Name, 2 IP, 3 Subnetmask, 4 DefaultGateway, 5 DNS1, 6 DNS2.
                ' The names txtName to txtDNS2 are how OnCheckboxStatusChanged and
                ' OnUpdateButtonClick find these boxes later.
                For iItem = 1 To 6

                    Dim item1 As New SensePanelTextboxItem()

                    item1.LabelWidth = 25
                    item1.LayoutSytle = SenseTexboxLayoutStyle.Over
                    If iItem.Equals(1) Then
                        item1.LabelText = myVars.pubMsg_Lang_ProfilName
                        item1.Name = "txtName"
                        item1.ShowSeparator = True
                        item1.Text = ""
                        item1.LabelWidth = 35
                        If myVars.pubName.Length > 0 Then
                            ' pubRegKey was opened only when pubName is non-empty, which matches
                            ' this guard and the same guard on every field below.
                            item1.Text = CStr(myVars.pubRegKey.GetValue("Name"))
                        Else
                            item1.Textbox.Focus()
                        End If
                        myFunctions.writetoFile(Me.Name, "ProfilName " & item1.Text, myVars.TraceLevel.Debug)
                    End If
                    If iItem.Equals(2) Then
                        item1.LabelText = myVars.pubMsg_Lang_IP
                        item1.Name = "txtIP"
                        item1.ShowSeparator = True
                        item1.Text = ""
                        item1.LabelWidth = 35
                        ' Fifteen characters fit the longest dotted IPv4 form, 255.255.255.255.
                        item1.MaxLength = 15
                        If myVars.pubName.Length > 0 Then
                            item1.Text = CStr(myVars.pubRegKey.GetValue("IP"))
                            item1.Textbox.Focus()
                            ' A profile saved with DHCP keeps its address boxes read-only.
                            ' OnCheckboxStatusChanged enables them again when DHCP is switched
                            ' off.
                            If myVars.pubRegKey.GetValue("EnableDHCP") = "1" Then
                                item1.Enabled = False
                            End If
                        End If
                        myFunctions.writetoFile(Me.Name, "IP " & item1.Text, myVars.TraceLevel.Debug)
                    End If
                    If iItem.Equals(3) Then
                        item1.LabelText = myVars.pubMsg_Lang_Subnet
                        item1.Name = "txtSubnet"
                        item1.ShowSeparator = True
                        item1.Text = "255.255.255.0"
                        item1.LabelWidth = 35
                        item1.MaxLength = 15
                        If myVars.pubName.Length > 0 Then
                            item1.Text = CStr(myVars.pubRegKey.GetValue("Subnetmask"))
                            If myVars.pubRegKey.GetValue("EnableDHCP") = "1" Then
                                item1.Enabled = False
                            End If
                        End If
                        myFunctions.writetoFile(Me.Name, "Subnet " & item1.Text, myVars.TraceLevel.Debug)
                    End If
                    If iItem.Equals(4) Then
                        item1.LabelText = myVars.pubMsg_Lang_Gateway
                        item1.Name = "txtGateway"
                        item1.ShowSeparator = True
                        item1.Text = ""
                        item1.LabelWidth = 35
                        item1.MaxLength = 15
                        If myVars.pubName.Length > 0 Then
                            item1.Text = CStr(myVars.pubRegKey.GetValue("DefaultGateway"))
                            If myVars.pubRegKey.GetValue("EnableDHCP") = "1" Then
                                item1.Enabled = False
                            End If
                        End If
                        myFunctions.writetoFile(Me.Name, "Gateway " & item1.Text, myVars.TraceLevel.Debug)
                    End If
                    If iItem.Equals(5) Then
                        item1.LabelText = myVars.pubMsg_Lang_DNS1
                        item1.Name = "txtDNS1"
                        item1.ShowSeparator = True
                        item1.Text = ""
                        item1.LabelWidth = 35
                        item1.MaxLength = 15
                        If myVars.pubName.Length > 0 Then
                            item1.Text = CStr(myVars.pubRegKey.GetValue("DNS1"))
                            If myVars.pubRegKey.GetValue("EnableDHCP") = "1" Then
                                item1.Enabled = False
                            End If
                        End If
                        myFunctions.writetoFile(Me.Name, "DNS1 " & item1.Text, myVars.TraceLevel.Debug)
                    End If
                    If iItem.Equals(6) Then
                        item1.LabelText = myVars.pubMsg_Lang_DNS2
                        item1.Name = "txtDNS2"
                        item1.ShowSeparator = True
                        item1.Text = ""
                        item1.LabelWidth = 35
                        item1.MaxLength = 15
                        If myVars.pubName.Length > 0 Then
                            item1.Text = CStr(myVars.pubRegKey.GetValue("DNS2"))
                            If myVars.pubRegKey.GetValue("EnableDHCP") = "1" Then
                                item1.Enabled = False
                            End If
                        End If
                        myFunctions.writetoFile(Me.Name, "DNS2 " & item1.Text, myVars.TraceLevel.Debug)
                    End If

                    ' Runs once per text box. Each box's GotFocus calls sip_EnabledChanged, which
                    ' turns on the input panel and lets HandleSip adjust the list.
                    StedySoft.SenseSDK.SIP.Enable(senseListCtrl.Handle)
                    AddHandler item1.GotFocus, AddressOf sip_EnabledChanged
                    item.Children.Add(item1)
                Next

                ' cbDHCP and cbAktiv are found by name when saving. Only cbDHCP has a status
                ' handler, which swaps the address boxes between "DHCP" and their values.
                Dim item3 As New SensePanelCheckboxItem("cbDHCP")
                item3.ButtonAnimation = _buttonAnimation
                item3.ProcessEntireButton = _processEntireButton
                item3.PrimaryText = myVars.pubMsg_Lang_DHCP
                item3.Status = ItemStatus.Inactive
                ' Gives 37 + 4 = 41 on a VGA screen and 19 + 2 = 21 otherwise.
                item3.Height = IIf(Resolution.ScreenIsVGA, 37, 19) + IIf(Resolution.ScreenIsVGA, 4, 2)
                If myVars.pubName.Length > 0 AndAlso myVars.pubRegKey.GetValue("EnableDHCP") = "1" Then item3.Status = ItemStatus.Active
                AddHandler item3.OnStatusChanged, AddressOf OnCheckboxStatusChanged
                item.Children.Add(item3)
                Dim item2 As New SensePanelCheckboxItem("cbAktiv")
                item2.ButtonAnimation = _buttonAnimation
                item2.ProcessEntireButton = _processEntireButton
                item2.PrimaryText = myVars.pubMsg_Lang_WlanActive
                item2.Status = ItemStatus.Inactive
                If myVars.pubName.Length > 0 AndAlso myVars.pubRegKey.GetValue("EnableWlan") = "1" Then item2.Status = ItemStatus.Active
                ' Without the temp directory the WLAN-active option is forced off and disabled, so
                ' a profile cannot be saved with it on.
                If Not myFunctions.checkDirectory(myVars.pubTempPath) Then
                    SenseMessageBox.Show(myVars.pubMsg_Lang_TempPath_not_Exist, myVars.pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                    item2.Enabled = False
                    item2.Status = ItemStatus.Inactive
                End If
                item2.Height = IIf(Resolution.ScreenIsVGA, 37, 19) + IIf(Resolution.ScreenIsVGA, 4, 2)
                item.Children.Add(item2)
                Dim item4 As New SensePanelButtonItem("ButtonItem")
                item4.Text = myVars.pubbtn_Save
                ' The save button runs OnUpdateButtonClick, which reads every field of this panel
                ' by name.
                AddHandler item4.OnClick, AddressOf OnUpdateButtonClick
                item.Children.Add(item4)
            Catch ex As Exception
                myFunctions.writetoFile("writeList (" & Me.Name & ")", ex.Message, myVars.TraceLevel.Exception)
                SenseMessageBox.Show("writeList" & vbNewLine & ex.Message, myVars.pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
            Finally
                ' Because it sits in Finally, closeRegkey runs after a normal finish, after the
                ' early Exit Sub on an empty index, and after an exception.
                myFunctions.closeRegkey(myVars.pubRegKey)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Stores the tapped profile's name in pubName for the context-menu handlers. It then opens
    ''' cmMain a third of the way across the item, level with the item's top.
    ''' </summary>
    Private Sub OnClickGeneric(ByVal Sender As Object)
        ' Empty - for more or less item.
        ' therefore the showing of the contextmenu
        If TypeOf Sender Is SensePanelItem Then
            Dim senseItem As SensePanelItem = DirectCast(Sender, SensePanelItem)

            ' cmActive is disabled when the item's secondary text equals the translated "active"
            ' label, so the active profile cannot be activated again.
            cmActive.Enabled = IIf(senseItem.SecondaryText = myVars.pubMsg_Lang_active, False, True)
            myVars.pubName = senseItem.PrimaryText
            cmMain.Show(Me.senseListCtrl, New Point(CInt(senseItem.ClientRectangle.Width / 3), senseItem.ClientRectangle.Y))
        ElseIf TypeOf Sender Is SensePanelMoreItem Then
            Dim senseItem As SensePanelMoreItem = DirectCast(Sender, SensePanelMoreItem)
            cmActive.Enabled = IIf(senseItem.SecondaryText = myVars.pubMsg_Lang_active, False, True)
            myVars.pubName = senseItem.PrimaryText
            cmMain.Show(Me.senseListCtrl, New Point(CInt(senseItem.ClientRectangle.Width / 3), senseItem.ClientRectangle.Y))
        End If
    End Sub

    Private Sub OnShowItemChildren(ByVal Sender As SenseListControl.ISenseListItem)
        ' Each shown panel raises _childLevel by one. The paired hide handler lowers it again.
        hiddeMenuitem()
    End Sub

    Private Sub OnHideItemChildren(ByVal Sender As SenseListControl.ISenseListItem)
        showMenuitems()
    End Sub

    ''' <summary>
    ''' _childLevel starts at -1. Opening one panel makes it 0, and closing it returns it to -1,
    ''' which restores the Exit and Main menu keys with their captions. OnUpdateButtonClick also
    ''' calls this after a save.
    ''' </summary>
    Private Sub showMenuitems()
        _childLevel -= 1
        If _childLevel.Equals(-1) Then
            mnuExit.Enabled = True
            mnuExit.Text = myVars.pubMi_Lang_Exit
            mnuMainmenu.Enabled = True
            mnuMainmenu.Text = myVars.pubMi_Lang_Mainmenu
        End If
    End Sub

    ''' <summary>
    ''' Blanks and disables both soft keys while any panel is open, so the user cannot leave or open
    ''' the main menu mid-edit.
    ''' </summary>
    Private Sub hiddeMenuitem()
        _childLevel += 1
        mnuExit.Enabled = False
        mnuExit.Text = ""
        mnuMainmenu.Enabled = False
        mnuMainmenu.Text = ""
    End Sub

    ''' <summary>
    ''' Handles both context-menu entries. Each asks for confirmation, acts on the pubName stored by
    ''' OnClickGeneric, and rebuilds the list.
    ''' </summary>
    Private Sub miDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmActive.Click, cmDelete.Click
        If sender Is cmActive Then
            If SenseMessageBox.Show(myVars.pubMsg_Lang_Profilactive & " (" & myVars.pubName & ")", myVars.pubMsg_Lang_Question, SenseMessageBoxButtons.YesNo) = DialogResult.Yes Then
                myFunctions.writetoFile("miDetails_Click (" & Me.Name & ")", "set profil activ (" & myVars.pubName & ")", myVars.TraceLevel.Debug)
                ' After activation, writeList sorts the profiles again by comparing them with the
                ' adapter's current settings.
                myFunctions.SetActive(myVars.pubName)
                senseListCtrl.Clear()
                Me.Refresh()
                writeList()
            End If
        ElseIf sender Is cmDelete Then
            If SenseMessageBox.Show(myVars.pubMsg_Lang_Profildel & " (" & myVars.pubName & ")", myVars.pubMsg_Lang_Question, SenseMessageBoxButtons.YesNo) = DialogResult.Yes Then
                myFunctions.writetoFile("miDetails_Click (" & Me.Name & ")", "delete profil (" & myVars.pubName & ")", myVars.TraceLevel.Debug)
                myFunctions.deleteRegKey(myVars.pubName)
                ' deleteRegKey reports failure through pubDefErrFlg. The flag is cleared after the
                ' message, so later checks of it start clean, and the list is rebuilt either way.
                If myVars.pubDefErrFlg Then
                    SenseMessageBox.Show(myVars.pubMsg_Lang_DelError, myVars.pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                    myVars.pubDefErrFlg = False
                End If
                senseListCtrl.Clear()
                Me.Refresh()
                writeList()
            End If
        End If
    End Sub

    Private Sub miExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        myFunctions.writetoFile("miExit_Click (" & Me.Name & ")", "exit program", myVars.TraceLevel.Debug)
        Me.Close()
    End Sub

    Private Sub myAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        myFunctions.writetoFile("myAbout_Click (" & Me.Name & ")", "show programinfo", myVars.TraceLevel.Debug)
        Dim str As String = "(c)" & Now.ToString("yyyy") & " teltatec" & vbNewLine & "visit www.teltatec.de" & vbNewLine & vbNewLine & "(SenseSDK v1.39 by jdoe)"
        SenseMessageBox.Show(str, "Wlan Profiles v" & myFunctions.getVersion, SenseMessageBoxButtons.OK)
    End Sub

    Private Sub myLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLog.Click
        myFunctions.writetoFile("myLog_Click (" & Me.Name & ")", "show programhistory", myVars.TraceLevel.Debug)
        ' Using disposes the dialog once it closes. Refresh redraws the main form behind it.
        Using form As New frmLog
            form.ShowDialog()
            Me.Refresh()
        End Using
    End Sub

    Private Sub myInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAdapterInfo.Click
        ' The status text stays "Off" unless getWiFiStatus returns True.
        Dim strInfo As String = "Off"
        Try
            myFunctions.writetoFile("myInfo_Click (" & Me.Name & ")", "show AdapterInfo", myVars.TraceLevel.Debug)
            If myFunctions.getWiFiStatus Then strInfo = "On"
            SenseMessageBox.Show(myVars.pubMsg_Lang_Adaptername & myVars.pubAdapterName & vbNewLine & _
                        myVars.pubMsg_Lang_Status & strInfo & vbNewLine & _
                        myVars.pubMsg_Lang_Driver & myVars.pubDriver & vbNewLine & _
                        myVars.pubMsg_Lang_Firmware & myVars.pubFirmware, _
                        myVars.pubMsg_Lang_Adapterinfo, SenseMessageBoxButtons.OK)
        Catch ex As Exception
            ' Failures here are logged as warnings rather than exceptions and shown with the
            ' adapter-info title.
            myFunctions.writetoFile("myInfo_Click (" & Me.Name & ")", ex.Message, myVars.TraceLevel.Warning)
            SenseMessageBox.Show(myVars.pubMsg_Lang_InfoErr & vbNewLine & ex.Message, myVars.pubMsg_Lang_Adapterinfo, SenseMessageBoxButtons.OK)
        Finally

        End Try
    End Sub

    Private Sub myCurrentSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCurrentSettings.Click
        myFunctions.writetoFile("myCurrentSettings_Click (" & Me.Name & ")", "show current Settings", myVars.TraceLevel.Debug)
        SenseMessageBox.Show("IP " & myFunctions.getRegValues("IPAddress", True) & vbNewLine & _
                             "Subnet " & myFunctions.getRegValues("Subnetmask", True) & vbNewLine & _
                             "Gateway " & myFunctions.getRegValues("DefaultGateway", True) & vbNewLine & _
                             "DNS1 " & myFunctions.getRegValues("DNS1", True) & vbNewLine & _
                             "DNS2 " & myFunctions.getRegValues("DNS2", True), _
                             myVars.pubMsg_Lang_CurrentSettings, SenseMessageBoxButtons.OK)
    End Sub

    Private Sub myExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExport.Click
        ' Export leaves the profiles unchanged, so the list is not rebuilt.
        myFunctions.ExportXML()
        If myVars.pubDefErrFlg Then Exit Sub
    End Sub

    ''' <summary>
    ''' After a successful import, the shared profile selection is cleared and the whole screen is
    ''' rebuilt with the load sequence of initVars, LoadContent and writeList. pubInitNew and
    ''' pubReadLangua are raised before initVars, as in the language and get-settings handlers.
    ''' </summary>
    Private Sub myImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuImport.Click
        Try
            myFunctions.ImportXML()
            If myVars.pubDefErrFlg Then Exit Sub
            senseListCtrl.Clear()
            myVars.pubName = ""
            myVars.pubIndex = ""
            myVars.pubInitNew = True '& Gui neu lesen
            myVars.pubReadLangua = True

            senseListCtrl.Clear()
            Me.Refresh()
            myVars.pubInitNew = True '& Gui neu lesen
            myLangua.initVars()
            LoadContent()
            writeList()
        Catch ex As Exception
            ' Import exceptions are only logged, and no message box is shown.
            myFunctions.writetoFile("myImport_Click (" & Me.Name & ")", ex.Message, myVars.TraceLevel.Exception)
        End Try
    End Sub

    Private Sub myStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuActiveStatus.Click
        Try
            myFunctions.writetoFile("myStatus_Click (" & Me.Name & ")", "change Wifistatus", myVars.TraceLevel.Debug)
            ' After the toggle there is a half-second pause before the Wi-Fi status is read again.
            myFunctions.onOffWifi()
            myFunctions.Sleeping(500)
            myFunctions.getWiFiStatus()
        Catch ex As Exception
            ' Toggle failures are logged as warnings and shown with the on/off error text.
            myFunctions.writetoFile("myStatus_Click (" & Me.Name & ")", ex.Message, myVars.TraceLevel.Warning)
            SenseMessageBox.Show("myStatus_Click" & vbNewLine & myVars.pubMsg_Lang_onoffErr & vbNewLine & ex.Message, myVars.pubMsg_Lang_Info, SenseMessageBoxButtons.OK)
        Finally
            ' Closes pubRegKey in every case.
            myFunctions.closeRegkey(myVars.pubRegKey)
        End Try


    End Sub

    Private Sub myProfil_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuProfil.Click
        myFunctions.writetoFile("myProfil_Click (" & Me.Name & ")", "try create new profil", myVars.TraceLevel.Debug)
        ' Clears pubName before frmEdit opens. An empty name is the same marker the inline panel
        ' uses for create mode.
        myVars.pubName = ""
        Using form As New frmEdit
            form.ShowDialog()
            Me.Refresh()
        End Using
    End Sub

    ''' <summary>
    ''' Maps the clicked menu caption to a language code through the AvailableLangua table and saves
    ''' it as GUILangua. If the save succeeds, the whole screen is rebuilt in the new language.
    ''' </summary>
    Private Sub OnLanguaClick(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim mnuMenuItems As MenuItem = CType(Sender, MenuItem)
        Dim tmp As String
        Try
            myFunctions.writetoFile("OnLanguaClick (" & Me.Name & ")", "try to change langua", myVars.TraceLevel.Debug)
            ' language File
            Dim rowsLocate As DataRow() = myVars.pubAvailLangua.Tables(0).Select("LangValue='" & mnuMenuItems.Text & "'", "LangValue")
            Dim dr As DataRow
            For Each dr In rowsLocate
                tmp = dr("LANGName").ToString
            Next
            ' The table is dropped before the reload. LoadContent also drops it if it is present.
            If Not myVars.pubAvailLangua.Tables("AvailableLangua") Is Nothing Then
                myVars.pubAvailLangua.Tables.Remove("AvailableLangua")
            End If
            ' The screen is rebuilt only when EditConfig reports success. Otherwise the current
            ' captions stay.
            If myFunctions.EditConfig(tmp, "GUILangua", True) Then
                myVars.pubInitNew = True '& Gui neu lesen
                myVars.pubReadLangua = True

                senseListCtrl.Clear()
                Me.Refresh()
                myVars.pubInitNew = True '& Gui neu lesen
                myLangua.initVars()
                LoadContent()
                writeList()
            End If
        Catch ex As Exception
            myFunctions.writetoFile("OnLanguaClick (" & Me.Name & ")", ex.Message, myVars.TraceLevel.Exception)
            SenseMessageBox.Show("OnLanguaClick" & vbNewLine & ex.Message, myVars.pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
        End Try
    End Sub

    Private Sub mnuConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuConfig.Click
        myFunctions.writetoFile("mnuConfig_Click (" & Me.Name & ")", "try to open config", myVars.TraceLevel.Debug)
        Using form As New frmEditConf
            form.ShowDialog()
            Me.Refresh()
        End Using
    End Sub

    ''' <summary>
    ''' Saves the adapter's current settings as a profile, reports the result as 1 or 0 of 1, and
    ''' then rebuilds the screen.
    ''' </summary>
    Private Sub mnugetSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnugetSettings.Click
        Dim i As Integer
        Try
            myFunctions.writetoFile("mnugetSettings_Click (" & Me.Name & ")", "write current settings to profil", myVars.TraceLevel.Debug)

            ' Success needs all three conditions: writetoProfil returns True, no error flag is
            ' set, and pubxmlCounter is above zero. For example, writetoProfil returning True with
            ' pubxmlCounter still 0 gives i = 0, reported as "0" of "1".
            i = IIf(myFunctions.writetoProfil() AndAlso Not myVars.pubDefErrFlg AndAlso myVars.pubxmlCounter > 0, 1, 0)
            myVars.pubMsg_Lang_from_Import = IIf(i <> 0, String.Format(myVars.pubMsg_Lang_from_Import, "1", "1"), String.Format(myVars.pubMsg_Lang_from_Import, "0", "1"))
            SenseMessageBox.Show(myVars.pubMsg_Lang_from_Import, myVars.pubMsg_Lang_Import_Info, SenseMessageBoxButtons.OK)

            senseListCtrl.Clear()
            myVars.pubInitNew = True '& Gui neu lesen
            myVars.pubReadLangua = True

            Me.Refresh()
            myLangua.initVars()
            LoadContent()
            writeList()
        Catch ex As Exception
            myFunctions.writetoFile("mnugetSettings_Click (" & Me.Name & ")", ex.Message, myVars.TraceLevel.Exception)
        Finally
            ' pubxmlCounter is reset in every case, so the next run starts counting from zero.
            myVars.pubxmlCounter = 0
        End Try
    End Sub

#Region "Profiles Properties"
    Private Sub OnCheckboxStatusChanged(ByVal Sender As Object, ByVal Status As ItemStatus)
        Try
            myFunctions.writetoFile("OnCheckboxTextStatusChanged (" & Me.Name & ")", "call function", myVars.TraceLevel.Debug)
            ' Reads the checkbox's own Status property rather than the Status argument.
            Dim i As ItemStatus = CType(Sender, SensePanelCheckboxItem).Status
            Dim txtIP As SensePanelTextboxItem = CType(senseListCtrl.Item("txtIP"), SensePanelTextboxItem)
            Dim txtSubnet As SensePanelTextboxItem = CType(senseListCtrl.Item("txtSubnet"), SensePanelTextboxItem)
            Dim txtGateway As SensePanelTextboxItem = CType(senseListCtrl.Item("txtGateway"), SensePanelTextboxItem)
            Dim txtDNS1 As SensePanelTextboxItem = CType(senseListCtrl.Item("txtDNS1"), SensePanelTextboxItem)
            Dim txtDNS2 As SensePanelTextboxItem = CType(senseListCtrl.Item("txtDNS2"), SensePanelTextboxItem)
            If i.Equals(ItemStatus.Active) Then
                _tmpIP = txtIP.Text
                _tmpSubnet = txtSubnet.Text
                _tmpGateway = txtGateway.Text
                _tmpDNS1 = txtDNS1.Text
                _tmpDNS2 = txtDNS2.Text
            End If
            txtIP.Text = IIf(i.Equals(ItemStatus.Active), "DHCP", _tmpIP)
            txtSubnet.Text = IIf(i.Equals(ItemStatus.Active), "DHCP", _tmpSubnet)
            txtGateway.Text = IIf(i.Equals(ItemStatus.Active), "DHCP", _tmpGateway)
            txtDNS1.Text = IIf(i.Equals(ItemStatus.Active), "DHCP", _tmpDNS1)
            txtDNS2.Text = IIf(i.Equals(ItemStatus.Active), "DHCP", _tmpDNS2)
            txtIP.Enabled = IIf(i.Equals(ItemStatus.Active), False, True)
            txtSubnet.Enabled = IIf(i.Equals(ItemStatus.Active), False, True)
            txtGateway.Enabled = IIf(i.Equals(ItemStatus.Active), False, True)
            txtDNS1.Enabled = IIf(i.Equals(ItemStatus.Active), False, True)
            txtDNS2.Enabled = IIf(i.Equals(ItemStatus.Active), False, True)

        Catch ex As Exception
            myFunctions.writetoFile("OnCheckboxTextStatusChanged (" & Me.Name & ")", ex.Message, myVars.TraceLevel.Exception)
            SenseMessageBox.Show(ex.Message, myVars.pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the edit panel, copies its fields into myVars.writeReg and calls writeKey, with
    ''' pubProfilUpdate choosing between create and update. It then restores the soft keys and
    ''' rebuilds the list. Validation stops at the first failure, in this order: empty name, name
    ''' clash, then each address.
    ''' </summary>
    Private Sub OnUpdateButtonClick(ByVal Sender As Object)
        Try
            myFunctions.writetoFile(Me.Name & "(OnButtonClick)", "edit profil " & myVars.pubName & ", Index:" & myVars.pubIndex, myVars.TraceLevel.Debug)

            Dim txtName As SensePanelTextboxItem = CType(senseListCtrl.Item("txtName"), SensePanelTextboxItem)
            Dim txtIP As SensePanelTextboxItem = CType(senseListCtrl.Item("txtIP"), SensePanelTextboxItem)
            Dim txtSubnet As SensePanelTextboxItem = CType(senseListCtrl.Item("txtSubnet"), SensePanelTextboxItem)
            Dim txtGateway As SensePanelTextboxItem = CType(senseListCtrl.Item("txtGateway"), SensePanelTextboxItem)
            Dim txtDNS1 As SensePanelTextboxItem = CType(senseListCtrl.Item("txtDNS1"), SensePanelTextboxItem)
            Dim txtDNS2 As SensePanelTextboxItem = CType(senseListCtrl.Item("txtDNS2"), SensePanelTextboxItem)
            Dim cbDHCP As SensePanelCheckboxItem = CType(senseListCtrl.Item("cbDHCP"), SensePanelCheckboxItem)
            Dim cbAktiv As SensePanelCheckboxItem = CType(senseListCtrl.Item("cbAktiv"), SensePanelCheckboxItem)

            ' check Input
            If txtName.Text.Length < 1 Then
                myFunctions.writetoFile("OnButtonClick (" & Me.Name & ")", "empty profilname", myVars.TraceLevel.Warning)
                txtName.Textbox.BackColor = Color.Red
                txtName.Textbox.Focus()
                ' The message names the field: "txtName" with "txt" replaced by " (" and ")"
                ' appended gives " (Name)" after the check text.
                SenseMessageBox.Show(myVars.pubMsg_Lang_CheckInput & txtName.Name.Replace("txt", " (") & ")", myVars.pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                Exit Sub
            End If

            ' changes of profilename?
            myVars.pubChangeName = IIf(Not myVars.pubName = txtName.Text, True, False)

            ' The existence check runs for every new profile and for an edit that renames. An edit
            ' keeping its old name skips the check, so a profile can be saved over itself.
            If Not myVars.pubProfilUpdate OrElse (myVars.pubProfilUpdate And myVars.pubChangeName) Then
                ' check if profil exist
                If myFunctions.ifProfilExist(txtName.Text, False) Then
                    myFunctions.writetoFile("OnButtonClick (" & Me.Name & ")", "profil " & txtName.Text & " exist", myVars.TraceLevel.Warning)
                    SenseMessageBox.Show(myVars.pubMsg_Lang_Check_Profil_Exist, myVars.pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                    txtName.Textbox.BackColor = Color.Red
                    txtName.Textbox.Focus()
                    Exit Sub
                End If
            End If

            ' check IP
            If Not myFunctions.checkIP(txtIP) Then Exit Sub
            If Not myFunctions.checkIP(txtSubnet) Then Exit Sub
            If Not myFunctions.checkIP(txtGateway) Then Exit Sub
            If Not myFunctions.checkIP(txtDNS1) Then Exit Sub
            ' DNS2 is optional and is checked only when both DNS boxes hold text. IP, subnet,
            ' gateway and DNS1 are checked first, in that order, and any failure stops the save.
            If txtDNS1.Textbox.Text.Length > 0 AndAlso txtDNS2.Textbox.Text.Length > 0 Then
                If Not myFunctions.checkIP(txtDNS2) Then Exit Sub
            End If

            ' write reg
            myVars.writeReg.EnableDHCP = IIf(cbDHCP.Status = ItemStatus.Active, "1", "0")
            ' myProfilIndex is the index found when the panel opened. For a new profile it is
            ' whatever pubIndex holds at that moment.
            myVars.writeReg.myProfilName = txtName.Text
            myVars.writeReg.myProfilIndex = myVars.pubIndex
            myVars.writeReg.myAdapter = myVars.pubAdapterName
            myVars.writeReg.myIP = txtIP.Text
            myVars.writeReg.mySubnet = txtSubnet.Text
            myVars.writeReg.myGateway = txtGateway.Text
            myVars.writeReg.EnableWlan = IIf(cbAktiv.Status = ItemStatus.Active, "1", "0")
            myVars.writeReg.myDNS1 = txtDNS1.Text
            myVars.writeReg.myDNS2 = txtDNS2.Text
            ' isActive is set to "0" on every save from this panel.
            myVars.writeReg.isActive = "0"

            ' Both branches pass pubProfilUpdate as isUpdate and call writeKey(False). They differ
            ' only in the confirmation text, which a set pubDefErrFlg suppresses.
            If Not myVars.pubProfilUpdate Then
                myFunctions.writetoFile("OnButtonClick (" & Me.Name & ")", "update profil (" & txtName.Text & ")", myVars.TraceLevel.Debug)
                myVars.writeReg.isUpdate = myVars.pubProfilUpdate
                myVars.writeReg.writeKey(False)
                If Not myVars.pubDefErrFlg Then
                    SenseMessageBox.Show(myVars.pubMsg_Lang_Profilcreated & " (" & txtName.Text & ")", myVars.pubMsg_Lang_Info, SenseMessageBoxButtons.OK)
                End If
            Else
                myFunctions.writetoFile("OnButtonClick (" & Me.Name & ")", "new profil (" & txtName.Text & ")", myVars.TraceLevel.Debug)
                myVars.writeReg.isUpdate = myVars.pubProfilUpdate
                myVars.writeReg.writeKey(False)
                If Not myVars.pubDefErrFlg Then
                    SenseMessageBox.Show(myVars.pubMsg_Lang_Profil_success_edit & " (" & txtName.Text & ")", myVars.pubMsg_Lang_Info, SenseMessageBoxButtons.OK)
                End If
            End If

            Me.Refresh()
            ' Lowers _childLevel as if the panel had been hidden, so the soft keys return once it
            ' is back at -1.
            showMenuitems()
            writeList()
            ' Reset after a save. A refused check keeps it, and it becomes True again whenever an
            ' edit panel opens.
            myVars.pubProfilUpdate = False

        Catch ex As Exception
            myFunctions.writetoFile("OnButtonClick (" & Me.Name & ")", ex.Message, myVars.TraceLevel.Exception)
            SenseMessageBox.Show("OnButtonClick" & vbNewLine & ex.Message, myVars.pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Runs on each edit box's GotFocus. It turns on the form's input panel and passes the panel,
    ''' the list and _sipOffset to HandleSip.
    ''' </summary>
    Private Sub sip_EnabledChanged(ByVal sender As Object, ByVal e As EventArgs)
        sip.Enabled = True
        myFunctions.HandleSip(sip, senseListCtrl, _sipOffset)
    End Sub
#End Region

#Region "Object designers"
    ''' <summary>
    ''' Passed to every list item's ButtonAnimation and ProcessEntireButton, together with the next
    ''' field.
    ''' </summary>
    Private _buttonAnimation As Boolean = True
    Private _processEntireButton As Boolean = False
    ''' <summary>
    ''' Counter for divider names. It starts at -1, so the first divider gets the suffix 00.
    ''' </summary>
    Private _itmCounter As Integer = -1
    ''' <summary>
    ''' Names of active profiles, stored as "Name||" entries, built by the first pass of writeList
    ''' and set back to Nothing at its end.
    ''' </summary>
    Private _tmpAktiveProfil As String = ""
    Private _activeProfilcnt As Integer = 0
    ''' <summary>
    ''' Nesting depth of open list panels. A value of -1 means none is open and the soft keys are
    ''' active.
    ''' </summary>
    Private _childLevel As Integer = -1
    ''' <summary>
    ''' Offset handed to HandleSip whenever an edit box gets focus.
    ''' </summary>
    Private _sipOffset As Integer = 0

    ''' <summary>
    ''' Address texts saved when DHCP is ticked and written back when it is unticked. They stay as
    ''' form fields across panels.
    ''' </summary>
    Private _tmpIP As String = ""
    Private _tmpSubnet As String = ""
    Private _tmpGateway As String = ""
    Private _tmpDNS1 As String = ""
    Private _tmpDNS2 As String = ""
#End Region

    ''' <summary>
    ''' Applies the loaded language's captions to the menus and context-menu entries. showMenuitems
    ''' also sets the mnuExit and mnuMainmenu captions again, and the edit panel changes the mnuExit
    ''' caption to Back.
    ''' </summary>
    Private Sub setLanguaToLabel()
        myFunctions.writetoFile("setLanguaToLabel (" & Me.Name & ")", "call setLanguaToLabel", myVars.TraceLevel.Debug)

        mnuProfil.Text = myVars.pubMi_Lang_newProfil
        mnuActiveStatus.Text = myVars.pubMi_Lang_ActiveStatus
        mnuConfig.Text = myVars.pubMi_Lang_Config
        mnuExtra.Text = myVars.pubMi_Lang_Extra
        mnuImport.Text = myVars.pubMi_Lang_Import
        mnuExport.Text = myVars.pubMi_Lang_Export
        mnuCurrentSettings.Text = myVars.pubMi_Lang_CurrentSetting
        mnugetSettings.Text = myVars.pubMi_Lang_Save_CurrentSetting
        mnuAdapterInfo.Text = myVars.pubMi_Lang_Adapterinfo
        mnuLog.Text = myVars.pubMi_Lang_Log
        mnuAbout.Text = myVars.pubMi_Lang_About
        mnuMainmenu.Text = myVars.pubMi_Lang_Mainmenu
        mnuExit.Text = myVars.pubMi_Lang_Exit
        cmActive.Text = myVars.pubcm_Activ
        cmDelete.Text = myVars.pubcm_Delete
    End Sub

End Class

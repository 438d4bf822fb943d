' Builds and handles a touch-list form that creates a new wireless network profile or edits one
' stored in the registry. On load, writeList reads the shared pubName. When pubName is non-empty
' it opens that profile's subkey and prefills the fields from it; otherwise it shows defaults. The
' DHCP checkbox handler swaps the address fields between the text "DHCP" and values kept in the
' _tmp fields. The save button checks the name and addresses, copies every field into the shared
' writeReg object, writes it, rebuilds the main form's list and closes. Shared state (pubName,
' pubIndex, pubProfilUpdate, pubRegKey) links these steps with the rest of the program.
Imports StedySoft.SenseSDK
Imports StedySoft.SenseSDK.SIP
Imports StedySoft.SenseSDK.DrawingCE
Imports StedySoft.SenseSDK.DrawingCE.Resolution
Imports Microsoft.Win32

Public Class frmEdit
    ''' <summary>
    ''' Copied into the ProcessEntireButton and ButtonAnimation settings of both checkboxes when
    ''' writeList creates them.
    ''' </summary>
    Private _processEntireButton As Boolean = False
    Private _buttonAnimation As Boolean = True
    ''' <summary>
    ''' Starts at -1 and is raised before the divider is added, so the first divider is named
    ''' "DividerItem00", because ToString("0#") pads to two digits. The second increment, after the
    ''' checkboxes, only changes the number that any later divider would get.
    ''' </summary>
    Private _itmCounter As Integer = -1
    ''' <summary>
    ''' Hold the address texts captured when DHCP is checked, so unchecking can restore them. They
    ''' stay empty until the first check in this form, so unchecking before any check empties the
    ''' fields.
    ''' </summary>
    Private _tmpIP As String = ""
    Private _tmpSubnet As String = ""
    Private _tmpGateway As String = ""
    Private _tmpDNS1 As String = ""
    Private _tmpDNS2 As String = ""
    ''' <summary>
    ''' Passed to HandleSip each time the input panel's visibility changes.
    ''' </summary>
    Private _sipOffset As Integer = 0

    ''' <summary>
    ''' Returns the shared ScreenIsVGA flag.
    ''' </summary>
    Private Function _isVGA() As Boolean
        Return ScreenIsVGA
    End Function

    ''' <summary>
    ''' Resets the update flag and index before writeList runs. writeList reads pubName to choose
    ''' between edit and create mode and sets pubIndex again from the registry.
    ''' </summary>
    Private Sub frmEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mnuExit.Text = pubMi_Lang_Back

        pubProfilUpdate = False
        pubIndex = ""
        writetoFile(Me.Name, "frmEdit_Load (" & pubMi_Lang_Back & ")", TraceLevel.Debug)

        writeList()
    End Sub

    ''' <summary>
    ''' Clearing pubName makes the next writeList call treat the form as creating a new profile.
    ''' </summary>
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        writetoFile("miExit_Click (" & Me.Name & ")", "exit editform", TraceLevel.Debug)
        pubName = ""
        Me.Close()
    End Sub

    Private Sub OnCheckboxTextStatusChanged(ByVal Sender As Object, ByVal Status As ItemStatus)
        Try
            writetoFile("OnCheckboxTextStatusChanged (" & Me.Name & ")", "call function", TraceLevel.Debug)
            Dim sCheckStatus As ItemStatus = CType(Sender, SensePanelCheckboxItem).Status
            Dim txtIP As SensePanelTextboxItem = CType(senseListCtrl.Item("txtIP"), SensePanelTextboxItem)
            Dim txtSubnet As SensePanelTextboxItem = CType(senseListCtrl.Item("txtSubnet"), SensePanelTextboxItem)
            Dim txtGateway As SensePanelTextboxItem = CType(senseListCtrl.Item("txtGateway"), SensePanelTextboxItem)
            Dim txtDNS1 As SensePanelTextboxItem = CType(senseListCtrl.Item("txtDNS1"), SensePanelTextboxItem)
            Dim txtDNS2 As SensePanelTextboxItem = CType(senseListCtrl.Item("txtDNS2"), SensePanelTextboxItem)

            ' The values must be saved before the texts are overwritten with "DHCP" below, or the
            ' typed addresses would be lost.
            If sCheckStatus.Equals(ItemStatus.Checked) Then
                _tmpIP = txtIP.Text
                _tmpSubnet = txtSubnet.Text
                _tmpGateway = txtGateway.Text
                _tmpDNS1 = txtDNS1.Text
                _tmpDNS2 = txtDNS2.Text
            End If

            txtIP.Text = IIf(sCheckStatus.Equals(ItemStatus.Checked), "DHCP", _tmpIP)
            txtSubnet.Text = IIf(sCheckStatus.Equals(ItemStatus.Checked), "DHCP", _tmpSubnet)
            txtGateway.Text = IIf(sCheckStatus.Equals(ItemStatus.Checked), "DHCP", _tmpGateway)
            txtDNS1.Text = IIf(sCheckStatus.Equals(ItemStatus.Checked), "DHCP", _tmpDNS1)
            txtDNS2.Text = IIf(sCheckStatus.Equals(ItemStatus.Checked), "DHCP", _tmpDNS2)

            ' Fields stay locked while DHCP is on, so the placeholder text cannot be edited.
            txtIP.Enabled = IIf(sCheckStatus.Equals(ItemStatus.Checked), False, True)
            txtSubnet.Enabled = IIf(sCheckStatus.Equals(ItemStatus.Checked), False, True)
            txtGateway.Enabled = IIf(sCheckStatus.Equals(ItemStatus.Checked), False, True)
            txtDNS1.Enabled = IIf(sCheckStatus.Equals(ItemStatus.Checked), False, True)
            txtDNS2.Enabled = IIf(sCheckStatus.Equals(ItemStatus.Checked), False, True)
        Catch ex As Exception
            writetoFile("OnCheckboxTextStatusChanged (" & Me.Name & ")", ex.Message, TraceLevel.Warning)
            SenseAPIs.SenseMessageBox.Show(ex.Message, pubMsg_Lang_Error)
        End Try
    End Sub

    ''' <summary>
    ''' Each failed check marks or reports the problem and exits before anything is written, so
    ''' writeKey runs only after every check has passed.
    ''' </summary>
    Private Sub OnButtonClick(ByVal Sender As Object)
        Try
            Dim txtName As SensePanelTextboxItem = CType(senseListCtrl.Item("txtName"), SensePanelTextboxItem)
            Dim txtIP As SensePanelTextboxItem = CType(senseListCtrl.Item("txtIP"), SensePanelTextboxItem)
            Dim txtSubnet As SensePanelTextboxItem = CType(senseListCtrl.Item("txtSubnet"), SensePanelTextboxItem)
            Dim txtGateway As SensePanelTextboxItem = CType(senseListCtrl.Item("txtGateway"), SensePanelTextboxItem)
            Dim txtDNS1 As SensePanelTextboxItem = CType(senseListCtrl.Item("txtDNS1"), SensePanelTextboxItem)
            Dim txtDNS2 As SensePanelTextboxItem = CType(senseListCtrl.Item("txtDNS2"), SensePanelTextboxItem)
            Dim ctlcbDHCP As SensePanelCheckboxItem = CType(senseListCtrl.Item("cbDHCP"), SensePanelCheckboxItem)
            Dim ctlcbAktiv As SensePanelCheckboxItem = CType(senseListCtrl.Item("cbAktiv"), SensePanelCheckboxItem)

            If txtName.Text.Length < 1 Then
                writetoFile("OnButtonClick (" & Me.Name & ")", "empty profilname", TraceLevel.Warning)
                txtName.Textbox.BackColor = Color.Red
                txtName.Textbox.Focus()
                ' The Replace turns "txtName" into " (Name)", so the message ends with the field's
                ' short name in parentheses.
                SenseAPIs.SenseMessageBox.Show(pubMsg_Lang_CheckInput & txtName.Name.Replace("txt", " (") & ")", pubMsg_Lang_Error)
                Exit Sub
            End If

            ' The duplicate-name check runs for a new profile, or for an update where
            ' pubChangeName is set. An update that keeps its name skips this check.
            If Not pubProfilUpdate OrElse (pubProfilUpdate And pubChangeName) Then
                If ifProfilExist(txtName.Text, False) Then
                    writetoFile("OnButtonClick (" & Me.Name & ")", "profil " & txtName.Text & " exist", TraceLevel.Warning)
                    SenseAPIs.SenseMessageBox.Show(pubMsg_Lang_Check_Profil_Exist, pubMsg_Lang_Error)
                    txtName.Textbox.BackColor = Color.Red
                    txtName.Textbox.Focus()
                    Exit Sub
                End If
            End If

            ' checkIP reports its own failure, and each False result stops the save.
            If Not checkIP(txtIP) Then Exit Sub
            If Not checkIP(txtSubnet) Then Exit Sub
            If Not checkIP(txtGateway) Then Exit Sub
            If Not checkIP(txtDNS1) Then Exit Sub
            ' DNS2 is checked only when both DNS fields hold text, so an empty DNS2 passes.
            If txtDNS1.Textbox.Text.Length > 0 AndAlso txtDNS2.Textbox.Text.Length > 0 Then
                If Not checkIP(txtDNS2) Then Exit Sub
            End If

            ' Flags are stored as the strings "1" or "0", the same form writeList compares against
            ' when it reads EnableDHCP and EnableWlan back. isActive is always reset to "0" on
            ' save.
            writeReg.EnableDHCP = IIf(ctlcbDHCP.Status = ItemStatus.Checked, "1", "0")
            writeReg.myProfilName = txtName.Text
            writeReg.myProfilIndex = pubIndex
            writeReg.myAdapter = pubAdapterName
            writeReg.myIP = txtIP.Text
            writeReg.mySubnet = txtSubnet.Text
            writeReg.myGateway = txtGateway.Text
            writeReg.EnableWlan = IIf(ctlcbAktiv.Status = ItemStatus.Checked, "1", "0")
            writeReg.myDNS1 = txtDNS1.Text
            writeReg.myDNS2 = txtDNS2.Text
            writeReg.isActive = "0"

            writetoFile("OnButtonClick (" & Me.Name & ")", "update profil (" & txtName.Text & ")", TraceLevel.Debug)
            ' isUpdate carries this form's edit-or-create flag into writeKey.
            writeReg.isUpdate = pubProfilUpdate
            writeReg.writeKey(False)

            ' pubDefErrFlg is read after writeKey. The success message appears only when the flag
            ' is not set, but the form refreshes and closes either way.
            If Not pubDefErrFlg Then
                SenseAPIs.SenseMessageBox.Show(pubMsg_Lang_Profilcreated & " (" & txtName.Text & ")", pubMsg_Lang_Info)
            End If

            ' Rebuilds the main form's list so the saved profile appears there before this form
            ' closes.
            frmMain.Refresh()
            frmMain.writeList()
            Me.Close()
        Catch ex As Exception
            writetoFile("OnButtonClick (" & Me.Name & ")", ex.Message, TraceLevel.Exception)
            SenseAPIs.SenseMessageBox.Show("OnButtonClick" & vbNewLine & ex.Message, pubMsg_Lang_Error)
        Finally
            ' Runs on every exit, including the early Exit Sub after a failed check, so
            ' pubProfilUpdate is False after any save attempt.
            pubProfilUpdate = False
        End Try
    End Sub

    Private Sub sip_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Call the HandleSip method in our library, which
        ' will designate and implement the sip offset value
        ' based on our visibility status:
        HandleSip(sip, senseListCtrl, _sipOffset)
    End Sub

    ''' <summary>
    ''' Rebuilds the list from scratch: a header, one divider, six text fields, the DHCP and WLAN
    ''' checkboxes and the save button. In edit mode the fields are prefilled from the profile's
    ''' registry subkey.
    ''' </summary>
    Private Sub writeList()
        Try
            writetoFile(Me.Name, "edit profil " & pubName, TraceLevel.Debug)

            Dim lstDivTextTitle As String
            If pubName.Length > 0 Then
                lstDivTextTitle = pubMsg_Lang_Profil_edit & " (" & pubName & ")"
                senseHeaderCtrl.Text = pubMsg_Lang_Profil_edit
            Else
                lstDivTextTitle = pubMsg_Lang_Profilcreate
                senseHeaderCtrl.Text = pubMsg_Lang_Profilcreate
            End If

            ' Clearing first keeps a repeated call from adding the items twice. The four settings
            ' that follow tune the list's touch scrolling.
            senseListCtrl.Clear()
            senseListCtrl.MinimumMovement = 15
            senseListCtrl.ThreadSleep = 100
            senseListCtrl.Velocity = 0.9F
            senseListCtrl.Springback = 0.35F

            senseListCtrl.BeginUpdate()
            _itmCounter += 1

            pubIndex = getRegkeyIndex(pubName)
            writetoFile(Me.Name, "edit profil " & pubName & ", Index:" & pubIndex, TraceLevel.Debug)
            ' With no index the list stays empty after Clear, and the Finally block still ends the
            ' update.
            If pubIndex.Length = 0 Then
                Exit Sub
            End If

            If pubName.Length > 0 Then
                ' Opened writable and kept in the shared pubRegKey. Only edit mode opens it, and
                ' every GetValue below is guarded by pubName.Length > 0, so create mode never
                ' reads it.
                pubRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Teltatec\Wlan Profiles\Profile\" & pubIndex, True)
            End If

            'Hiermit wird ein neues Eingabefeld angelegt
            senseListCtrl.AddItem(New SensePanelDividerItem("DividerItem" & _itmCounter.ToString("0#"), lstDivTextTitle))

            Dim txt As SensePanelTextboxItem
            'Schleife um mehrere Eingabefelder zu erzeugen
            For ii As Integer = 1 To 6
                txt = New SensePanelTextboxItem
                ' Every branch below replaces this width of 25 with 35.
                txt.LabelWidth = 25
                txt.LayoutSytle = SenseTexboxLayoutStyle.OneLine
                ' The loop index picks the field being built: 1 name, 2 IP, 3 subnet, 4 gateway, 5
                ' DNS1, 6 DNS2.
                If ii.Equals(1) Then
                    txt.LabelText = pubMsg_Lang_ProfilName
                    txt.Name = "txtName"
                    txt.ShowSeparator = True
                    txt.Text = ""
                    txt.LabelWidth = 35
                    If pubName.Length > 0 Then
                        txt.Text = CStr(pubRegKey.GetValue("Name"))
                    Else
                        txt.Textbox.Focus()
                    End If
                    writetoFile(Me.Name, "ProfilName " & txt.LabelText, TraceLevel.Debug)
                End If
                If ii.Equals(2) Then
                    txt.LabelText = pubMsg_Lang_IP
                    txt.Name = "txtIP"
                    txt.ShowSeparator = True
                    txt.Text = ""
                    txt.LabelWidth = 35
                    txt.MaxLength = 15
                    If pubName.Length > 0 Then
                        txt.Text = CStr(pubRegKey.GetValue("IP"))
                        txt.Textbox.Focus()
                        ' In edit mode the address fields start disabled when the stored
                        ' EnableDHCP is "1", the same state the DHCP checkbox handler produces.
                        If pubRegKey.GetValue("EnableDHCP") = "1" Then
                            txt.Enabled = False
                        End If
                    End If
                    writetoFile(Me.Name, "IP " & txt.LabelText, TraceLevel.Debug)
                End If
                If ii.Equals(3) Then
                    txt.LabelText = pubMsg_Lang_Subnet
                    txt.Name = "txtSubnet"
                    txt.ShowSeparator = True
                    ' A new profile starts with this subnet mask; edit mode replaces it with the
                    ' stored value.
                    txt.Text = "255.255.255.0"
                    txt.LabelWidth = 35
                    txt.MaxLength = 15
                    If pubName.Length > 0 Then
                        txt.Text = CStr(pubRegKey.GetValue("Subnetmask"))
                        If pubRegKey.GetValue("EnableDHCP") = "1" Then
                            txt.Enabled = False
                        End If
                    End If
                    writetoFile(Me.Name, "Subnet " & txt.LabelText, TraceLevel.Debug)
                End If
                If ii.Equals(4) Then
                    txt.LabelText = pubMsg_Lang_Gateway
                    txt.Name = "txtGateway"
                    txt.ShowSeparator = True
                    txt.Text = ""
                    txt.LabelWidth = 35
                    txt.MaxLength = 15
                    If pubName.Length > 0 Then
                        txt.Text = CStr(pubRegKey.GetValue("DefaultGateway"))
                        If pubRegKey.GetValue("EnableDHCP") = "1" Then
                            txt.Enabled = False
                        End If
                    End If
                    writetoFile(Me.Name, "Gateway " & txt.LabelText, TraceLevel.Debug)
                End If
                If ii.Equals(5) Then
                    txt.LabelText = pubMsg_Lang_DNS1
                    txt.Name = "txtDNS1"
                    txt.ShowSeparator = True
                    txt.Text = ""
                    txt.LabelWidth = 35
                    txt.MaxLength = 15
                    If pubName.Length > 0 Then
                        txt.Text = CStr(pubRegKey.GetValue("DNS1"))
                        If pubRegKey.GetValue("EnableDHCP") = "1" Then
                            txt.Enabled = False
                        End If
                    End If
                    writetoFile(Me.Name, "DNS1 " & txt.LabelText, TraceLevel.Debug)
                End If
                If ii.Equals(6) Then
                    txt.LabelText = pubMsg_Lang_DNS2
                    txt.Name = "txtDNS2"
                    txt.ShowSeparator = True
                    txt.Text = ""
                    txt.LabelWidth = 35
                    txt.MaxLength = 15
                    If pubName.Length > 0 Then
                        txt.Text = CStr(pubRegKey.GetValue("DNS2"))
                        If pubRegKey.GetValue("EnableDHCP") = "1" Then
                            txt.Enabled = False
                        End If
                    End If
                    writetoFile(Me.Name, "DNS2 " & txt.LabelText, TraceLevel.Debug)
                End If

                senseListCtrl.AddItem(txt)
            Next

            Dim cb As New SensePanelCheckboxItem("cbDHCP")
            cb.ButtonAnimation = _buttonAnimation
            cb.ProcessEntireButton = _processEntireButton
            cb.PrimaryText = pubMsg_Lang_DHCP
            cb.Status = ItemStatus.Unchecked
            ' Gives 37 + 4 = 41 pixels on VGA screens and 19 + 2 = 21 otherwise.
            cb.Height = IIf(ScreenIsVGA, 37, 19) + IIf(ScreenIsVGA, 4, 2)
            If pubName.Length > 0 AndAlso pubRegKey.GetValue("EnableDHCP") = "1" Then
                cb.Status = ItemStatus.Checked
            End If
            ' Attached after Status is set from the registry, so the initial state does not run
            ' the handler or fill the _tmp fields.
            AddHandler cb.OnStatusChanged, AddressOf OnCheckboxTextStatusChanged
            senseListCtrl.AddItem(cb)

            Dim cb1 As New SensePanelCheckboxItem("cbAktiv")
            cb1.ButtonAnimation = _buttonAnimation
            cb1.ProcessEntireButton = _processEntireButton
            cb1.PrimaryText = pubMsg_Lang_WlanActive
            cb1.Status = ItemStatus.Unchecked
            If pubName.Length > 0 AndAlso pubRegKey.GetValue("EnableWlan") = "1" Then
                cb1.Status = ItemStatus.Checked
            End If
            ' When pubTempPath is missing, the WLAN checkbox is forced off and disabled, so a
            ' profile saved from this form then stores EnableWlan "0".
            If Not checkDirectory(pubTempPath) Then
                SenseAPIs.SenseMessageBox.Show(pubMsg_Lang_TempPath_not_Exist, pubMsg_Lang_Error)
                cb1.Enabled = False
                cb1.Status = ItemStatus.Unchecked
            End If
            cb1.Height = IIf(ScreenIsVGA, 37, 19) + IIf(ScreenIsVGA, 4, 2)
            senseListCtrl.AddItem(cb1)

            _itmCounter += 1

            'Hinzufügen eines Buttons der bei Antippen die Liste aktualisiert
            Dim btn As New SensePanelButtonItem("ButtonItem")
            btn.Text = pubbtn_Save

            ' Saving happens only through this button's handler.
            AddHandler btn.OnClick, AddressOf OnButtonClick

            senseListCtrl.AddItem(btn)

            ' Automatically display the SIP when our app loads:
            StedySoft.SenseSDK.SIP.Enable(senseListCtrl.Handle)

            ' Listen for SIP visibility changes so we can adjust our scrollable region
            AddHandler sip.EnabledChanged, AddressOf sip_EnabledChanged
            senseListCtrl.EndUpdate()
        Catch ex As Exception
            writetoFile("writeList (" & Me.Name & ")", ex.Message, TraceLevel.Warning)
            SenseAPIs.SenseMessageBox.Show("writeList" & vbNewLine & ex.Message, pubMsg_Lang_Error)
        Finally
            ' Ends the update begun above on every path, including the early exit when no index is
            ' found and after an exception.
            senseListCtrl.EndUpdate()
        End Try
    End Sub

End Class

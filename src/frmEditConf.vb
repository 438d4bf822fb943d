' Edits the program's settings in a scrolling SenseSDK list with a backup file, a temp folder, the
' GUI language, a collapsible log-settings group and a save button. Load fills the list. The
' log-settings children are built only when that group is first expanded, and the save handler
' later reads them back by their position. Saving checks and tidies the inputs, writes each
' setting through EditConfig, then reloads the main form and closes. The show and hide handlers
' share one nesting counter, which decides when the Back menu is usable.
Imports StedySoft.SenseSDK
Imports StedySoft.SenseSDK.DrawingCE

Public Class frmEditConf
    ''' <summary>
    ''' Starts at -1, so the first divider built by writeList gets the number 0, formatted as "00".
    ''' </summary>
    Private _itmCounter As Integer = -1
    Private _buttonAnimation As Boolean = True
    ''' <summary>
    ''' The values in the two fields above are copied onto the more item and the numeric item when
    ''' they are created.
    ''' </summary>
    Private _processEntireButton As Boolean = False
    Private _sipOffset As Integer = 0

    ''' <summary>
    ''' Only asks SenseSDK's Resolution helper whether the screen is VGA, with no state of its own.
    ''' </summary>
    Private Function _isVGA() As Boolean
        Return StedySoft.SenseSDK.DrawingCE.Resolution.ScreenIsVGA
    End Function

    Private Sub frmEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        writetoFile(Me.Name, "frmEdit_Load", TraceLevel.Debug)
        ' The Back menu text is set here and restored by OnHideItemChildren, after
        ' OnShowItemChildren has blanked it.
        With mnuExit
            .Text = pubMi_Lang_Back
        End With
        writeList()
    End Sub

    ''' <summary>
    ''' Rebuilds the whole list from the current public settings. Items are registered by Name,
    ''' which is how OnButtonClick finds them again.
    ''' </summary>
    Private Sub writeList()
        Dim iCount As Integer = 0
        Dim mylogbutton As SensePanelButtonItem
        Dim mylanguacombo As SensePanelComboItem
        Dim mylogmoreitem As SensePanelMoreItem
        Dim mybackupfile As SensePanelTextboxItem
        Dim mytemppath As SensePanelTextboxItem

        Try
            pubFormname = Me.Name
            ' Start writing content
            senseListCtrl.Clear()
            ' These three handlers drive the lazy creation of the log children and the Back-menu
            ' locking while a child list is open.
            AddHandler senseListCtrl.OnBeforeShowItemChildren, AddressOf OnBeforeShowItemChildren
            AddHandler senseListCtrl.OnShowItemChildren, AddressOf OnShowItemChildren
            AddHandler senseListCtrl.OnHideItemChildren, AddressOf OnHideItemChildren
            senseListCtrl.MinimumMovement = 15
            senseListCtrl.ThreadSleep = 100
            senseListCtrl.Velocity = 0.9
            senseListCtrl.Springback = 0.35

            ' BeginUpdate holds back redrawing until EndUpdate. The Finally block calls EndUpdate
            ' too, so the list is released even after an exception.
            senseListCtrl.BeginUpdate()
            _itmCounter += 1
            ' With the counter at 0 this gives "DividerItem00". The log divider below reuses the
            ' same counter value.
            senseListCtrl.AddItem(New SensePanelDividerItem("DividerItem" & _itmCounter.ToString("0#"), pubMi_Lang_Config))
            writetoFile(Me.Name, "writeList", TraceLevel.Debug)
            ' The loop body runs exactly once with i = 1, so the combo is named "LanguaItem01" and
            ' the button "ButtonItem01".
            For i As Integer = 1 To 1
                mybackupfile = New SensePanelTextboxItem
                With mybackupfile
                    .LabelWidth = 25
                    .LayoutSytle = SenseTexboxLayoutStyle.Horizontal
                    .LabelText = pubMsg_Lang_BackupFile
                    .Name = "txtBackupfile"
                    ' The layout style is assigned twice, and the later Vertical value is the one
                    ' left in effect.
                    .LayoutSytle = SenseTexboxLayoutStyle.Vertical
                    .ShowSeparator = True
                    .Text = pubBackupfile
                End With
                mytemppath = New SensePanelTextboxItem
                With mytemppath
                    .LabelWidth = 25
                    .LayoutSytle = SenseTexboxLayoutStyle.Horizontal
                    .LabelText = pubMsg_Lang_TempPath
                    .Name = "txtTempPath"
                    .LayoutSytle = SenseTexboxLayoutStyle.Vertical
                    .ShowSeparator = True
                    ' The temp path can't be typed in. It only changes through the folder dialog
                    ' opened by getFolder when the box gains focus.
                    .Textbox.ReadOnly = True
                    .Text = pubTempPath
                End With
                mylanguacombo = New SensePanelComboItem("LanguaItem" & i.ToString("0#"))
                ' Each row of the first table in pubAvailLangua becomes one choice, with LangValue
                ' as the item's first argument and LangName as its second.
                For iCount = 0 To pubAvailLangua.Tables(0).Rows.Count - 1
                    mylanguacombo.Items.Add(New SensePanelComboItem.Item(CType(pubAvailLangua.Tables(0).Rows(iCount)("LangValue"), String), pubAvailLangua.Tables(0).Rows(iCount)("LangName")))
                Next
                With mylanguacombo
                    .LabelText = pubMi_Lang_Langua
                    .Name = "availLangua"
                    ' Preselects the current GUI language. OnButtonClick reads SelectedValue back
                    ' from this combo.
                    .SelectedValue = pubGUILangua
                End With

                ' The children of this item aren't created here. OnBeforeShowItemChildren adds
                ' them the first time it is expanded.
                mylogmoreitem = New SensePanelMoreItem("MoreItem")
                With mylogmoreitem
                    .ButtonAnimation = _buttonAnimation
                    .ProcessEntireButton = _processEntireButton
                    .Name = "MoreItem"
                    .PrimaryText = pubMsg_Lang_PrimaryLogText
                    .SecondaryText = pubMsg_Lang_SecondaryLogText
                End With

                mylogbutton = New SensePanelButtonItem("ButtonItem" & i.ToString("0#"))
                With mylogbutton
                    .Text = pubbtn_Save
                End With

                ' Add Handlers
                AddHandler mytemppath.Textbox.GotFocus, AddressOf getFolder
                AddHandler mylogbutton.OnClick, AddressOf OnButtonClick

                ' Add Items to senselist
                senseListCtrl.AddItem(mybackupfile)
                senseListCtrl.AddItem(mytemppath)
                senseListCtrl.AddItem(mylanguacombo)
                senseListCtrl.AddItem(New SensePanelDividerItem("LogSettingItem" & _itmCounter.ToString("0#"), pubMsg_Lang_LogConfig))
                senseListCtrl.AddItem(mylogmoreitem)
                senseListCtrl.AddItem(mylogbutton)
            Next
            ' Enable Flickering control
            StedySoft.SenseSDK.SIP.Enable(senseListCtrl.Handle)
            AddHandler sip.EnabledChanged, AddressOf sip_EnabledChanged
            senseListCtrl.EndUpdate()

        Catch ex As Exception
            writetoFile("writeList (" & Me.Name & ")", ex.Message, TraceLevel.Exception)
            SenseAPIs.SenseMessageBox.Show("writeList" & ex.Message, pubMsg_Lang_Error)
        Finally
            senseListCtrl.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' The GotFocus handler is detached while openfile runs. Otherwise focus coming back to the
    ''' textbox after the dialog would open it again in a loop.
    ''' </summary>
    Private Sub getFolder(ByVal Sender As Object, ByVal a As EventArgs)

        Dim mytemppath As TextBox

        Try
            mytemppath = CType(Sender, TextBox)
            RemoveHandler mytemppath.GotFocus, AddressOf getFolder
            ' openfile is passed the current path, and its result replaces the textbox text.
            mytemppath.Text = openfile(mytemppath.Text)
            AddHandler mytemppath.GotFocus, AddressOf getFolder
            ' to force form layout
            senseListCtrl.Focus()

        Catch ex As Exception
            writetoFile("getFolder (" & Me.Name & ")", ex.Message, TraceLevel.Exception)
            SenseAPIs.SenseMessageBox.Show("getFolder" & ex.Message, pubMsg_Lang_Error)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        writetoFile(Me.Name, "mnuExit_Click", TraceLevel.Debug)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Saving runs in a fixed order: backup file, temp path, log settings if the group was
    ''' expanded, then language. If EditConfig returns False for either path, the method exits
    ''' before the main form is reloaded and the form stays open.
    ''' </summary>
    Private Sub OnButtonClick(ByVal Sender As Object)
        Dim mylanguacombo As SensePanelComboItem
        Dim mybackupfile As SensePanelTextboxItem
        Dim mylogcombo2 As SensePanelComboItem
        Dim mylogmoreitem As SensePanelMoreItem
        Dim mytemppath As SensePanelTextboxItem
        Dim mylogcombo4 As SensePanelComboItem
        Dim mylognumeric As SensePanelNumericItem
        Dim mylogfilesize As SensePanelTextboxItem

        Try
            mybackupfile = CType(senseListCtrl("txtBackupfile"), SensePanelTextboxItem)
            mytemppath = CType(senseListCtrl("txtTempPath"), SensePanelTextboxItem)
            mylanguacombo = CType(senseListCtrl("availLangua"), SensePanelComboItem)
            mylogcombo2 = CType(senseListCtrl("LogLevel"), SensePanelComboItem)
            mylogmoreitem = CType(senseListCtrl("MoreItem"), SensePanelMoreItem)
            ' populate variables
            If mybackupfile.Text.Length < 1 Then
                mybackupfile.Textbox.BackColor = System.Drawing.Color.Red
                mybackupfile.Textbox.Focus()
                ' "txtBackupfile".Replace("txt", " (") plus ")" gives " (Backupfile)" after the
                ' check-input message.
                SenseAPIs.SenseMessageBox.Show(pubMsg_Lang_CheckInput & mybackupfile.Name.Replace("txt", " (") & ")", pubMsg_Lang_Error)
                writetoFile(Me.Name, pubMsg_Lang_CheckInput & mybackupfile.Name.Replace("txt", " (") & ")", TraceLevel.Warning)
                Exit Sub
            Else
                ' check if .xml is at and of file
                If mybackupfile.Text.Length < 4 OrElse mybackupfile.Text.Substring(mybackupfile.Text.Length - 4, 4) <> ".xml" Then
                    mybackupfile.Text = mybackupfile.Text & ".xml"
                End If
            End If
            If mytemppath.Text.Length < 1 Then
                mytemppath.Textbox.BackColor = System.Drawing.Color.Red
                mytemppath.Textbox.Focus()
                SenseAPIs.SenseMessageBox.Show(pubMsg_Lang_CheckInput & mytemppath.Name.Replace("txt", " (") & ")", pubMsg_Lang_Error)
                writetoFile(Me.Name, pubMsg_Lang_CheckInput & mytemppath.Name.Replace("txt", " (") & ")", TraceLevel.Warning)
                Exit Sub
            Else
                ' check if \ is at end of path
                If mytemppath.Text.LastIndexOf("\") < mytemppath.Text.Length - 1 Then
                    mytemppath.Text = mytemppath.Text & "\"
                End If
            End If
            Try
                If EditConfig(mybackupfile.Textbox.Text, "Backupfile", False) Then
                    pubBackupfile = mybackupfile.Textbox.Text
                Else
                    Exit Sub
                End If

                If EditConfig(mytemppath.Textbox.Text, "TempPath", False) Then
                    pubTempPath = mytemppath.Textbox.Text
                Else
                    Exit Sub
                End If

                ' The children only exist if the log group was expanded during this visit.
                ' Otherwise the stored log settings are left untouched.
                If mylogmoreitem.Children.Count > 0 Then
                    ' Index 0 is the divider, so indexes 1 to 3 match the combo, numeric item and
                    ' textbox in the order OnBeforeShowItemChildren adds them.
                    mylogcombo4 = CType(mylogmoreitem.Children(1), SensePanelComboItem)
                    mylognumeric = CType(mylogmoreitem.Children(2), SensePanelNumericItem)
                    mylogfilesize = CType(mylogmoreitem.Children(3), SensePanelTextboxItem)
                    EditConfig(mylogcombo4.SelectedValue, "LogLevel", False)
                    EditConfig(mylognumeric.Value, "MaxLogfiles", False)
                    ' The text is converted to a number for the comparison. A value like "500000"
                    ' is raised to 1000000 after the message, and a non-numeric text throws into
                    ' the inner Catch.
                    If mylogfilesize.Text < 1000000 Then
                        SenseAPIs.SenseMessageBox.Show(pubMsg_Lang_CheckInput & mylogfilesize.Name.Replace("txt", " (") & ")", pubMsg_Lang_Error)
                        mylogfilesize.Text = 1000000
                    End If
                    EditConfig(mylogfilesize.Text, "LogFileSize", False)
                End If
                ' The "AvailableLangua" table is dropped only if it is present.
                If pubAvailLangua.Tables("AvailableLangua") IsNot Nothing Then
                    pubAvailLangua.Tables.Remove("AvailableLangua")
                End If
                ' A True return flags both a full re-initialisation and a reload of the language
                ' strings.
                If EditConfig(mylanguacombo.SelectedValue, "GUILangua", True) Then
                    pubInitNew = True
                    pubReadLangua = True
                End If

            Catch ex As Exception
                writetoFile(Me.Name, ex.Message, TraceLevel.Exception)
                SenseAPIs.SenseMessageBox.Show(ex.Message, pubMsg_Lang_Error)
            End Try
            ' The main form is reloaded from the freshly read settings before this form closes.
            frmMain.Refresh()
            pubInitNew = True
            initVars()
            frmMain.LoadContent()
            frmMain.writeList()
            Me.Close()
        Catch ex As Exception
            writetoFile("OnButtonClick (" & Me.Name & ")", ex.Message, TraceLevel.Exception)
            SenseAPIs.SenseMessageBox.Show("OnButtonClick" & vbNewLine & ex.Message, pubMsg_Lang_Error)
        Finally
            ' Runs on every exit path, including the early Exit Sub branches.
            pubDefErrFlg = False
        End Try
    End Sub

    Private Sub OnBeforeShowItemChildren(ByVal Sender As StedySoft.SenseSDK.SenseListControl.ISenseListItem, ByRef Cancel As Boolean)
        Dim itm As SensePanelMoreItem = CType(Sender, SensePanelMoreItem)
        ' Are children already added for this more item?
        If itm.Children.Count <> 0 Then Exit Sub
        ' Add children to more item
        Select Case itm.Name
            Case "MoreItem"
                itm.Children.Add(New SensePanelDividerItem("MoreItemDividerItem", pubMi_Lang_Config))
                Dim mylogcombo1 As SensePanelComboItem = New SensePanelComboItem("LogLevelItem")
                ' The three levels are stored as LOGLEVEL values, and the combo preselects the
                ' current pubLogLevel.
                mylogcombo1.Items.Add(New SensePanelComboItem.Item(pubMsg_Lang_TRC, LOGLEVEL.TRC))
                mylogcombo1.Items.Add(New SensePanelComboItem.Item(pubMsg_Lang_WRN, LOGLEVEL.WRN))
                mylogcombo1.Items.Add(New SensePanelComboItem.Item(pubMsg_Lang_ERR, LOGLEVEL.ERR))
                With mylogcombo1
                    .LabelText = pubMsg_Lang_LogLevel
                    .Name = "LogLevel"
                    .SelectedValue = pubLogLevel
                End With
                Dim mylognumeric As SensePanelNumericItem = New SensePanelNumericItem("NumericItem01")
                With mylognumeric
                    .ButtonAnimation = _buttonAnimation
                    .PrimaryText = pubMsg_Lang_PrimaryLogDays
                    .SecondaryText = pubMsg_Lang_SecondaryLogDays
                    ' The days value starts at the stored MaxLogfiles setting. It can go up to 30.
                    .Value = pubMaxLogfiles
                    .Maximum = 30
                End With
                Dim mylogfilesize As SensePanelTextboxItem = New SensePanelTextboxItem("TextBoxItem01")
                With mylogfilesize
                    .LabelWidth = 25
                    .LayoutSytle = SenseTexboxLayoutStyle.Horizontal
                    .LabelText = pubMsg_Lang_LogfileSize
                    .Name = "txtLogFileSize"
                    .LayoutSytle = SenseTexboxLayoutStyle.Vertical
                    .ShowSeparator = True
                    .Text = pubLogFileSize
                    ' Seven characters allow values up to 9999999. OnButtonClick raises anything
                    ' below 1000000.
                    .MaxLength = 7
                    .SelectionStart = 1000000
                End With
                ' add elements
                itm.Children.Add(mylogcombo1)
                itm.Children.Add(mylognumeric)
                itm.Children.Add(mylogfilesize)


        End Select
    End Sub

    ''' <summary>
    ''' It is -1 while no child list is open and goes up by one for each level shown. Only the
    ''' return to -1 re-enables Back.
    ''' </summary>
    Private _childLevel As Integer = -1

    Private Sub OnShowItemChildren(ByVal Sender As StedySoft.SenseSDK.SenseListControl.ISenseListItem)
        _childLevel += 1
        ' Back is disabled and blanked while children are visible, so only the list's own
        ' navigation can leave the child level.
        mnuExit.Enabled = False
        mnuExit.Text = ""
    End Sub

    Private Sub OnHideItemChildren(ByVal Sender As StedySoft.SenseSDK.SenseListControl.ISenseListItem)
        _childLevel -= 1

        If _childLevel.Equals(-1) Then
            mnuExit.Enabled = True
            mnuExit.Text = pubMi_Lang_Back
        End If
    End Sub

    Private Sub sip_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Passes the SIP, the list control and the _sipOffset field to HandleSip, which handles
        ' the layout change.
        HandleSip(sip, senseListCtrl, _sipOffset)
    End Sub

End Class

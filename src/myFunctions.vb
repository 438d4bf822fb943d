' Keeps named network profiles as numbered subkeys under a per-user registry root and moves them
' between that store, the wireless adapter's TcpIp registry key, an XML backup file and the
' Config.xml settings file. getConfig and getAdapterinfo fill the shared settings that the other
' routines read, such as the temp path, log limits and adapter key path. checkRegistry and
' getFreeIndex supply empty numbered slots, and setRegValue.writeKey fills one slot from its
' property values. SetActive copies one profile onto the adapter and can switch the radio on
' through an embedded helper program that onOffWifi extracts and runs. Most routines open keys
' into the shared pubRegKey and pubSubRegKey handles, so a call into another routine can replace a
' handle the caller still holds, and callers reopen keys after such calls.
Imports System.Windows.Forms
Imports StedySoft.SenseSDK
Imports StedySoft.SenseSDK.DrawingCE
Imports StedySoft.SenseSDK.DrawingCE.SenseAPIs
Imports Microsoft.WindowsCE.Forms
Imports System.IO
Imports System.Xml
Imports OpenNETCF.WindowsCE
Imports System.Text
Imports Microsoft.Win32
Imports System.Reflection
Imports System.Text.RegularExpressions


Module myFunctions

    ''' <summary>
    ''' Subkey names of the profile root from the latest scan by getRegkeyIndex or getFreeIndex;
    ''' each scan overwrites it.
    ''' </summary>
    Private SubKeyNames() As String
    ''' <summary>
    ''' Number of retries deleteRegKey has made after a failure; a successful pass or the final
    ''' give-up sets it back to 0, so the next delete starts again with all its attempts.
    ''' </summary>
    Private _delCounter As Int32 = 0
    ''' <summary>
    ''' Result buffer shared by getRegkeyIndex and getFreeIndex; each resets it before scanning, so
    ''' a value from an earlier call doesn't carry into the next result.
    ''' </summary>
    Private myIndex As String = ""

    ''' <summary>
    ''' Makes the named profile the only active one and applies its addresses to the adapter. The
    ''' order matters: every isActive flag is cleared first, then the chosen profile is marked, its
    ''' values go to the adapter key, and only after that is the radio switched on if it is off and
    ''' the profile asks for it.
    ''' </summary>
    Sub SetActive(ByVal Profil As String)

        Dim isDhcp As Int32
        Dim DNS(1) As String
        Dim ip As String = ""
        Dim subnet As String = ""
        Dim gateway As String = ""

        isDhcp = 0

        '-----------------------------------------------------------------------
        ' Will add the new values to the registry
        '-----------------------------------------------------------------------
        Try
            'get profile regkey
            pubRegKey = Registry.CurrentUser.OpenSubKey("Software\Teltatec\Wlan Profiles\Profile")
            If pubRegKey Is Nothing Then
                SenseMessageBox.Show(pubMsg_Lang_Error_RegKey & "(Software\Teltatec\Wlan Profiles\Profile)", pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                Exit Sub
            End If

            ' Walks the profile subkeys by position and re-reads GetSubKeyNames on each pass; only
            ' values change in this loop, not subkeys, so the positions stay the same while it
            ' runs.
            For i As Int32 = 0 To pubRegKey.SubKeyCount - 1
                pubSubRegKey = Registry.CurrentUser.OpenSubKey("Software\Teltatec\Wlan Profiles\Profile\" & pubRegKey.GetSubKeyNames()(i).ToString(), True)
                If pubSubRegKey Is Nothing Then
                    SenseMessageBox.Show(pubMsg_Lang_Error_RegKey & "(" & pubRegKey.GetSubKeyNames()(i).ToString() & ")", pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                    Exit Sub
                End If
                'Check if key is active, if true set regvalue to 0
                If Not pubSubRegKey.GetValue("isActive") Is Nothing Then
                    ' The DWord comes back as a number, and this late-bound comparison matches a
                    ' stored 1 against "1".
                    If pubSubRegKey.GetValue("isActive") = "1" Then
                        pubSubRegKey.SetValue("isActive", "0", RegistryValueKind.DWord)
                    End If
                End If

            Next i

            'get new regkey
            pubIndex = getRegkeyIndex(Profil)
            ' getRegkeyIndex has just reopened pubRegKey on the profile root, which is why the
            ' chosen profile's key is opened afresh here.
            pubRegKey = Registry.CurrentUser.OpenSubKey("Software\Teltatec\Wlan Profiles\Profile\" & pubIndex, True)
            'check regkey for ip-settings
            If pubRegKey Is Nothing Then
                SenseMessageBox.Show(pubMsg_Lang_Error_RegKey & vbCrLf & " (" & Profil & ")", pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                Exit Sub
            End If

            pubRegKey.SetValue("isActive", "1", RegistryValueKind.DWord)

            ' EnableDHCP 0 means static addresses. Any other value leaves ip, subnet and gateway
            ' as "" and both DNS entries empty.
            isDhcp = pubRegKey.GetValue("EnableDHCP")

            ' A missing EnableDHCP value converts to 0 in the assignment above, so a profile
            ' without it is handled as static.
            If isDhcp = 0 Then
                ' A value stored as "DHCP" becomes "". A missing value stays Nothing, because
                ' Nothing = "DHCP" is False, and the Nothing check further down then reports the
                ' profile as broken.
                ip = IIf(pubRegKey.GetValue("IP") = "DHCP", "", pubRegKey.GetValue("IP"))
                subnet = IIf(pubRegKey.GetValue("Subnetmask") = "DHCP", "", pubRegKey.GetValue("Subnetmask"))
                gateway = IIf(pubRegKey.GetValue("DefaultGateway") = "DHCP", "", pubRegKey.GetValue("DefaultGateway"))
                DNS(0) = IIf(pubRegKey.GetValue("DNS1") = "DHCP", "", pubRegKey.GetValue("DNS1"))
                DNS(1) = IIf(pubRegKey.GetValue("DNS2") = "DHCP", "", pubRegKey.GetValue("DNS2"))
            Else
                DNS(0) = ""
                DNS(1) = ""
            End If

            closeRegkey(pubSubRegKey)
            closeRegkey(pubRegKey)

            ' Only a value missing from the profile key ends up Nothing here. An empty string is
            ' accepted and written to the adapter as empty.
            If ip Is Nothing OrElse subnet Is Nothing OrElse gateway Is Nothing OrElse DNS(0) Is Nothing OrElse DNS(1) Is Nothing Then
                SenseMessageBox.Show(pubMsg_Lang_Error_RegKey & vbCrLf & " (" & Profil & ")", pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                Exit Sub
            End If
            'set regkey for active adapter

            pubRegKey = Registry.LocalMachine.OpenSubKey(pubAdapterSettings, True)

            ' pubAdapterSettings is the TcpIp path that getAdapterinfo builds, so that must have
            ' run first. DNS is written as a two-entry multi-string, the form that getRegValues
            ' later splits into DNS1 and DNS2.
            pubRegKey.SetValue("DefaultGateway", gateway)
            pubRegKey.SetValue("DNS", DNS, RegistryValueKind.MultiString)
            pubRegKey.SetValue("IPAddress", ip)
            pubRegKey.SetValue("Subnetmask", subnet)
            pubRegKey.SetValue("EnableDhCP", isDhcp, RegistryValueKind.DWord)

            closeRegkey(pubRegKey)

            ' The profile's EnableWlan flag only matters when the radio reports off; a radio that
            ' is already on is left alone.
            If getWiFiStatus() = False Then
                pubRegKey = Registry.CurrentUser.OpenSubKey("Software\Teltatec\Wlan Profiles\Profile\" & pubIndex, True)
                'check regkey for ip-settings
                If pubRegKey Is Nothing Then
                    SenseMessageBox.Show(pubMsg_Lang_Error_RegKey & vbCrLf & " (" & Profil & ")", pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                    Exit Sub
                End If
                ' EnableWlan is a DWord, and the late-bound test matches a stored 1. The temp
                ' directory must exist because onOffWifi extracts its helper there; if it can't be
                ' made, the status menu item is disabled and the switch is skipped.
                If pubRegKey.GetValue("EnableWlan") = "1" Then
                    'Check TempPath if available
                    If checkDirectory(pubTempPath) = False Then
                        SenseMessageBox.Show(pubMsg_Lang_TempPath_not_Exist, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                        frmMain.mnuActiveStatus.Enabled = False
                        Exit Sub
                    End If
                    closeRegkey(pubRegKey)

                    'enable WiFi
                    pubRegKey = Registry.LocalMachine.OpenSubKey("Software\Drivers\WLAN", True)
                    ' WlanStatus is set to "1" in the driver key before the helper runs. After a
                    ' 500 ms pause, getWiFiStatus re-reads the hardware state and updates the menu
                    ' check.
                    pubRegKey.SetValue("WlanStatus", "1")
                    onOffWifi()

                    Sleeping(500)

                    getWiFiStatus()

                End If
            End If

        Catch ex As Exception
            writetoFile("SetActive (myFunctions)", ex.Message, TraceLevel.Exception)
            SenseMessageBox.Show("SetActive" & vbCrLf & ex.Message, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
        Finally
            closeRegkey(pubRegKey)
            closeRegkey(pubSubRegKey)
        End Try
    End Sub

    ''' <summary>
    ''' _getAppFromResource calls this before writing, because it creates the file with CreateNew
    ''' and that fails if an earlier copy is still there.
    ''' </summary>
    Sub deleteTempFile()
        If File.Exists(pubTempPath & "Wifi_ON-OFF.exe") Then
            File.Delete(pubTempPath & "Wifi_ON-OFF.exe")
        End If
    End Sub

    ''' <summary>
    ''' Extracts the helper from the resources, starts it, then turns LED 1 on for two seconds and
    ''' off again. The Finally block deletes the helper file and restores the cursor whether or not
    ''' the start worked.
    ''' </summary>
    Sub onOffWifi()
        Try
            Cursor.Current = Cursors.WaitCursor
            ' Without a written helper and a FileName set on Wifi, Start would have nothing to
            ' run, so the method stops here.
            If _getAppFromResource() = False Then Exit Sub

            Wifi.Start()

            'Execute LED on/off
            Dim _led As New OpenNETCF.WindowsCE.Notification.Led
            _led.SetLedStatus(1, OpenNETCF.WindowsCE.Notification.Led.LedState.On)
            ' The 2000 ms sleep blocks the calling thread, so the form stays frozen behind the
            ' wait cursor for that time.
            Threading.Thread.Sleep(2000)
            _led.SetLedStatus(1, OpenNETCF.WindowsCE.Notification.Led.LedState.Off)

        Catch ex As Exception
            writetoFile("onOffWifi (myFunctions)", ex.Message, TraceLevel.Exception)
            SenseMessageBox.Show("onOffWifi" & vbCrLf & ex.Message, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
        Finally
            deleteTempFile()
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every value of the named profile's subkey but keeps the subkey itself. It becomes a
    ''' nameless slot that getFreeIndex, getRegkeyIndex and ifProfilExist treat as free, and
    ''' ExportXML skips it because it has no values.
    ''' </summary>
    Sub deleteRegKey(ByVal Profil As String)

        Try
            writetoFile("deleteRegKey (myFunction)", "delete profil (" & pubName & ")", TraceLevel.Debug)
            Cursor.Current = Cursors.WaitCursor

            Dim delValueNames() As String
            Dim delValueName As String

            ' The index is looked up by the profile's Name value, and the result is kept in the
            ' shared pubIndex.
            pubIndex = getRegkeyIndex(Profil)

            ' delete all values from regkey
            pubRegKey = Registry.CurrentUser.OpenSubKey("Software\Teltatec\Wlan Profiles\Profile\" & pubIndex, True)
            delValueNames = pubRegKey.GetValueNames()
            For Each delValueName In delValueNames
                pubRegKey.DeleteValue(delValueName, True)
            Next
            _delCounter = 0
        Catch ex As Exception
            writetoFile("deleteRegKey (myFunctions)", ex.Message, TraceLevel.Exception)
            ' On failure the key is closed, the thread waits 500 ms and the method calls itself
            ' again. _delCounter goes 0 to 1 to 2 across the retries, so there are three attempts
            ' in all, and the third failure shows the message and resets the counter.
            If _delCounter = 2 Then
                _delCounter = 0
                Cursor.Current = Cursors.Default
                SenseMessageBox.Show("deleteRegKey" & ex.Message, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                pubDefErrFlg = False
            Else
                closeRegkey(pubRegKey)
                Threading.Thread.Sleep(500)
                _delCounter += 1
                deleteRegKey(Profil)
            End If

        Finally
            closeRegkey(pubRegKey)
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Loads Config.xml into the shared doc, makes sure each setting element exists, copies each
    ''' element's first attribute into the matching setting, normalizes the paths and rebuilds the
    ''' language table. Errflg reports failure; Errmsg is only cleared.
    ''' </summary>
    Sub getConfig(ByRef Errflg As Boolean, ByRef Errmsg As String)
        Errflg = False
        Errmsg = ""

        Dim dr As DataRow
        Dim dt As New DataTable
        Dim ds As New DataSet

        Try
            writetoFile("getConfig (myFunctions)", "call getConfig", TraceLevel.Debug)
            doc.Load(getApplicationPath() & "\Config.xml")
            ' CheckxmlNode adds a missing element with the current in-memory value as its default
            ' and saves the file, so the read on the next line finds an element. The same pair
            ' repeats for every setting.
            CheckxmlNode("GUILangua", pubGUILangua)
            pubGUILangua = doc.GetElementsByTagName("GUILangua").Item(0).Attributes(0).Value

            CheckxmlNode("Backupfile", pubBackupfile)
            pubBackupfile = doc.GetElementsByTagName("Backupfile").Item(0).Attributes(0).Value

            CheckxmlNode("TempPath", pubTempPath)
            pubTempPath = doc.GetElementsByTagName("TempPath").Item(0).Attributes(0).Value

            CheckxmlNode("maxProfilcnt", pubmaxProfilcnt.ToString)
            ' The attribute text is converted implicitly to the numeric setting when it is
            ' assigned.
            pubmaxProfilcnt = doc.GetElementsByTagName("maxProfilcnt").Item(0).Attributes(0).Value

            CheckxmlNode("LogLevel", pubLogLevel.ToString)
            pubLogLevel = doc.GetElementsByTagName("LogLevel").Item(0).Attributes(0).Value

            CheckxmlNode("MaxLogfiles", pubMaxLogfiles)
            pubMaxLogfiles = doc.GetElementsByTagName("MaxLogfiles").Item(0).Attributes(0).Value

            CheckxmlNode("LogFileSize", pubLogFileSize)
            pubLogFileSize = doc.GetElementsByTagName("LogFileSize").Item(0).Attributes(0).Value

            ' Adds a trailing backslash so file names can be appended directly. "\Temp" becomes
            ' "\Temp\", while "\Temp\" is left as it is because its last backslash is already the
            ' last character.
            If pubTempPath.LastIndexOf("\") < pubTempPath.Length - 1 Then pubTempPath = pubTempPath & "\"

            ' For example, "Profiles" becomes "Profiles.xml" and "Profiles.xml" is unchanged. The
            ' comparison is case-sensitive, so a name ending in ".XML" also gets ".xml" appended.
            If Not pubBackupfile.Substring(pubBackupfile.Length - 4, 4) = ".xml" Then pubBackupfile &= ".xml"

            ' A language code must be exactly two characters long; anything else falls back to
            ' "de" and sets pubConfigErr.
            If pubGUILangua Is Nothing OrElse pubGUILangua.Length <> 2 Then
                pubGUILangua = "de"
                pubConfigErr = True
            Else
                pubConfigErr = False
            End If

            ' Each attribute of configuration/Langua becomes one row, with the attribute name in
            ' LangName and its value in LangValue.
            xn = doc.SelectSingleNode("configuration/Langua")

            dt.Clear()
            If Not dr Is Nothing Then dr.Delete()
            dt = New DataTable("AvailableLangua")
            dt.Columns.Add("LangName")
            dt.Columns.Add("LangValue")
            ' The table goes into the shared pubAvailLangua under the fixed name AvailableLangua.
            ' A DataSet rejects a second table with that name, so it must be removed before
            ' getConfig runs again, as ImportXML does.
            pubAvailLangua.Tables.Add(dt)

            For i As Integer = 0 To xn.Attributes.Count - 1
                dr = pubAvailLangua.Tables("AvailableLangua").NewRow
                dr.Item("LangName") = xn.Attributes(i).Name
                dr.Item("LangValue") = xn.Attributes(i).Value
                pubAvailLangua.Tables("AvailableLangua").Rows.Add(dr)
            Next
        Catch ex As Exception
            writetoFile("getConfig (myFunctions)", ex.Message, TraceLevel.Exception)
            SenseMessageBox.Show("getConfig" & vbCrLf & ex.Message, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
            Errflg = True
        Finally
            CleanupDataset(ds)
            dt.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' If the document has no element with this tag, appends one under the root with a single
    ''' "value" attribute holding ElementValue, and saves Config.xml at once. Any error here is
    ''' swallowed, and getConfig's own read then decides the outcome.
    ''' </summary>
    Sub CheckxmlNode(ByVal Element As String, Optional ByVal ElementValue As String = "")
        Try
            If doc.GetElementsByTagName(Element) Is Nothing OrElse doc.GetElementsByTagName(Element).Count = 0 Then
                Dim NodeElement As System.Xml.XmlElement, NodeAttribute As System.Xml.XmlAttribute
                NodeElement = doc.CreateElement(Element)
                NodeAttribute = doc.CreateAttribute("value")
                NodeAttribute.Value = ElementValue
                doc.DocumentElement.AppendChild(NodeElement)
                ' The element just appended is the root's last child, so the attribute lands on it
                ' as its first attribute, which is the one getConfig reads by position.
                doc.DocumentElement.LastChild.Attributes.Append(NodeAttribute)
                doc.Save(getApplicationPath() & "\Config.xml")
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Close that tolerates Nothing, for the shared handles, which stay Nothing when an open
    ''' failed.
    ''' </summary>
    Sub closeRegkey(ByVal myRegkey As RegistryKey)
        If Not myRegkey Is Nothing Then myRegkey.Close()
    End Sub

    ''' <summary>
    ''' The parameter is ByRef, so the caller's variable is set to Nothing after the data set has
    ''' been cleared and disposed.
    ''' </summary>
    Sub CleanupDataset(ByRef refDS As DataSet)
        Try
            If Not refDS Is Nothing Then
                refDS.Clear()
                refDS.Dispose()
                refDS = Nothing
            End If
        Catch ex As Exception
            writetoFile("CleanupDataset (myFunctions)", ex.Message, TraceLevel.Exception)
        End Try
    End Sub

    ''' <summary>
    ''' Blocks the calling thread for Sleeptime milliseconds, 500 by default, while the wait cursor
    ''' shows.
    ''' </summary>
    Sub Sleeping(Optional ByVal Sleeptime As Int32 = 500)
        Cursor.Current = Cursors.WaitCursor
        System.Threading.Thread.Sleep(Sleeptime)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Writes each profile subkey that has values as one element named after its Name value, with
    ''' every registry value as an attribute, all inside a Profiles root. A character that an XML
    ''' name cannot hold, such as a space, is encoded in the element name; ImportXML reads the name
    ''' from the Name attribute. Keys cleared by deleteRegKey have no values and are skipped.
    ''' </summary>
    Sub ExportXML()

        writetoFile("ExportXML (myFunction)", "export profiles", TraceLevel.Debug)

        Dim backupFilename As String
        ' UnicodeEncoding makes the writer produce the backup as UTF-16.
        Dim fs As UnicodeEncoding = New UnicodeEncoding
        Dim writer As XmlTextWriter

        ' openfile returns the chosen folder with a trailing backslash, or "" when none was
        ' chosen, and the backup file name is appended to it.
        backupFilename = openfile("") & pubBackupfile
        ' Removing the backup name leaves only the folder part. An empty result means no folder
        ' was chosen: "" & "Profiles.xml" leaves "".
        If backupFilename.Replace(pubBackupfile, "") Is Nothing OrElse backupFilename.Replace(pubBackupfile, "").Length = 0 Then
            SenseMessageBox.Show(pubMsg_Lang_No_Export_File, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
            writetoFile("ExportXML (myFunction)", "export profiles (" & pubMsg_Lang_No_Export_File & ")", TraceLevel.Warning)
            pubDefErrFlg = True
            Exit Sub
        End If

        If backupFilename Is Nothing OrElse backupFilename.Length < 4 Then
            SenseMessageBox.Show(pubMsg_Lang_No_Export_File, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
            writetoFile("ExportXML (myFunction)", "export profiles (" & pubMsg_Lang_No_Export_File & ")", TraceLevel.Warning)
            pubDefErrFlg = True
            Exit Sub
        End If

        writetoFile("ExportXML (myFunction)", "export profiles to (" & backupFilename & ")", TraceLevel.Debug)

        Try
            writer = New XmlTextWriter(backupFilename, fs)
            With writer
                .Formatting = Formatting.Indented
                .Indentation = 4
                .WriteStartDocument()
                .WriteStartElement("Profiles")

                ' The file is already open for writing before the registry is read, so an empty
                ' profile root still produces a Profiles element with no children.
                pubSubRegKey = Registry.CurrentUser.OpenSubKey("Software\Teltatec\Wlan Profiles\Profile")

                For i = 0 To pubSubRegKey.SubKeyCount - 1
                    pubRegKey = Registry.CurrentUser.OpenSubKey("Software\Teltatec\Wlan Profiles\Profile\" & pubSubRegKey.GetSubKeyNames()(i).ToString())
                    ' A profile stored by writeKey has exactly ten values, which matches the
                    ' attribute count that ImportXML requires.
                    If Not pubRegKey.ValueCount <= 0 Then
                        .WriteStartElement(XmlConvert.EncodeLocalName(pubRegKey.GetValue("Name")))
                        For v = 0 To pubRegKey.ValueCount - 1
                            ' Each registry value becomes an attribute named after that value, and
                            ' DWord values are written as their decimal text.
                            .WriteAttributeString(pubRegKey.GetValueNames()(v), pubRegKey.GetValue(pubRegKey.GetValueNames()(v)))
                        Next
                        .WriteEndElement()
                    End If
                Next i
                .WriteEndElement()
                ' Closing here flushes the file before the success message; the close in Finally
                ' covers the error path.
                .Close()

            End With
            ' The message shows the folder and the file name on separate lines.
            SenseMessageBox.Show(pubMsg_Lang_Export_Success & vbCrLf & backupFilename.Replace(pubBackupfile, "") & vbCrLf & pubBackupfile, pubMsg_Lang_Export_Info, SenseMessageBoxButtons.OK)
        Catch ex As Exception
            writetoFile("ExportXML (myFunctions)", ex.Message, TraceLevel.Exception)
            SenseMessageBox.Show("ExportXML" & vbCrLf & ex.Message, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
            pubDefErrFlg = True
        Finally
            If Not writer Is Nothing Then writer.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Lets the user pick a folder, reads the backup file in it and writes every ten-attribute
    ''' element as a profile through writeKey, with the duplicate-name prompt turned on. Afterwards
    ''' it reports how many profiles were written and how many were found.
    ''' </summary>
    Sub ImportXML()

        Dim importCounter As Int32
        Dim backupFilename As String
        Dim reader As XmlReader

        Try
            importCounter = 0
            ' Same folder check as in ExportXML: an empty folder part means no folder was chosen.
            backupFilename = openfile("") & pubBackupfile
            If backupFilename.Replace(pubBackupfile, "") Is Nothing OrElse backupFilename.Replace(pubBackupfile, "").Length = 0 Then
                SenseMessageBox.Show(pubMsg_Lang_No_Import_File, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                pubDefErrFlg = True
                Exit Sub
            End If

            If backupFilename Is Nothing OrElse backupFilename.Length < 4 Then
                SenseMessageBox.Show(pubMsg_Lang_No_Import_File, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                pubDefErrFlg = True
                Exit Sub
            End If

            reader = New XmlTextReader(backupFilename)
            With reader
                While .Read()
                    Select Case .NodeType
                        Case XmlNodeType.Element
                            ' Only elements with exactly ten attributes count as profiles. The
                            ' Profiles root has none and is skipped, and ExportXML writes ten for
                            ' each profile that writeKey stored.
                            If .AttributeCount = 10 Then
                                ' pubxmlFromCnt counts the profiles found, while writeKey adds to
                                ' pubxmlCounter only for profiles it actually wrote, so a skipped
                                ' duplicate shows as the gap between the two counts.
                                pubxmlFromCnt += 1
                                pubIndex = ""
                                ' Defaults for this profile. An isActive or Adapter attribute read
                                ' below replaces them.
                                writeReg.isUpdate = False
                                writeReg.isActive = "0"
                                writeReg.myAdapter = pubAdapterName
                                ' Attributes are matched by name, so their order in the file
                                ' doesn't matter, and unknown names are ignored.
                                While .MoveToNextAttribute()
                                    Select Case .Name
                                        Case "Name"
                                            writeReg.myProfilName = .Value
                                        Case "IP"
                                            writeReg.myIP = .Value
                                        Case "Subnetmask"
                                            writeReg.mySubnet = .Value
                                        Case "DefaultGateway"
                                            writeReg.myGateway = .Value
                                        Case "DNS1"
                                            writeReg.myDNS1 = .Value
                                        Case "DNS2"
                                            writeReg.myDNS2 = .Value
                                        Case "EnableWlan"
                                            writeReg.EnableWlan = .Value
                                        Case "EnableDHCP"
                                            writeReg.EnableDHCP = .Value
                                        Case "isActive"
                                            writeReg.isActive = .Value
                                        Case "Adapter"
                                            writeReg.myAdapter = .Value
                                    End Select
                                End While
                                ' isUpdate is False, so writeKey checks the root, prompts on a
                                ' duplicate name and takes a free slot.
                                writeReg.writeKey(True)

                                ' writeKey sets pubDefErrFlg when the user declines to go on past
                                ' a duplicate or when the write fails, and the rest of the file is
                                ' then left unread.
                                If pubDefErrFlg Then Exit While

                            End If
                    End Select
                End While
                .Close()
                ' Format fills the message's placeholders with the written and found counts, for
                ' example 3 and 4 when one of four profiles was a skipped duplicate.
                pubMsg_Lang_from_Import = String.Format(pubMsg_Lang_from_Import, pubxmlCounter, pubxmlFromCnt)
                SenseMessageBox.Show(pubMsg_Lang_from_Import, pubMsg_Lang_Import_Info, SenseMessageBoxButtons.OK)
                ' This line is reached after a normal end and also after the early exit at the
                ' flag check, so the flag is False on both paths once the reader is closed.
                pubDefErrFlg = False
            End With

        Catch ex As Exception
            writetoFile("ImportXML (myFunctions)", ex.Message, TraceLevel.Exception)
            SenseMessageBox.Show("ImportXML" & vbCrLf & ex.Message, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
            pubDefErrFlg = True
        Finally
            ' Counters are reset in every case. The AvailableLangua table is removed only after an
            ' import that went through, so getConfig can add it again in the reload that follows;
            ' a failed or cancelled import gets no reload and keeps it.
            If Not reader Is Nothing Then reader.Close()
            pubxmlCounter = 0
            pubxmlFromCnt = 0
            If Not pubDefErrFlg AndAlso Not pubAvailLangua.Tables("AvailableLangua") Is Nothing Then
                pubAvailLangua.Tables.Remove("AvailableLangua")
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Appends one line to the log file in the application's log folder. The file is moved into
    ''' log\archive when a new day starts and again once it grows past pubLogFileSize bytes.
    ''' </summary>
    Sub writetoFile(ByVal CalledFkt As String, ByVal LogMessage As String, Optional ByVal LogLevel As Integer = 0)

        'only write to log if LogLevel >= pubLogLevel
        If pubLogLevel > LogLevel Then Exit Sub

        Dim ts As TimeSpan
        Dim sLogFormat, sCurrTime As String

        Dim myPath As String = getApplicationPath() & "\log\"
        Dim myArchivePath As String = myPath & "archive\"

        Dim Di As DirectoryInfo = New DirectoryInfo(myPath)
        Dim ArchDi As DirectoryInfo = New DirectoryInfo(myArchivePath)

        'get File info
        Dim fiLogFile As FileInfo = New FileInfo(myPath & pubLogFileName)
        ' This second FileInfo points at the same path. The first one is reused as the loop
        ' variable while the archive is purged, so this one still refers to the log for the size
        ' check after the write.
        Dim OldfiLogFile As FileInfo = New FileInfo(myPath & pubLogFileName)

        Try
            If Not Di.Exists Then Di.Create()
            If Not ArchDi.Exists Then ArchDi.Create()

            ' Holds only the time, to the millisecond, for example 142305-127; the date is carried
            ' by the daily rotation and the archive file names.
            sCurrTime = Format(Date.Now, "HHmmss-fff")

            'write Log
            sLogFormat = sCurrTime & " [" & LogLevel.ToString.Replace("0", "TRC").Replace("1", "WRN").Replace("2", "ERR") & "] [v" & getVersion() & "]  [" & CalledFkt & "]  [" & LogMessage & "]"

            'if newly day start write to new logdat
            If fiLogFile.Exists Then
                ' Compares the log's last write date with today. A log last written yesterday is
                ' copied to the archive as name-today_time.txt and deleted, so today's first entry
                ' starts a new file.
                If Not Format(fiLogFile.LastWriteTime, "yyyyMMdd") = Format(Date.Now, "yyyyMMdd") Then
                    fiLogFile.CopyTo(myArchivePath & pubLogFileName.Replace(".txt", "") & "-" & System.DateTime.Now.ToString("yyyyMMdd") & "_" & Date.Now.ToString("HHmmss") & ".txt", True)
                    fiLogFile.Delete()

                    'delete logfiles older than x Days
                    For Each fiLogFile In New DirectoryInfo(myArchivePath).GetFiles
                        ' Deletes archive files whose creation time is more than pubMaxLogfiles
                        ' whole days ago. With a limit of 7, a file 8 days old is deleted, while
                        ' one 7 days and 23 hours old stays because its Days value is 7.
                        ts = Date.Now.Subtract(fiLogFile.CreationTime)
                        If ts.Days > pubMaxLogfiles Then fiLogFile.Delete()
                    Next

                End If
            End If

            'create new logfile
            If Not System.IO.File.Exists(myPath & pubLogFileName) Then
                ' Creates and closes an empty file so the log exists before the append stream
                ' opens it.
                Dim createLogFile As FileStream = System.IO.File.Create(myPath & pubLogFileName)
                createLogFile.Close()
            End If
            Dim strFileStream As New FileStream(myPath & pubLogFileName, FileMode.Append)
            Dim strFileWriter As New StreamWriter(strFileStream)
            strFileWriter.WriteLine(sLogFormat)
            strFileWriter.Close()
            strFileStream.Close()

            'moved Logfile if > pubLogFileSize
            If OldfiLogFile.Exists Then
                ' Length is in bytes. Once it reaches the limit, the log is archived under the
                ' same naming scheme and deleted, and the next call starts a new file.
                If OldfiLogFile.Length >= pubLogFileSize Then
                    OldfiLogFile.CopyTo(myArchivePath & pubLogFileName.Replace(".txt", "") & "-" & System.DateTime.Now.ToString("yyyyMMdd") & "_" & Date.Now.ToString("HHmmss") & ".txt", True)
                    OldfiLogFile.Delete()
                End If
            End If

        Catch ex As Exception
        Finally
            ' Failures anywhere in the Try are swallowed, so a failed log write doesn't raise into
            ' the catch blocks that call this method.
            Di = Nothing
            ArchDi = Nothing
            fiLogFile = Nothing
            OldfiLogFile = Nothing
        End Try

    End Sub

#Region "SIP Handling"

    ''' <summary>
    ''' Keeps a focused text box visible above the input panel. Example: visible height 188 and item
    ''' bottom 230 give an offset of 42, so the list scrolls by -42 and the caller's _sipOffset
    ''' keeps 42. When a non-text item gets focus, that offset is scrolled back.
    ''' </summary>
    Sub HandleSip(ByVal Sip As Microsoft.WindowsCE.Forms.InputPanel, ByVal senseListCtrl As StedySoft.SenseSDK.SenseListControl, ByRef _sipOffset As Int32)
        Try
            If (Sip.Enabled) Then
                Dim item As StedySoft.SenseSDK.SenseListControl.ISenseListItem = senseListCtrl.FocusedItem
                ' ClientRectangle is relative to the list, and shifting it by the list's top puts
                ' it in the same coordinates as the visible desktop height it is compared with.
                Dim itemRect As Rectangle = item.ClientRectangle
                itemRect.Offset(0, senseListCtrl.Bounds.Top)
                If (TypeOf item Is StedySoft.SenseSDK.SensePanelTextboxItem) Then
                    If itemRect.Bottom > Sip.VisibleDesktop.Height Then
                        ' The guard makes Height minus Bottom negative, so Abs gives the number of
                        ' pixels the text box sits below the visible area.
                        _sipOffset = Math.Abs(Sip.VisibleDesktop.Height - itemRect.Bottom)
                        senseListCtrl.ScrollList(-_sipOffset)
                        senseListCtrl.Invalidate()
                    End If
                Else
                    ' Only a leftover offset is scrolled back, and it is then set to zero so the
                    ' same offset is never undone twice.
                    If Not _sipOffset.Equals(0) Then
                        senseListCtrl.ScrollList(_sipOffset)
                        senseListCtrl.Invalidate()
                    End If
                    _sipOffset = 0
                End If
            End If
        Catch ex As Exception
            writetoFile("HandleSip (myFunctions)", ex.Message, TraceLevel.Exception)
        End Try
    End Sub

#End Region

#Region " Private Functions "

    ''' <summary>
    ''' Copies the embedded helper program into pubTempPath and points Wifi.StartInfo at the copy.
    ''' It returns True only when the file was written and the start info set, which onOffWifi needs
    ''' before it calls Wifi.Start.
    ''' </summary>
    Private Function _getAppFromResource() As Boolean
        'read Wifi On/Off programm from resoure to file

        Const specFile As String = "Wifi_ON-OFF.exe"
        Dim FileStream As FileStream
        Dim sr As StreamReader
        Dim sw As StreamWriter
        Try
            'get File from Resource
            Dim _stream As System.IO.Stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Wlan_Profiles" & "." & specFile.Replace("\", ""))
            ' A VB manifest resource name is the root namespace plus the file name, so the helper
            ' must be embedded as Wlan_Profiles.Wifi_ON-OFF.exe.
            If _stream Is Nothing Then
                SenseMessageBox.Show(pubMsg_Lang_Wlan_can_not_activated & vbCrLf & pubMsg_Lang_OnOff_not_found, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                Return False
            End If
            sr = New StreamReader(_stream, System.Text.Encoding.Default)
            'check if pubTempPath available
            If checkDirectory(pubTempPath) = False Then
                SenseMessageBox.Show(pubMsg_Lang_TempPath_not_Exist, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                Return False
            Else
                'delete old File
                deleteTempFile()
                'write to file
                FileStream = New FileStream(pubTempPath & specFile, FileMode.CreateNew)
                sw = New StreamWriter(FileStream)
                ' The stream was opened with CreateNew, which fails if the file exists, hence the
                ' deleteTempFile call before it. CopyTo writes the resource's raw bytes, so the
                ' executable arrives unchanged.
                _stream.CopyTo(FileStream)
            End If

            'set run-command
            Wifi.StartInfo.FileName = pubTempPath & specFile
            Return True

        Catch ex As Exception
            writetoFile("_getAppFromResource (myFunctions)", ex.Message, TraceLevel.Exception)
            SenseMessageBox.Show("_getAppFromResource" & vbCrLf & ex.Message, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
            Return False
        Finally
            If Not sr Is Nothing Then sr.Close()
            If Not sw Is Nothing Then sw.Close()
            If Not sr Is Nothing Then sr.Close()
            If Not FileStream Is Nothing Then FileStream.Close()
        End Try

    End Function

#End Region

#Region " Get Regkey "

    ''' <summary>
    ''' With a name, returns the subkey whose Name value equals it; if several match, the last one
    ''' wins. With an empty name, a free index is looked up.
    ''' </summary>
    Function getRegkeyIndex(ByVal Profil As String) As String

        'get free regkey
        Try
            myIndex = ""
            ' An empty name asks for a free slot instead of a lookup.
            If Profil.Length > 0 Then
                pubRegKey = Registry.CurrentUser.OpenSubKey("Software\Teltatec\Wlan Profiles\Profile", True)
                SubKeyNames = pubRegKey.GetSubKeyNames()
                For Each name In SubKeyNames
                    ' A subkey without a Name value compares as "" in this late-bound test, so it
                    ' never matches a non-empty name.
                    If Profil = pubRegKey.OpenSubKey(name).GetValue("Name") Then
                        myIndex = name
                    End If
                Next
            Else
                myIndex = getFreeIndex()
            End If

            ' A result of "" means no subkey carries this name.
            Return myIndex
        Catch ex As Exception
            writetoFile("getRegkeyIndex (myFunctions)", ex.Message, TraceLevel.Exception)
            SenseMessageBox.Show("getRegkeyIndex" & vbCrLf & ex.Message, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the last profile subkey without a Name value, or "1" when the profile root does not
    ''' exist. When no nameless subkey is found, a new one is created.
    ''' </summary>
    Function getFreeIndex() As String

        'get free regkey
        Try
            pubRegKey = Registry.CurrentUser.OpenSubKey("Software\Teltatec\Wlan Profiles\Profile", True)
            If pubRegKey Is Nothing Then Return "1"

            SubKeyNames = pubRegKey.GetSubKeyNames()

            myIndex = ""
            For Each name In SubKeyNames
                ' Every subkey is checked, so the last nameless one wins. Slots created empty by
                ' checkRegistry or cleared by deleteRegKey both qualify.
                If pubRegKey.OpenSubKey(name).GetValue("Name") Is Nothing Then
                    myIndex = name
                End If
            Next
            If myIndex.Length = 0 Then
                ' When there is no free slot, a subkey named one past the current count is created
                ' and the new count is returned. With subkeys 1 to 10 all named, "11" is created
                ' and returned.
                pubRegKey.CreateSubKey(CStr(pubRegKey.SubKeyCount + 1))
                myIndex = CStr(pubRegKey.SubKeyCount)
            End If

            Return myIndex
        Catch ex As Exception
            writetoFile("getFreeIndex (myFunctions)", ex.Message, TraceLevel.Exception)
            SenseMessageBox.Show("getFreeIndex" & vbCrLf & ex.Message, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
            Return ""
        End Try
    End Function

    Function getVersion() As String
        Try
            getVersion = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Major.ToString & "." & _
                        System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Minor.ToString & "." & _
                        System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Build.ToString
        Catch ex As Exception
            writetoFile("getVersion (myFunctions)", ex.Message, TraceLevel.Exception)
            getVersion = "unknown"
        End Try
    End Function


    ''' <summary>
    ''' Strips one trailing backslash, so "\Temp\" becomes "\Temp", then creates the directory when
    ''' it is missing and checks again. A True result means the directory exists afterwards.
    ''' </summary>
    Function checkDirectory(ByVal myPath As String) As Boolean
        Try
            If myPath.LastIndexOf("\") = myPath.Length - 1 Then myPath = myPath.Substring(0, myPath.Length - 1)
            'If given path is not available, create it
            If Not Directory.Exists(myPath) Then
                Directory.CreateDirectory(myPath)
                If Not Directory.Exists(myPath) Then
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            writetoFile("checkDirectory (myFunctions)", ex.Message, TraceLevel.Exception)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Saves the adapter's current TcpIp settings as a profile named "CurrentSettings".
    ''' getRegValues with forInfo turns empty values into "DHCP", so an empty or "DHCP" IP marks the
    ''' profile as DHCP. writeKey(False) skips the duplicate-name prompt; the save is counted in
    ''' pubxmlCounter for the message of mnugetSettings_Click.
    ''' </summary>
    Function writetoProfil() As Boolean
        Dim myReturn As Boolean = False
        Try
            writeReg.myProfilName = "CurrentSettings"
            ' getRegValues reads the adapter key at pubAdapterSettings, so getAdapterinfo must
            ' have run before this.
            writeReg.myIP = getRegValues("IPAddress", True)
            writeReg.mySubnet = getRegValues("Subnetmask", True)
            writeReg.myGateway = getRegValues("DefaultGateway", True)
            writeReg.myDNS1 = getRegValues("DNS1", True)
            writeReg.myDNS2 = getRegValues("DNS2", True)
            writeReg.EnableWlan = "0"
            writeReg.EnableDHCP = IIf(writeReg.myIP = "DHCP" OrElse writeReg.myIP = "", "1", "0")
            writeReg.isActive = "0"
            writeReg.myAdapter = pubAdapterName
            writeReg.isUpdate = False
            writeReg.isActive = "0"
            writeReg.writeKey(False)
            pubxmlCounter += 1
            myReturn = True
            Return myReturn
        Catch ex As Exception
            writetoFile("writetoProfil (myFunctions)", ex.Message, TraceLevel.Exception)
            SenseMessageBox.Show("writetoProfil" & vbCrLf & ex.Message, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
            Return myReturn
        Finally

        End Try
    End Function

#End Region

#Region " setRegValue Class "

    ''' <summary>
    ''' Holds one profile's values in a private structure. Setters replace Nothing with a default,
    ''' getters return trimmed text, and writeKey stores the values in one numbered subkey.
    ''' </summary>
    Class setRegValue

        Private Structure Regstr
            Public myProfilName As String
            Public myProfilIndex As String
            Public myIP As String
            Public mySubnet As String
            Public myGateway As String
            Public myDNS1 As String
            Public myDNS2 As String
            Public EnableDHCP As String
            Public isActive As String
            Public EnableWlan As String
            Public isUpdate As Boolean
            Public myAdapter As String
        End Structure

        ''' <summary>
        ''' Every getter trims its field, so a field that was never assigned is Nothing and can't be
        ''' read. Callers therefore set the properties before writeKey reads them.
        ''' </summary>
        Private RegValue As Regstr

        Property myProfilName() As String
            Get
                Return RegValue.myProfilName.Trim
            End Get
            Set(ByVal Value As String)
                ' Nothing becomes "unknown", so a written profile gets a Name value and is never
                ' taken for a free slot.
                RegValue.myProfilName = IIf(Value Is Nothing, "unknown", Value)
            End Set
        End Property

        Property myProfilIndex() As String
            Get
                Return RegValue.myProfilIndex.Trim
            End Get
            Set(ByVal Value As String)
                If Value Is Nothing Then
                    ' A Nothing index picks a free slot at once, and getFreeIndex may create a new
                    ' subkey to do so.
                    RegValue.myProfilIndex = getFreeIndex()
                Else
                    RegValue.myProfilIndex = Value
                End If
            End Set
        End Property

        Property myIP() As String
            Get
                Return RegValue.myIP.Trim
            End Get
            Set(ByVal Value As String)
                RegValue.myIP = IIf(Value Is Nothing, "", Value)
            End Set
        End Property

        Property mySubnet() As String
            Get
                Return RegValue.mySubnet.Trim
            End Get
            Set(ByVal Value As String)
                RegValue.mySubnet = IIf(Value Is Nothing, "", Value)
            End Set
        End Property

        Property myGateway() As String
            Get
                Return RegValue.myGateway.Trim
            End Get
            Set(ByVal Value As String)
                RegValue.myGateway = IIf(Value Is Nothing, "", Value)
            End Set
        End Property

        Property myDNS1() As String
            Get
                Return RegValue.myDNS1.Trim
            End Get
            Set(ByVal Value As String)
                RegValue.myDNS1 = IIf(Value Is Nothing, "", Value)
            End Set
        End Property

        Property myDNS2() As String
            Get
                Return RegValue.myDNS2.Trim
            End Get
            Set(ByVal Value As String)
                RegValue.myDNS2 = IIf(Value Is Nothing, "", Value)
            End Set
        End Property

        Property EnableWlan() As String
            Get
                Return RegValue.EnableWlan.Trim
            End Get
            Set(ByVal Value As String)
                RegValue.EnableWlan = IIf(Value Is Nothing, "0", Value)
            End Set
        End Property

        Property EnableDHCP() As String
            Get
                Return RegValue.EnableDHCP.Trim
            End Get
            Set(ByVal Value As String)
                RegValue.EnableDHCP = IIf(Value Is Nothing, "0", Value)
            End Set
        End Property

        Property isUpdate() As Boolean
            Get
                Return RegValue.isUpdate
            End Get
            Set(ByVal Value As Boolean)
                RegValue.isUpdate = Value
            End Set
        End Property

        Property isActive() As String
            Get
                Return RegValue.isActive.Trim
            End Get
            Set(ByVal Value As String)
                RegValue.isActive = IIf(Value Is Nothing, "0", Value)
            End Set
        End Property

        Property myAdapter() As String
            Get
                Return RegValue.myAdapter.Trim
            End Get
            Set(ByVal Value As String)
                ' Nothing falls back to the adapter name that getAdapterinfo found.
                RegValue.myAdapter = IIf(Value Is Nothing, pubAdapterName, Value)
            End Set
        End Property

        ''' <summary>
        ''' isImport turns on the duplicate-name prompt and the pubxmlCounter count. isUpdate skips
        ''' both the root check and the duplicate check. Afterwards pubDefErrFlg tells whether this
        ''' write failed or was stopped.
        ''' </summary>
        Public Sub writeKey(Optional ByVal isImport As Boolean = False)
            Try
                ' The flag is reset first, so afterwards it describes only this call.
                pubDefErrFlg = False

                If Not isUpdate Then
                    ' When the profile root is missing, checkRegistry creates it together with the
                    ' empty numbered slots up to pubmaxProfilcnt.
                    If Registry.CurrentUser.OpenSubKey("Software\Teltatec\Wlan Profiles\Profile", True) Is Nothing Then checkRegistry()
                    'Check if Profilname exist
                    If isImport Then
                        ' Passing False for getIndex stops ifProfilExist from changing pubIndex.
                        If ifProfilExist(myProfilName, False) Then
                            ' Yes skips only this profile and leaves pubDefErrFlg False, so an
                            ' import carries on. No sets the flag, which ImportXML treats as the
                            ' signal to stop.
                            If SenseMessageBox.Show(pubMsg_Lang_ProfilExist & " (" & myProfilName & ")" & vbCrLf & pubMsg_Lang_Import_Ignore, pubMsg_Lang_Import_Info, SenseMessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                                Exit Sub
                            Else
                                pubDefErrFlg = True
                                Exit Sub
                            End If
                        End If
                    End If
                End If

                ' Without an index a free slot is taken. This is the usual path for new and
                ' imported profiles, because the index is cleared after each write.
                If RegValue.myProfilIndex Is Nothing OrElse RegValue.myProfilIndex.Length = 0 Then
                    'Index is empty (create new Index)

                    RegValue.myProfilIndex = getFreeIndex()

                End If

                ' pubChangeName works once: it is cleared before use, and the Name value is
                ' written on its own before the full write below.
                If pubChangeName Then
                    pubChangeName = False
                    'Change Profilname
                    pubRegKey = Registry.CurrentUser.OpenSubKey("Software\Teltatec\Wlan Profiles\Profile\" & RegValue.myProfilIndex, True)
                    pubRegKey.SetValue("Name", myProfilName, RegistryValueKind.String)
                    pubRegKey.Close()
                End If

                pubRegKey = Registry.CurrentUser.OpenSubKey("Software\Teltatec\Wlan Profiles\Profile\" & RegValue.myProfilIndex, True)

                ' Empty text falls back to the defaults here as well, because the setters only
                ' replace Nothing, not "".
                If myAdapter Is Nothing OrElse myAdapter.Length < 1 Then myAdapter = pubAdapterName
                If EnableDHCP Is Nothing OrElse EnableDHCP.Length < 1 Then EnableDHCP = "0"
                If isActive Is Nothing OrElse isActive.Length < 1 Then isActive = "0"
                If EnableWlan Is Nothing OrElse EnableWlan.Length < 1 Then EnableWlan = "0"

                pubRegKey.SetValue("Adapter", myAdapter, RegistryValueKind.String)
                pubRegKey.SetValue("Name", myProfilName, RegistryValueKind.String)
                pubRegKey.SetValue("IP", myIP, RegistryValueKind.String)
                pubRegKey.SetValue("Subnetmask", mySubnet, RegistryValueKind.String)
                pubRegKey.SetValue("DefaultGateway", myGateway, RegistryValueKind.String)
                pubRegKey.SetValue("DNS1", myDNS1, RegistryValueKind.String)
                pubRegKey.SetValue("DNS2", myDNS2, RegistryValueKind.String)
                pubRegKey.SetValue("EnableDHCP", EnableDHCP, RegistryValueKind.DWord)
                pubRegKey.SetValue("isActive", isActive, RegistryValueKind.DWord)
                pubRegKey.SetValue("EnableWlan", EnableWlan, RegistryValueKind.DWord)

                If isImport Then pubxmlCounter += 1

                ' empty values
                pubName = ""
                ' Clearing the index makes the next write on this object take a fresh free slot
                ' unless a new index is set first.
                pubIndex = ""
                RegValue.myProfilIndex = ""

            Catch ex As Exception
                writetoFile("writeKey (myFunctions)", ex.Message, TraceLevel.Exception)
                SenseMessageBox.Show("writeKey" & vbCrLf & ex.Message, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                pubDefErrFlg = True
            Finally
                closeRegkey(pubRegKey)
            End Try
        End Sub

    End Class

#End Region

#Region " Get/Set Regkey values "

    Function getRegValues(ByVal RegName As String, Optional ByVal forInfo As Boolean = True) As String

        Dim tmpArray() As String
        Dim envalue As String
        Dim RegKey As RegistryKey

        Try
            RegKey = Registry.LocalMachine.OpenSubKey(pubAdapterSettings, True)

            If RegKey Is Nothing Then Return ""

            If RegName = "DNS1" Then
                tmpArray = RegKey.GetValue(RegName.Replace("1", ""))
                ' A missing DNS value returns "" at once, without the DHCP substitution further
                ' down.
                If tmpArray Is Nothing Then Return ""
                If tmpArray.Length < 1 Then
                    envalue = ""
                Else
                    envalue = tmpArray(0)
                End If
            ElseIf RegName = "DNS2" Then
                tmpArray = RegKey.GetValue(RegName.Replace("2", ""))
                If tmpArray Is Nothing Then Return ""
                If tmpArray.Length < 2 Then
                    envalue = ""
                Else
                    envalue = tmpArray(1)
                End If
            Else
                ' A missing value comes back as Nothing, which equals "" in the test below. It
                ' therefore turns into "DHCP" with forInfo and stays Nothing without it.
                envalue = RegKey.GetValue(RegName)
            End If

            If envalue = "" Then
                If forInfo Then
                    envalue = "DHCP"
                End If
            End If

            Return envalue

        Catch ex As Exception
            writetoFile("getRegValues (myFunctions)", ex.Message, TraceLevel.Exception)
            SenseMessageBox.Show("getRegValues" & vbCrLf & ex.Message, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
            ' On error, the exception text itself is returned as the value.
            Return ex.Message
        Finally
            closeRegkey(RegKey)
        End Try

    End Function

#End Region

#Region " Check validVars "

    ''' <summary>
    ''' Scans the profile subkeys for a Name equal to Profilname and returns True at the first
    ''' match. With getIndex, pubIndex is set at each nameless subkey passed, so it ends holding the
    ''' last free slot seen before the scan stopped.
    ''' </summary>
    Function ifProfilExist(ByVal Profilname As String, Optional ByVal getIndex As Boolean = True) As Boolean

        Dim SubKey() As String
        Dim sKey As String

        Try

            pubRegKey = Registry.CurrentUser.OpenSubKey("Software\Teltatec\Wlan Profiles\Profile", True)

            SubKey = pubRegKey.GetSubKeyNames()

            For Each sKey In SubKey

                'Check if profilname exist
                If Profilname = pubRegKey.OpenSubKey(sKey).GetValue("Name") Then
                    closeRegkey(pubRegKey)
                    Return True
                End If

                'get first "free" index
                If pubRegKey.OpenSubKey(sKey).GetValue("Name") Is Nothing Then
                    If getIndex Then
                        pubIndex = sKey
                    End If
                End If
            Next

            Return False
        Catch ex As Exception
            writetoFile("ifProfilExist (myFunctions)", ex.Message, TraceLevel.Exception)
            Return False
        End Try
    End Function


#End Region

#Region " Open file "

    ''' <summary>
    ''' Opens a folder picker at myPath, or at the application folder when myPath is empty or
    ''' doesn't exist. It returns the chosen folder with one trailing backslash, or "" when none was
    ''' chosen or the dialog failed.
    ''' </summary>
    Function openfile(Optional ByVal myPath As String = "") As String
        Dim FolderDlg As New NETCFFolderDialog.FolderDialog
        Try
            'if no path this write "Application-Path " in string and check if "Appication-Path" available
            If myPath.Length = 0 OrElse Not Directory.Exists(myPath) Then myPath = getApplicationPath()

            FolderDlg.DefaultFolder = myPath

            'open folder dialog
            FolderDlg.OpenDialog()

            Return IIf(Not FolderDlg.Folder = String.Empty, IIf(FolderDlg.Folder.LastIndexOf("\") = FolderDlg.Folder.Length - 1, FolderDlg.Folder, FolderDlg.Folder & "\"), "")
        Catch ex As Exception
            writetoFile("openfile (myFunctions)", ex.Message, TraceLevel.Exception)
            Return ""
        End Try

    End Function

    Function checkIP(ByVal TextboxItem As StedySoft.SenseSDK.SensePanelTextboxItem) As Boolean
        Dim myReturn As Boolean = False
        Try
            Dim ipAddress As String = "^(([01]?\d\d?|2[0-4]\d|25[0-5])\.){3}([01]?\d\d?|25[0-5]|2[0-4]\d)$"
            Dim rgx As New Regex(ipAddress)

            If TextboxItem.Text = "" Then
                TextboxItem.Textbox.BackColor = Color.Red
                TextboxItem.Textbox.Focus()
                writetoFile("checkIP (myFunctions)", "no data", TraceLevel.Warning)
                ' The message ends with the item name after "txt" is replaced by " (" and a
                ' closing bracket is added, so txtGateway gives " (Gateway)".
                SenseMessageBox.Show(pubMsg_Lang_CheckInput & TextboxItem.Name.Replace("txt", " (") & ")", pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                myReturn = False
            ElseIf Not TextboxItem.Text = "DHCP" Then
                myReturn = rgx.IsMatch(TextboxItem.Text)
                If Not myReturn Then
                    writetoFile("checkIP (myFunctions)", "no valid data (" & TextboxItem.Text & ")", TraceLevel.Warning)
                    SenseMessageBox.Show(pubMsg_Lang_WrongInput & TextboxItem.Name.Replace("txt", " (") & ")", pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                    TextboxItem.Textbox.BackColor = Color.Red
                    TextboxItem.Textbox.Focus()
                End If
            Else
                writetoFile("checkIP (myFunctions)", "valid data (" & TextboxItem.Text & ")", TraceLevel.Debug)
                myReturn = True
            End If
            Return myReturn
        Catch ex As Exception
            writetoFile("checkIP (myFunctions)", ex.Message, TraceLevel.Exception)
            SenseMessageBox.Show("checkIP" & vbCrLf & ex.Message, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
            TextboxItem.Textbox.BackColor = Color.Red
            TextboxItem.Textbox.Focus()

            Return myReturn
        Finally

        End Try
    End Function

#End Region

#Region " XML Write / Edit "

    ''' <summary>
    ''' Writes sender into the first attribute of configuration/SubNode in Config.xml and saves the
    ''' file; for GUILangua it also updates pubGUILangua in memory. It returns False when the node
    ''' doesn't exist or any step fails.
    ''' </summary>
    Function EditConfig(ByVal sender As String, Optional ByVal SubNode As String = "GUILangua", Optional ByRef showMessages As Boolean = True) As Boolean
        Dim ds As New DataSet
        Try
            writetoFile("EditConfig (myFunction)", "EditConfig", TraceLevel.Debug)
            doc.Load(getApplicationPath() & "\Config.xml")
            xn = doc.SelectSingleNode("configuration/" & SubNode)
            If Not xn Is Nothing Then
                xn.Attributes(0).InnerXml = sender
                If SubNode = "GUILangua" Then
                    pubGUILangua = sender
                End If

                doc.Save(getApplicationPath() & "\Config.xml")
                'Save config
                If showMessages Then
                    SenseMessageBox.Show(pubMsg_Lang_Success, "Wlan Profiles", SenseMessageBoxButtons.OK)
                End If
                Return True
            Else
                writetoFile("EditConfig (myFunction)", pubMsg_Lang_XMLReadError, TraceLevel.Exception)
                SenseMessageBox.Show(pubMsg_Lang_XMLReadError, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                Return False
            End If
        Catch ex As Exception
            writetoFile("EditConfig (myFunctions)", ex.Message, TraceLevel.Exception)
            SenseMessageBox.Show("EditConfig" & vbCrLf & ex.Message, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
            Return False
        Finally
            CleanupDataset(ds)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Reads the wireless driver's registry key and fills pubAdapterName, pubDriver and
    ''' pubFirmware, using "unknown" for a missing or empty value. It must run before SetActive,
    ''' getRegValues or writeKey use pubAdapterSettings or pubAdapterName.
    ''' </summary>
    Function getAdapterinfo() As Boolean
        Try

            pubRegKey = Registry.LocalMachine.OpenSubKey("Software\Drivers\WLAN", True)

            If pubRegKey Is Nothing Then
                SenseMessageBox.Show(pubMsg_Lang_no_Wlan, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                writetoFile("getAdapterinfo", pubMsg_Lang_no_Wlan & "(Software\Drivers\WLAN)", TraceLevel.Exception)
                Return False
            End If

            pubAdapterName = IIf(pubRegKey.GetValue("AdapterName") Is Nothing OrElse pubRegKey.GetValue("AdapterName") = "", "unknown", pubRegKey.GetValue("AdapterName"))
            pubDriver = IIf(pubRegKey.GetValue("DriverVersion") Is Nothing OrElse pubRegKey.GetValue("DriverVersion") = "", "unknown", pubRegKey.GetValue("DriverVersion"))
            pubFirmware = IIf(pubRegKey.GetValue("FirmwareVersion") Is Nothing OrElse pubRegKey.GetValue("FirmwareVersion") = "", "unknown", pubRegKey.GetValue("FirmwareVersion"))

            If pubAdapterName Is Nothing Then
                SenseMessageBox.Show(pubMsg_Lang_no_Wlan, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                writetoFile("getAdapterinfo", pubMsg_Lang_no_Wlan & "(Software\Drivers\WLAN)", TraceLevel.Exception)
                Return False
            End If

            ' For example, adapter name ABC1 gives Comm\ABC1\Parms\TcpIp under the local machine
            ' hive.
            pubAdapterSettings = "Comm\" & pubAdapterName & "\Parms\TcpIp"

            Return True
        Catch ex As Exception
            writetoFile("getAdapterInfo (myFunctions)", ex.Message, TraceLevel.Exception)
            SenseMessageBox.Show("getAdapterInfo" & vbCrLf & ex.Message, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
            Return False
        Finally
            closeRegkey(pubRegKey)
        End Try
    End Function

    Function getApplicationPath() As String
        ' CodeBase is a URI: LocalPath turns it into a file path, and GetDirectoryName drops the
        ' executable's name. The result has no trailing backslash, which is why callers add "\".
        Return Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase).LocalPath)
    End Function

    ''' <summary>
    ''' Creates the profile root if it is missing, then makes sure subkeys named 1 to
    ''' pubmaxProfilcnt exist. With a limit of 10 that is 1 through 10, and existing subkeys are
    ''' left untouched; the new ones have no Name value and count as free slots.
    ''' </summary>
    Function checkRegistry() As Boolean
        'Check if regkey for Wlan Profiles is available
        'if not create regkey
        Try
            writetoFile("checkRegistry", "call checkRegistry", TraceLevel.Debug)
            pubRegKey = Registry.CurrentUser.OpenSubKey("Software\Teltatec\Wlan Profiles\Profile", True)
            If pubRegKey Is Nothing Then
                pubRegKey = Registry.CurrentUser.OpenSubKey("", True)
                pubRegKey.CreateSubKey("Software\Teltatec\Wlan Profiles\Profile")
            End If
            pubRegKey = Registry.CurrentUser.OpenSubKey("Software\Teltatec\Wlan Profiles\Profile", True)
            For i As Int32 = 1 To pubmaxProfilcnt
                ' The loop counter converts to its decimal text for the subkey name.
                If pubRegKey.OpenSubKey(i) Is Nothing Then
                    pubRegKey.CreateSubKey(i)
                End If
            Next
            Return True

        Catch ex As Exception
            writetoFile("checkRegistry (myFunctions)", ex.Message, TraceLevel.Exception)
            SenseMessageBox.Show("checkRegistry" & vbCrLf & ex.Message, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
            Return False
        Finally
            closeRegkey(pubRegKey)
        End Try

    End Function

    ''' <summary>
    ''' Reads the WiFi value under System\State\Hardware, shows it as the check on the status menu
    ''' item and returns the same on/off result.
    ''' </summary>
    Function getWiFiStatus() As Boolean

        Try
            ' Closes whatever the shared handle still holds, because it is reused just below.
            closeRegkey(pubRegKey)

            pubRegKey = Registry.LocalMachine.OpenSubKey("System\State\Hardware", True)

            If pubRegKey Is Nothing Then
                SenseMessageBox.Show(pubMsg_Lang_No_Status_Regkey, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
                writetoFile("getWiFiStatus", pubMsg_Lang_No_Status_Regkey, TraceLevel.Exception)
                Return False
            End If

            ' Values up to "5" in this late-bound comparison count as off and clear the menu
            ' check; any higher value sets it.
            If pubRegKey.GetValue("WiFi") <= "5" Then
                frmMain.mnuActiveStatus.Checked = False
                writetoFile("getWiFiStatus (myFunctions)", "WiFi disabled", TraceLevel.Debug)
                Return False
            Else
                frmMain.mnuActiveStatus.Checked = True
                writetoFile("getWiFiStatus (myFunctions)", "Wifi enable", TraceLevel.Debug)
                Return True
            End If

        Catch ex As Exception
            writetoFile("getWiFIStatus (myFunctions)", ex.Message, TraceLevel.Exception)
            SenseMessageBox.Show("getWiFIStatus" & vbCrLf & ex.Message, pubMsg_Lang_Error, SenseMessageBoxButtons.OK)
            Return False
        Finally
            closeRegkey(pubRegKey)
        End Try

    End Function
End Module

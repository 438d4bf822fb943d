Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports StedySoft.SenseSDK
Imports Wlan_Profiles
Imports Xunit

''' <summary>
''' These tests check Config.xml, the log file and its archive, the change log, the about box, and
''' language loading from Langua.xml.
''' </summary>
Public Class SettingsTests

    Private Shared Function ConfigValue(ByVal element As String) As String
        ' If the element is missing, Element returns Nothing and the Attribute call throws.
        Return XDocument.Load(Path.Combine(AppFolder, "Config.xml")).Root.Element(element).Attribute("value").Value
    End Function

    Private Shared Sub SetConfigValue(ByVal element As String, ByVal value As String)
        Dim config As XDocument = XDocument.Load(Path.Combine(AppFolder, "Config.xml"))
        ' Passing Nothing removes the whole element, which lets a test start with a setting absent
        ' from the file.
        If value Is Nothing Then
            config.Root.Element(element).Remove()
        Else
            config.Root.Element(element).Attribute("value").Value = value
        End If
        config.Save(Path.Combine(AppFolder, "Config.xml"))
    End Sub

    Private Shared Function LogLines(Optional ByVal file As String = "log.txt") As String()
        Return System.IO.File.ReadAllLines(Path.Combine(AppFolder, "log", file))
    End Function

    Private Shared Function Archives() As String()
        Return Directory.GetFiles(Path.Combine(AppFolder, "log", "archive"))
    End Function

    Private Shared Sub Choose(ByVal combo As Control, ByVal text As String)
        ' The wrapper control holds the ComboBox among its children. FindStringExact returns -1
        ' for an unknown text, which clears the selection.
        Dim box As ComboBox = combo.Controls.OfType(Of ComboBox)().First()
        box.SelectedIndex = box.FindStringExact(text)
    End Sub

    <Fact>
    Public Sub SettingsAreSavedToConfigXmlAndTheMainWindowTurnsEnglishForGood()
        StartFresh()
        SetConfigValue("MaxLogfiles", "9")
        StoreProfile("1", "Office", "10.2.0.5", "255.255.0.0", "10.2.0.1")
        Dim main As frmMain = ShowMain()
        Dim shownDays As Integer

        Dim user As User = User.Does(AddressOf main.mnuConfig.PerformClick,
            New Action(Of Form)(Sub(window)
                                    Dim list As SenseListControl = ListOf(window)
                                    Box(list, "txtBackupfile").Text = "\Backup2"
                                    Box(list, "txtTempPath").Textbox.Focus()
                                    Choose(CType(list("availLangua"), Control), "English")
                                    Open(CType(list("MoreItem"), Control))
                                    Choose(CType(list("LogLevel"), Control), "Warnung")
                                    ' The value shown is read before it is overwritten, proving
                                    ' that the form loaded the 9 written to Config.xml.
                                    shownDays = list.Controls.OfType(Of SensePanelNumericItem)().First().Value
                                    list.Controls.OfType(Of SensePanelNumericItem)().First().Value = 7
                                    Box(list, "txtLogFileSize").Text = "500"
                                    Tap(list.Controls(0), 5)
                                    Press(CType(list("ButtonItem01"), Control))
                                End Sub), "OK", "OK", "OK")

        Assert.Equal(9, shownDays)
        ' The size 500 is refused first, yet the settings are then saved and the stored
        ' LogFileSize is 1000000, not 500.
        Assert.Equal({"Fehler: Bitte Eingabe prüfen (LogFileSize)", "Wlan Profiles: Gespeichert"}, user.Boxes)
        ' Backupfile gains ".xml", TempPath gains a trailing backslash, "Warnung" is stored as
        ' level 1, and English is stored as "en".
        Assert.Equal({"\Backup2.xml", "/tmp/WlanProfiles\", "en", "1", "7", "1000000"}, {"Backupfile", "TempPath", "GUILangua", "LogLevel", "MaxLogfiles", "LogFileSize"}.Select(Function(e) ConfigValue(e)))
        Assert.Equal({"New profile", "Settings", "Exit"}, {main.mnuProfil.Text, main.mnuConfig.Text, main.mnuExit.Text})
        Assert.Equal({"Other profiles", "Office/inactive"}, Rows(main))

        ' After the restart, the English texts must still come from Config.xml.
        Restart()
        main = ShowMain()
        Assert.Equal({"New profile", "Settings", "Exit"}, {main.mnuProfil.Text, main.mnuConfig.Text, main.mnuExit.Text})
        Assert.Equal({"Other profiles", "Office/inactive"}, Rows(main))
    End Sub

    <Fact>
    Public Sub SettingsWithAnEmptyBackupNameAreRefusedAndNothingIsSaved()
        StartFresh()
        Dim main As frmMain = ShowMain()
        Dim config As String = File.ReadAllText(Path.Combine(AppFolder, "Config.xml"))

        Dim user As User = User.Does(AddressOf main.mnuConfig.PerformClick,
            New Action(Of Form)(Sub(window)
                                    Dim list As SenseListControl = ListOf(window)
                                    Box(list, "txtBackupfile").Text = ""
                                    Choose(CType(list("availLangua"), Control), "English")
                                    Press(CType(list("ButtonItem01"), Control))
                                    CType(window, frmEditConf).mnuExit.PerformClick()
                                End Sub), "OK")

        Assert.Equal({"Fehler: Bitte Eingabe prüfen (Backupfile)"}, user.Boxes)
        ' The whole file must be unchanged after the refusal, and the main window stays German
        ' even though English was chosen.
        Assert.Equal(config, File.ReadAllText(Path.Combine(AppFolder, "Config.xml")))
        Assert.Equal("Neues Profil", main.mnuProfil.Text)
    End Sub

    <Fact>
    Public Sub StartWritesTraceLinesWithTimeLevelVersionCallerAndText()
        StartFresh()
        ShowMain()

        ' A line is a six-digit and a three-digit stamp, then the level, version, caller and text
        ' in brackets, with two spaces before the caller and before the text.
        Assert.Matches("^\d{6}-\d{3} \[TRC\] \[v1\.2\.4003\]  \[frmMain\]  \[Geladen\]$", LogLines()(0))
    End Sub

    <Fact>
    Public Sub LogTakesOnlyLevelsAtOrAboveTheConfiguredOne()
        StartFresh()
        ' At level 1, Debug is dropped while Warning and Exception are written as WRN and ERR.
        pubLogLevel = 1

        writetoFile("caller", "trace", myVars.TraceLevel.Debug)
        writetoFile("caller", "warning", myVars.TraceLevel.Warning)
        writetoFile("caller", "error", myVars.TraceLevel.Exception)

        ' Substring(11) skips the stamp: six digits, a dash, three digits and a space make 11
        ' characters.
        Assert.Equal({"[WRN] [v1.2.4003]  [caller]  [warning]", "[ERR] [v1.2.4003]  [caller]  [error]"}, LogLines().Select(Function(l) l.Substring(11)))
    End Sub

    <Fact>
    Public Sub LogPastItsSizeMovesToTheArchive()
        StartFresh()
        ' The second write pushes the log past 100. The third write then moves both earlier lines
        ' into one archive file and starts a new log holding only the third line.
        pubLogFileSize = 100

        writetoFile("caller", "first")
        writetoFile("caller", "second, past the size now")
        writetoFile("caller", "third")

        Assert.Equal(1, Archives().Length)
        ' The regex takes the text in the last bracket pair of each archived line.
        Assert.Equal({"first", "second, past the size now"}, File.ReadAllLines(Archives()(0)).Select(Function(l) Regex.Match(l, "\[(\w[^\]]*)\]$").Groups(1).Value))
        Assert.Equal(1, LogLines().Length)
    End Sub

    <Fact>
    Public Sub LogOfAnEarlierDayMovesToTheArchiveAndOldArchivesGo()
        StartFresh()
        writetoFile("caller", "yesterday")
        Dim log As String = Path.Combine(AppFolder, "log", "log.txt")
        ' Setting the log back one day makes the next write treat it as an earlier day's log.
        File.SetLastWriteTime(log, Date.Now.AddDays(-1))
        Dim old As String = Path.Combine(AppFolder, "log", "archive", "log-old.txt")
        File.WriteAllText(old, "old")
        File.SetLastWriteTime(old, Date.Now.AddDays(-7))

        writetoFile("caller", "today")

        ' The seven-day-old archive is deleted, and yesterday's log becomes the only archive.
        Assert.False(File.Exists(old))
        Assert.Equal(1, Archives().Length)
        Assert.EndsWith("[yesterday]", File.ReadAllText(Archives()(0)).Trim())
        Assert.Equal(1, LogLines().Length)
        Assert.EndsWith("[today]", LogLines()(0))
    End Sub

    <Fact>
    Public Sub ChangeLogListsTheFifteenReleasesNewestFirstAndBackClosesIt()
        StartFresh()
        Dim main As frmMain = ShowMain()
        Dim releases As New List(Of String)
        Dim notesFollow As Boolean = True

        User.Does(AddressOf main.mnuLog.PerformClick,
            New Action(Of Form)(Sub(window)
                                    Dim rows As Control() = ListOf(window).Controls.Cast(Of Control)().ToArray()
                                    For i As Integer = 0 To rows.Length - 1
                                        If TypeOf rows(i) Is SensePanelDividerItem Then
                                            releases.Add(rows(i).Text)
                                            ' Each divider must be followed by a row whose text
                                            ' starts with "-". rows(i + 1) assumes that a divider
                                            ' is never the last row.
                                            notesFollow = notesFollow AndAlso CType(rows(i + 1), SensePanelItem).PrimaryText.StartsWith("-")
                                        End If
                                    Next
                                    CType(window, frmLog).miBack.PerformClick()
                                End Sub))

        Assert.Equal(15, releases.Count)
        Assert.Equal("v1.2.4003", releases(0))
        Assert.Equal("v0.1.3738", releases(14))
        Assert.True(notesFollow)
        ' After miBack, only the main window is left open.
        Assert.Equal(1, Application.OpenForms.Count)
    End Sub

    <Fact>
    Public Sub AboutShowsTheYearAndTheVersion()
        StartFresh()
        Dim main As frmMain = ShowMain()

        Dim user As User = User.Does(AddressOf main.mnuAbout.PerformClick, "OK")

        ' The year is taken from the clock when the box is checked.
        Assert.StartsWith("Wlan Profiles v1.2.4003: (c)" & Now.ToString("yyyy") & " teltatec", user.Boxes.Single())
    End Sub

    <Fact>
    Public Sub StartWithAWrongLanguageFallsBackToGermanAndNamesTheSetting()
        StartFresh()
        SetConfigValue("GUILangua", "deu")

        Dim main As frmMain = Nothing
        Dim user As User = User.Does(Sub() main = ShowMain(), "OK")

        ' An unknown language code brings up one error box naming the setting, wrapped in CRLF
        ' line breaks, and the window falls back to German.
        Assert.Equal({"Fehler: " & vbCrLf & "Falscher Wert in Config.xml (Sprache)" & vbCrLf}, user.Boxes)
        Assert.Equal("Neues Profil", main.mnuProfil.Text)
    End Sub

    <Fact>
    Public Sub StartWithATagMissingFromLanguaXmlShowsTheErrorAndKeepsTagNames()
        StartFresh()
        Dim langua As XDocument = XDocument.Load(Path.Combine(AppFolder, "Langua.xml"))
        langua.Root.Element("Msg_LogConfig").Remove()
        langua.Save(Path.Combine(AppFolder, "Langua.xml"))

        Dim user As User = User.Does(Sub() ShowMain(), "OK")

        Assert.Single(user.Boxes)
        Assert.StartsWith("Ausnahme: ", user.Boxes(0))
        ' Loading still shows a single "Ausnahme" box. The text read before the missing tag is
        ' translated, while the missing tag and a later one keep their tag names.
        Assert.Equal({"Aktives Profil", "Msg_LogConfig", "Msg_PrimaryLogText"}, {pubMsg_Lang_active_Profil, pubMsg_Lang_LogConfig, pubMsg_Lang_PrimaryLogText})
    End Sub

    <Fact>
    Public Sub ConfigReadsGetTheirSeparatorAndEndingAndAMissingElementIsAdded()
        StartFresh()
        SetConfigValue("TempPath", "\tmp\WlanProfiles")
        SetConfigValue("Backupfile", "\Backup")
        SetConfigValue("MaxLogfiles", Nothing)

        ShowMain()

        ' The paths get their trailing separator and ".xml" ending, and the removed MaxLogfiles
        ' element is written back to the file with the value 5.
        Assert.Equal({"\tmp\WlanProfiles\", "\Backup.xml", "5"}, {pubTempPath, pubBackupfile, ConfigValue("MaxLogfiles")})
    End Sub

End Class

' Builds a scrollable change-history screen with the SenseSDK list control on a Windows CE device,
' and closes it from the back menu item. On load it writes a debug trace and publishes the form
' name to a shared variable. It then sets the localized back-menu text, tunes the list's
' scrolling, and fills the list between BeginUpdate and EndUpdate: one spacer panel, then fifteen
' pairs of a divider header and a text panel, newest entry first. Item heights are doubled on VGA
' screens. A failure during loading is logged at warning level and shown in a message box.
Imports System.Net.NetworkInformation
Imports System.Data.SqlClient
Imports System
Imports System.Xml
Imports System.Runtime.InteropServices

Imports Microsoft.WindowsCE.Forms

Public Class frmLog
    Inherits System.Windows.Forms.Form

#Region "Vars"
    Private _processEntireButton As Boolean = False
    ''' <summary>
    ''' Copied into ButtonAnimation of every text panel the load loop creates.
    ''' </summary>
    Private _buttonAnimation As Boolean = True
    ''' <summary>
    ''' Starts at -1 because the loop increments it before use, so the first divider gets index 0.
    ''' It is a field and is not reset, so the divider names shown below assume Load runs once per
    ''' form instance.
    ''' </summary>
    Private _itmCounter As Integer = -1
#End Region

#Region " Dim's "
    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub

#End Region

#Region " Screen "
    ''' <summary>
    ''' Returns the SenseSDK flag that reports whether the screen has VGA resolution.
    ''' </summary>
    Private Function _isVGA() As Boolean
        Return StedySoft.SenseSDK.DrawingCE.Resolution.ScreenIsVGA
    End Function

#End Region

#Region " Form "
    Private Sub frmLog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' pub variable beinhaltet den Namen dses Forms für die Writelogs übernahme (siehe unten)
        Try


            ' The form name is passed as the trace source, so log entries can be attributed to
            ' this screen.
            myFunctions.writetoFile(Me.Name, "frmLog_Load", myVars.TraceLevel.Debug)

            myVars.pubFormname = Me.Name

            ' The caption comes from a shared language variable, so it follows the language
            ' selected elsewhere in the program.
            miBack.Text = myVars.pubMi_Lang_Back

            ' Widgets initial setup.

            senseListCtrl.MinimumMovement = 15
            ' Kinetic scrolling settings for the SenseSDK list, set before items are added.
            senseListCtrl.ThreadSleep = 100
            senseListCtrl.Velocity = 0.9F
            senseListCtrl.Springback = 0.35F

            Dim myitm As StedySoft.SenseSDK.SensePanelItem

            ' Batches all additions so the list does not redraw after each AddItem. Clear empties
            ' the list first, so filling starts from nothing.
            senseListCtrl.BeginUpdate()
            senseListCtrl.Clear()

            ' add work panel
            myitm = New StedySoft.SenseSDK.SensePanelItem("WorkPanelItem")
            ' IIf returns an Object, which is converted when assigned to Height. VGA screens get
            ' 46 and others 23, the same two-to-one ratio used for every height below.
            myitm.Height = IIf(StedySoft.SenseSDK.DrawingCE.Resolution.ScreenIsVGA, 46, 23)
            senseListCtrl.AddItem(myitm)

            ' add normal panels
            For i As Integer = 15 To 1 Step -1

                ' The "0#" format pads to two digits, so i = 5 gives "PanelItem05" and i = 15
                ' gives "PanelItem15".
                myitm = New StedySoft.SenseSDK.SensePanelItem("PanelItem" & i.ToString("0#"))
                myitm.ButtonAnimation = _buttonAnimation
                myitm.PrimaryTextAlignment = StedySoft.SenseSDK.DrawingCE.SenseAPIs.SenseFont.PanelTextAlignment.TopCenter
                myitm.SecondaryTextAlignment = StedySoft.SenseSDK.DrawingCE.SenseAPIs.SenseFont.PanelTextAlignment.TopCenter
                myitm.ShowSeparator = False
                ' Default height for a panel with one or two text lines. The Select below raises
                ' it for longer entries.
                myitm.Height = IIf(StedySoft.SenseSDK.DrawingCE.Resolution.ScreenIsVGA, 80, 40)

                ' Because the loop counts down while this counts up, i = 15 yields "LogItem00" and
                ' i = 1 yields "LogItem14". Divider numbering therefore runs opposite to panel
                ' numbering.
                _itmCounter += 1

                ' Each case adds the divider header for one release and sets the matching panel
                ' text. Cases cover every value from 1 to 15, so every panel gets a header and
                ' text.
                Select Case i
                    Case 15
                        ' A taller override for an entry whose text has four vbCrLf-separated
                        ' lines.
                        myitm.Height = IIf(StedySoft.SenseSDK.DrawingCE.Resolution.ScreenIsVGA, 140, 70)
                        ' The divider is added before the panel is added below, so each header
                        ' appears directly above its text.
                        senseListCtrl.AddItem(New StedySoft.SenseSDK.SensePanelDividerItem("LogItem" & _itmCounter.ToString("0#"), "v1.2.4003"))
                        myitm.PrimaryText = "-Profilbearbeitung über 'ChildPanels'" & vbCrLf & "-Logfileeinstellungen über 'ChildPanels'" & vbCrLf & "-Optimierungen (startet etwas schneller)" & vbCrLf & "-Espanol (translator1), Polish (translator2)"
                    Case 14

                        senseListCtrl.AddItem(New StedySoft.SenseSDK.SensePanelDividerItem("LogItem" & _itmCounter.ToString("0#"), "v1.1.3968 (not released)"))
                        myitm.PrimaryText = "-neue Logfile Funktion" & vbCrLf & "-Optimierungen"
                    Case 13

                        senseListCtrl.AddItem(New StedySoft.SenseSDK.SensePanelDividerItem("LogItem" & _itmCounter.ToString("0#"), "v1.0.3960 (Final)"))
                        myitm.PrimaryText = "-Bugfixes"
                    Case 12
                        myitm.Height = IIf(StedySoft.SenseSDK.DrawingCE.Resolution.ScreenIsVGA, 120, 70)
                        senseListCtrl.AddItem(New StedySoft.SenseSDK.SensePanelDividerItem("LogItem" & _itmCounter.ToString("0#"), "v1.0.3872 (Final)"))
                        myitm.PrimaryText = "-Mehrsprachigkeit erweitert (Edit Profiles)" & vbCrLf & "-Autoscroll wenn Tastatur aktiviert wird" & vbCrLf & "-Bugfixes"
                    Case 11

                        senseListCtrl.AddItem(New StedySoft.SenseSDK.SensePanelDividerItem("LogItem" & _itmCounter.ToString("0#"), "v0.9.3859 (RC1)"))
                        myitm.PrimaryText = "-Bugfixes (Profil anlegen/bearbeiten)"
                    Case 10

                        myitm.Height = IIf(StedySoft.SenseSDK.DrawingCE.Resolution.ScreenIsVGA, 140, 80)
                        senseListCtrl.AddItem(New StedySoft.SenseSDK.SensePanelDividerItem("LogItem" & _itmCounter.ToString("0#"), "v0.9.3853 (RC1)"))
                        myitm.PrimaryText = "-GUI zum bearbeiten von config.xml" & vbCrLf & "-Bugfixes" & vbCrLf & "-neuer Paramater (Tempordner)" & vbCrLf & "-erstellen von Fehlerlogs(xml)"
                    Case 9

                        myitm.Height = IIf(StedySoft.SenseSDK.DrawingCE.Resolution.ScreenIsVGA, 140, 80)
                        senseListCtrl.AddItem(New StedySoft.SenseSDK.SensePanelDividerItem("LogItem" & _itmCounter.ToString("0#"), "v0.8.3840 (not released)"))
                        myitm.PrimaryText = "-neues Design (SenseSDK by libauthor)" & vbCrLf & "-Optimierungen" & vbCrLf & "-Bugfixes" & vbCrLf & "-Wifi_On-off.exe in Resources integriert"
                    Case 8

                        myitm.Height = IIf(StedySoft.SenseSDK.DrawingCE.Resolution.ScreenIsVGA, 140, 80)
                        senseListCtrl.AddItem(New StedySoft.SenseSDK.SensePanelDividerItem("LogItem" & _itmCounter.ToString("0#"), "v0.7.3838"))
                        myitm.PrimaryText = "-Mehrsprachigkeit (de/en)" & vbCrLf & "-openFile gegen openFolder getauscht" & vbCrLf & "-Bugfixes" & vbCrLf & "-Backupfilename variabel (config.xml)"
                    Case 7
                        senseListCtrl.AddItem(New StedySoft.SenseSDK.SensePanelDividerItem("LogItem" & _itmCounter.ToString("0#"), "v0.6.3821"))
                        myitm.PrimaryText = "-AktivInfo zeigt Adaptersettings" & vbCrLf & "-Anzeige aktuelle Einstellungen"
                    Case 6
                        senseListCtrl.AddItem(New StedySoft.SenseSDK.SensePanelDividerItem("LogItem" & _itmCounter.ToString("0#"), "v0.5.3807"))
                        myitm.PrimaryText = "-Im-/Exportfunktion"
                    Case 5
                        senseListCtrl.AddItem(New StedySoft.SenseSDK.SensePanelDividerItem("LogItem" & _itmCounter.ToString("0#"), "v0.4.3787"))
                        myitm.PrimaryText = "-Optimierungen" & vbCrLf & "-Bugfixes"
                    Case 4
                        senseListCtrl.AddItem(New StedySoft.SenseSDK.SensePanelDividerItem("LogItem" & _itmCounter.ToString("0#"), "v0.3.3742"))
                        myitm.PrimaryText = "-Optimierungen" & vbCrLf & "-löschen von Profilen"
                    Case 3
                        senseListCtrl.AddItem(New StedySoft.SenseSDK.SensePanelDividerItem("LogItem" & _itmCounter.ToString("0#"), "v0.2.3740"))
                        myitm.PrimaryText = "-Wlan Status wählbar" & vbCrLf & "-Bugfixes"
                    Case 2
                        senseListCtrl.AddItem(New StedySoft.SenseSDK.SensePanelDividerItem("LogItem" & _itmCounter.ToString("0#"), "v0.1.3739"))
                        myitm.PrimaryText = "-Kontextmenü-Fehler behoben" & vbCrLf & "-Bugfixes"
                    Case 1
                        senseListCtrl.AddItem(New StedySoft.SenseSDK.SensePanelDividerItem("LogItem" & _itmCounter.ToString("0#"), "v0.1.3738"))
                        myitm.PrimaryText = "-Mainrelease"

                End Select

                ' Runs after the Select, so the panel always follows the divider added for the
                ' same i.
                senseListCtrl.AddItem(myitm)
            Next

            ' Ends the batch so the list lays out and paints all 31 items at once: one spacer,
            ' fifteen dividers and fifteen panels.
            senseListCtrl.EndUpdate()

        Catch ex As Exception
            ' The method and form name are combined as the log source. Only the exception message
            ' is recorded, at warning level.
            myFunctions.writetoFile("frmLog_Load (" & Me.Name & ")", ex.Message, myVars.TraceLevel.Warning)
            ' The localized error caption comes from a shared variable. The body puts the method
            ' name directly before the exception message.
            StedySoft.SenseSDK.DrawingCE.SenseAPIs.SenseMessageBox.Show("frmLog_Load" & ex.Message, myVars.pubMsg_Lang_Error, StedySoft.SenseSDK.SenseMessageBoxButtons.OK)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Handles the back menu item. It writes a debug trace before closing, so the log shows when
    ''' the user left this screen.
    ''' </summary>
    Private Sub myExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miBack.Click
        myFunctions.writetoFile(Me.Name, "myExit_Click", myVars.TraceLevel.Debug)
        Me.Close()
    End Sub

End Class

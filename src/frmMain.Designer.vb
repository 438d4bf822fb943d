<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.senseHeaderCtrl = New StedySoft.SenseSDK.SenseHeaderControl
        Me.senseListCtrl = New StedySoft.SenseSDK.SenseListControl
        Me.cmMain = New System.Windows.Forms.ContextMenu
        Me.cmActive = New System.Windows.Forms.MenuItem
        Me.cmDelete = New System.Windows.Forms.MenuItem
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.mnuMainmenu = New System.Windows.Forms.MenuItem
        Me.mnuProfil = New System.Windows.Forms.MenuItem
        Me.mnuActiveStatus = New System.Windows.Forms.MenuItem
        Me.mnuExtra = New System.Windows.Forms.MenuItem
        Me.mnuImport = New System.Windows.Forms.MenuItem
        Me.mnuExport = New System.Windows.Forms.MenuItem
        Me.mnugetSettings = New System.Windows.Forms.MenuItem
        Me.mnuCurrentSettings = New System.Windows.Forms.MenuItem
        Me.mnuConfig = New System.Windows.Forms.MenuItem
        Me.mnuAdapterInfo = New System.Windows.Forms.MenuItem
        Me.mnuLog = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.sip = New Microsoft.WindowsCE.Forms.InputPanel(Me.components)
        Me.SuspendLayout()
        '
        'senseHeaderCtrl
        '
        Me.senseHeaderCtrl.Dock = System.Windows.Forms.DockStyle.Top
        Me.senseHeaderCtrl.Location = New System.Drawing.Point(0, 0)
        Me.senseHeaderCtrl.Name = "senseHeaderCtrl"
        Me.senseHeaderCtrl.Size = New System.Drawing.Size(240, 25)
        Me.senseHeaderCtrl.TabIndex = 1
        Me.senseHeaderCtrl.Text = "Wlan Profiles"
        '
        'senseListCtrl
        '
        Me.senseListCtrl.BackColor = System.Drawing.Color.Silver
        Me.senseListCtrl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.senseListCtrl.FocusedItem = Nothing
        Me.senseListCtrl.IsSecondaryScrollType = False
        Me.senseListCtrl.Location = New System.Drawing.Point(0, 25)
        Me.senseListCtrl.MinimumMovement = 15
        Me.senseListCtrl.Name = "senseListCtrl"
        Me.senseListCtrl.ShowScrollIndicator = True
        Me.senseListCtrl.Size = New System.Drawing.Size(240, 241)
        Me.senseListCtrl.Springback = 0.35!
        Me.senseListCtrl.TabIndex = 2
        Me.senseListCtrl.ThreadSleep = 100
        Me.senseListCtrl.TopIndex = 0
        Me.senseListCtrl.Velocity = 0.9!
        '
        'cmMain
        '
        Me.cmMain.MenuItems.Add(Me.cmActive)
        Me.cmMain.MenuItems.Add(Me.cmDelete)
        '
        'cmActive
        '
        Me.cmActive.Text = "Aktivieren"
        '
        'cmDelete
        '
        Me.cmDelete.Text = "Löschen"
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuExit)
        Me.mnuMain.MenuItems.Add(Me.mnuMainmenu)
        '
        'mnuExit
        '
        Me.mnuExit.Text = "Exit"
        '
        'mnuMainmenu
        '
        Me.mnuMainmenu.MenuItems.Add(Me.mnuProfil)
        Me.mnuMainmenu.MenuItems.Add(Me.mnuActiveStatus)
        Me.mnuMainmenu.MenuItems.Add(Me.mnuExtra)
        Me.mnuMainmenu.MenuItems.Add(Me.mnuConfig)
        Me.mnuMainmenu.MenuItems.Add(Me.mnuAdapterInfo)
        Me.mnuMainmenu.MenuItems.Add(Me.mnuLog)
        Me.mnuMainmenu.MenuItems.Add(Me.mnuAbout)
        Me.mnuMainmenu.Text = "Menü"
        '
        'mnuProfil
        '
        Me.mnuProfil.Text = "neues Profil"
        '
        'mnuActiveStatus
        '
        Me.mnuActiveStatus.Checked = True
        Me.mnuActiveStatus.Text = "Wlan aktiv"
        '
        'mnuExtra
        '
        Me.mnuExtra.MenuItems.Add(Me.mnuImport)
        Me.mnuExtra.MenuItems.Add(Me.mnuExport)
        Me.mnuExtra.MenuItems.Add(Me.mnugetSettings)
        Me.mnuExtra.MenuItems.Add(Me.mnuCurrentSettings)
        Me.mnuExtra.Text = "Extras"
        '
        'mnuImport
        '
        Me.mnuImport.Text = "Import"
        '
        'mnuExport
        '
        Me.mnuExport.Text = "Export"
        '
        'mnugetSettings
        '
        Me.mnugetSettings.Text = "getSettings"
        '
        'mnuCurrentSettings
        '
        Me.mnuCurrentSettings.Text = "aktuelle Einstellungen"
        '
        'mnuConfig
        '
        Me.mnuConfig.Text = "Einstellungen"
        '
        'mnuAdapterInfo
        '
        Me.mnuAdapterInfo.Text = "Info"
        '
        'mnuLog
        '
        Me.mnuLog.Text = "ChangeLog"
        '
        'mnuAbout
        '
        Me.mnuAbout.Text = "about"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.Silver
        Me.ClientSize = New System.Drawing.Size(240, 266)
        Me.Controls.Add(Me.senseListCtrl)
        Me.Controls.Add(Me.senseHeaderCtrl)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.mnuMain
        Me.Name = "frmMain"
        Me.Text = "Wlan Profiles"
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents senseHeaderCtrl As StedySoft.SenseSDK.SenseHeaderControl
    Private WithEvents senseListCtrl As StedySoft.SenseSDK.SenseListControl
    Friend WithEvents cmMain As System.Windows.Forms.ContextMenu
    Friend WithEvents cmActive As System.Windows.Forms.MenuItem
    Friend WithEvents cmDelete As System.Windows.Forms.MenuItem
    Friend WithEvents mnuProfil As System.Windows.Forms.MenuItem
    Friend WithEvents mnuActiveStatus As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExtra As System.Windows.Forms.MenuItem
    Friend WithEvents mnuImport As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExport As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCurrentSettings As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAdapterInfo As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLog As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMainmenu As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuConfig As System.Windows.Forms.MenuItem
    Friend WithEvents mnugetSettings As System.Windows.Forms.MenuItem
    Friend WithEvents sip As Microsoft.WindowsCE.Forms.InputPanel

End Class

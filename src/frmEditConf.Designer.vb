<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditConf
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditConf))
        Me.about = New System.Windows.Forms.MenuItem()
        Me.senseHeaderCtrl = New StedySoft.SenseSDK.SenseHeaderControl()
        Me.senseListCtrl = New StedySoft.SenseSDK.SenseListControl()
        Me.mnuMain = New System.Windows.Forms.MainMenu()
        Me.mnuExit = New System.Windows.Forms.MenuItem()
        Me.sip = New Microsoft.WindowsCE.Forms.InputPanel(Me.components)
        Me.SuspendLayout()
        '
        'about
        '
        Me.about.Text = "about"
        '
        'senseHeaderCtrl
        '
        Me.senseHeaderCtrl.Dock = System.Windows.Forms.DockStyle.Top
        Me.senseHeaderCtrl.Location = New System.Drawing.Point(0, 0)
        Me.senseHeaderCtrl.Name = "senseHeaderCtrl"
        Me.senseHeaderCtrl.Size = New System.Drawing.Size(240, 25)
        Me.senseHeaderCtrl.TabIndex = 4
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
        Me.senseListCtrl.Size = New System.Drawing.Size(240, 243)
        Me.senseListCtrl.Springback = 0.35!
        Me.senseListCtrl.TabIndex = 5
        Me.senseListCtrl.ThreadSleep = 100
        Me.senseListCtrl.TopIndex = 0
        Me.senseListCtrl.Velocity = 0.9!
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuExit)
        '
        'mnuExit
        '
        Me.mnuExit.Text = "Exit"
        '
        'frmEditConf
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.senseListCtrl)
        Me.Controls.Add(Me.senseHeaderCtrl)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.mnuMain
        Me.Name = "frmEditConf"
        Me.Text = "Wlan Profiles"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents about As System.Windows.Forms.MenuItem
    Private WithEvents senseHeaderCtrl As StedySoft.SenseSDK.SenseHeaderControl
    Private WithEvents senseListCtrl As StedySoft.SenseSDK.SenseListControl
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents sip As Microsoft.WindowsCE.Forms.InputPanel

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Background = New System.Windows.Forms.PictureBox()
        Me.InstallMods_lbl = New System.Windows.Forms.Label()
        Me.InstallModloader_lbl = New System.Windows.Forms.Label()
        Me.Info_lbl = New System.Windows.Forms.Label()
        Me.updatemanager_lbl = New System.Windows.Forms.Label()
        CType(Me.Background, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Background
        '
        Me.Background.Image = Global.MMM.My.Resources.Resources.TitleBG
        Me.Background.Location = New System.Drawing.Point(0, 0)
        Me.Background.Name = "Background"
        Me.Background.Size = New System.Drawing.Size(1024, 512)
        Me.Background.TabIndex = 0
        Me.Background.TabStop = False
        '
        'InstallMods_lbl
        '
        Me.InstallMods_lbl.BackColor = System.Drawing.Color.Lime
        Me.InstallMods_lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!)
        Me.InstallMods_lbl.Image = Global.MMM.My.Resources.Resources.Info
        Me.InstallMods_lbl.Location = New System.Drawing.Point(40, 40)
        Me.InstallMods_lbl.Name = "InstallMods_lbl"
        Me.InstallMods_lbl.Size = New System.Drawing.Size(282, 141)
        Me.InstallMods_lbl.TabIndex = 1
        Me.InstallMods_lbl.Text = "Install" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Mods"
        Me.InstallMods_lbl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'InstallModloader_lbl
        '
        Me.InstallModloader_lbl.BackColor = System.Drawing.Color.Lime
        Me.InstallModloader_lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!)
        Me.InstallModloader_lbl.Image = Global.MMM.My.Resources.Resources.Info
        Me.InstallModloader_lbl.Location = New System.Drawing.Point(402, 40)
        Me.InstallModloader_lbl.Name = "InstallModloader_lbl"
        Me.InstallModloader_lbl.Size = New System.Drawing.Size(282, 141)
        Me.InstallModloader_lbl.TabIndex = 2
        Me.InstallModloader_lbl.Text = "Install" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Modloader"
        Me.InstallModloader_lbl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Info_lbl
        '
        Me.Info_lbl.BackColor = System.Drawing.Color.Lime
        Me.Info_lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!)
        Me.Info_lbl.Image = Global.MMM.My.Resources.Resources.Info
        Me.Info_lbl.Location = New System.Drawing.Point(40, 222)
        Me.Info_lbl.Name = "Info_lbl"
        Me.Info_lbl.Size = New System.Drawing.Size(282, 141)
        Me.Info_lbl.TabIndex = 3
        Me.Info_lbl.Text = "Loading..."
        Me.Info_lbl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'updatemanager_lbl
        '
        Me.updatemanager_lbl.BackColor = System.Drawing.Color.Lime
        Me.updatemanager_lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!)
        Me.updatemanager_lbl.Image = Global.MMM.My.Resources.Resources.Info
        Me.updatemanager_lbl.Location = New System.Drawing.Point(402, 221)
        Me.updatemanager_lbl.Name = "updatemanager_lbl"
        Me.updatemanager_lbl.Size = New System.Drawing.Size(282, 141)
        Me.updatemanager_lbl.TabIndex = 4
        Me.updatemanager_lbl.Text = "Install / Update"
        Me.updatemanager_lbl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Form1
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(728, 406)
        Me.ControlBox = False
        Me.Controls.Add(Me.updatemanager_lbl)
        Me.Controls.Add(Me.Info_lbl)
        Me.Controls.Add(Me.InstallModloader_lbl)
        Me.Controls.Add(Me.InstallMods_lbl)
        Me.Controls.Add(Me.Background)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        CType(Me.Background, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Background As PictureBox
    Friend WithEvents InstallMods_lbl As Label
    Friend WithEvents InstallModloader_lbl As Label
    Friend WithEvents Info_lbl As Label
    Friend WithEvents updatemanager_lbl As Label
End Class

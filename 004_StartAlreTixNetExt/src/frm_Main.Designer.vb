<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frm_Main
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_Main))
        Me.ButtonAlreTixPfad = New System.Windows.Forms.Button()
        Me.ButtonTerminalServer = New System.Windows.Forms.Button()
        Me.ButtonApServerInstallPfad = New System.Windows.Forms.Button()
        Me.ButtonApServerUpdatePfad = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ButtonWordGeschlossen = New System.Windows.Forms.Button()
        Me.LabelUpdatesRunning = New System.Windows.Forms.Label()
        Me.LabelVersion = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'ButtonAlreTixPfad
        '
        Me.ButtonAlreTixPfad.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonAlreTixPfad.Location = New System.Drawing.Point(131, 23)
        Me.ButtonAlreTixPfad.Name = "ButtonAlreTixPfad"
        Me.ButtonAlreTixPfad.Size = New System.Drawing.Size(577, 40)
        Me.ButtonAlreTixPfad.TabIndex = 0
        Me.ButtonAlreTixPfad.Text = "Festlegen des AlreTix .Net Arbeitsplatz-Pfads"
        Me.ButtonAlreTixPfad.UseVisualStyleBackColor = True
        Me.ButtonAlreTixPfad.Visible = False
        '
        'ButtonTerminalServer
        '
        Me.ButtonTerminalServer.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonTerminalServer.Location = New System.Drawing.Point(131, 69)
        Me.ButtonTerminalServer.Name = "ButtonTerminalServer"
        Me.ButtonTerminalServer.Size = New System.Drawing.Size(577, 40)
        Me.ButtonTerminalServer.TabIndex = 1
        Me.ButtonTerminalServer.Text = "Festlegen ob der Arbeitsplatz an einen Terminalserver angeschlossen ist"
        Me.ButtonTerminalServer.UseVisualStyleBackColor = True
        Me.ButtonTerminalServer.Visible = False
        '
        'ButtonApServerInstallPfad
        '
        Me.ButtonApServerInstallPfad.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonApServerInstallPfad.Location = New System.Drawing.Point(131, 115)
        Me.ButtonApServerInstallPfad.Name = "ButtonApServerInstallPfad"
        Me.ButtonApServerInstallPfad.Size = New System.Drawing.Size(577, 40)
        Me.ButtonApServerInstallPfad.TabIndex = 2
        Me.ButtonApServerInstallPfad.Text = "Festlegen  des Server-Pfads von dem die Installation geholt wird"
        Me.ButtonApServerInstallPfad.UseVisualStyleBackColor = True
        Me.ButtonApServerInstallPfad.Visible = False
        '
        'ButtonApServerUpdatePfad
        '
        Me.ButtonApServerUpdatePfad.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonApServerUpdatePfad.Location = New System.Drawing.Point(131, 161)
        Me.ButtonApServerUpdatePfad.Name = "ButtonApServerUpdatePfad"
        Me.ButtonApServerUpdatePfad.Size = New System.Drawing.Size(577, 40)
        Me.ButtonApServerUpdatePfad.TabIndex = 3
        Me.ButtonApServerUpdatePfad.Text = "Festlegen  des Server-Pfads von dem die Updates geholt werden"
        Me.ButtonApServerUpdatePfad.UseVisualStyleBackColor = True
        Me.ButtonApServerUpdatePfad.Visible = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 2500
        '
        'ButtonWordGeschlossen
        '
        Me.ButtonWordGeschlossen.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonWordGeschlossen.Location = New System.Drawing.Point(131, 296)
        Me.ButtonWordGeschlossen.Name = "ButtonWordGeschlossen"
        Me.ButtonWordGeschlossen.Size = New System.Drawing.Size(577, 87)
        Me.ButtonWordGeschlossen.TabIndex = 5
        Me.ButtonWordGeschlossen.Text = "Bitte schliessen Sie Word und Outlook und  bestätigen Sie durch Drücken dieses Kn" &
    "opfes, dass Word und Outlook geschlossen sind."
        Me.ButtonWordGeschlossen.UseVisualStyleBackColor = True
        Me.ButtonWordGeschlossen.Visible = False
        '
        'LabelUpdatesRunning
        '
        Me.LabelUpdatesRunning.BackColor = System.Drawing.Color.Transparent
        Me.LabelUpdatesRunning.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LabelUpdatesRunning.Font = New System.Drawing.Font("Calibri", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.LabelUpdatesRunning.ForeColor = System.Drawing.Color.Black
        Me.LabelUpdatesRunning.Location = New System.Drawing.Point(241, 495)
        Me.LabelUpdatesRunning.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelUpdatesRunning.Name = "LabelUpdatesRunning"
        Me.LabelUpdatesRunning.Size = New System.Drawing.Size(378, 39)
        Me.LabelUpdatesRunning.TabIndex = 6
        Me.LabelUpdatesRunning.Text = "Updates werden gesucht"
        Me.LabelUpdatesRunning.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelVersion
        '
        Me.LabelVersion.BackColor = System.Drawing.Color.Transparent
        Me.LabelVersion.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LabelVersion.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.LabelVersion.ForeColor = System.Drawing.Color.DimGray
        Me.LabelVersion.Location = New System.Drawing.Point(241, 536)
        Me.LabelVersion.Name = "LabelVersion"
        Me.LabelVersion.Size = New System.Drawing.Size(378, 39)
        Me.LabelVersion.TabIndex = 7
        Me.LabelVersion.Text = "Version"
        Me.LabelVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frm_Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(236, Byte), Integer))
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ClientSize = New System.Drawing.Size(889, 622)
        Me.Controls.Add(Me.LabelVersion)
        Me.Controls.Add(Me.LabelUpdatesRunning)
        Me.Controls.Add(Me.ButtonWordGeschlossen)
        Me.Controls.Add(Me.ButtonApServerUpdatePfad)
        Me.Controls.Add(Me.ButtonApServerInstallPfad)
        Me.Controls.Add(Me.ButtonTerminalServer)
        Me.Controls.Add(Me.ButtonAlreTixPfad)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frm_Main"
        Me.Opacity = 0R
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "AlreTix Start"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ButtonAlreTixPfad As System.Windows.Forms.Button
    Friend WithEvents ButtonTerminalServer As Button
    Friend WithEvents ButtonApServerInstallPfad As Button
    Friend WithEvents ButtonApServerUpdatePfad As Button
    Friend WithEvents Timer1 As Timer
    Friend WithEvents ButtonWordGeschlossen As Button
    Friend WithEvents LabelUpdatesRunning As Label
    Friend WithEvents LabelVersion As Label
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFastConfig
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFastConfig))
        Me.OK_Button = New System.Windows.Forms.Button
        Me.cmdSkip = New System.Windows.Forms.Button
        Me.cmdSkipPlugin = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblAct = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.optDrücken = New System.Windows.Forms.RadioButton
        Me.optDrückenHalten = New System.Windows.Forms.RadioButton
        Me.optHalten = New System.Windows.Forms.RadioButton
        Me.optLoslassen = New System.Windows.Forms.RadioButton
        Me.cmdZurück = New System.Windows.Forms.Button
        Me.optDrückenLoslassen = New System.Windows.Forms.RadioButton
        Me.cmdOutHandler = New System.Windows.Forms.Button
        Me.chkForAllFBs = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Location = New System.Drawing.Point(342, 205)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(110, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "Schließen"
        '
        'cmdSkip
        '
        Me.cmdSkip.Location = New System.Drawing.Point(228, 205)
        Me.cmdSkip.Name = "cmdSkip"
        Me.cmdSkip.Size = New System.Drawing.Size(108, 23)
        Me.cmdSkip.TabIndex = 2
        Me.cmdSkip.Text = "Weiter >>"
        Me.cmdSkip.UseVisualStyleBackColor = True
        '
        'cmdSkipPlugin
        '
        Me.cmdSkipPlugin.Location = New System.Drawing.Point(12, 205)
        Me.cmdSkipPlugin.Name = "cmdSkipPlugin"
        Me.cmdSkipPlugin.Size = New System.Drawing.Size(110, 23)
        Me.cmdSkipPlugin.TabIndex = 3
        Me.cmdSkipPlugin.Text = "Plugin überspringen"
        Me.cmdSkipPlugin.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(446, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Bitte drücken Sie eine Taste auf Ihrer Fernbedienung, um sie folgendem Ereignis z" & _
            "uzuordnen:"
        '
        'lblAct
        '
        Me.lblAct.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAct.Location = New System.Drawing.Point(12, 22)
        Me.lblAct.Name = "lblAct"
        Me.lblAct.Size = New System.Drawing.Size(308, 62)
        Me.lblAct.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(9, 84)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(446, 43)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = resources.GetString("Label2.Text")
        '
        'optDrücken
        '
        Me.optDrücken.AutoSize = True
        Me.optDrücken.Checked = True
        Me.optDrücken.Location = New System.Drawing.Point(12, 130)
        Me.optDrücken.Name = "optDrücken"
        Me.optDrücken.Size = New System.Drawing.Size(66, 17)
        Me.optDrücken.TabIndex = 5
        Me.optDrücken.TabStop = True
        Me.optDrücken.Text = "Drücken"
        Me.optDrücken.UseVisualStyleBackColor = True
        '
        'optDrückenHalten
        '
        Me.optDrückenHalten.AutoSize = True
        Me.optDrückenHalten.Location = New System.Drawing.Point(84, 130)
        Me.optDrückenHalten.Name = "optDrückenHalten"
        Me.optDrückenHalten.Size = New System.Drawing.Size(103, 17)
        Me.optDrückenHalten.TabIndex = 6
        Me.optDrückenHalten.Text = "Drücken+Halten"
        Me.optDrückenHalten.UseVisualStyleBackColor = True
        '
        'optHalten
        '
        Me.optHalten.AutoSize = True
        Me.optHalten.Location = New System.Drawing.Point(193, 130)
        Me.optHalten.Name = "optHalten"
        Me.optHalten.Size = New System.Drawing.Size(56, 17)
        Me.optHalten.TabIndex = 7
        Me.optHalten.Text = "Halten"
        Me.optHalten.UseVisualStyleBackColor = True
        '
        'optLoslassen
        '
        Me.optLoslassen.AutoSize = True
        Me.optLoslassen.Location = New System.Drawing.Point(255, 130)
        Me.optLoslassen.Name = "optLoslassen"
        Me.optLoslassen.Size = New System.Drawing.Size(72, 17)
        Me.optLoslassen.TabIndex = 8
        Me.optLoslassen.Text = "Loslassen"
        Me.optLoslassen.UseVisualStyleBackColor = True
        '
        'cmdZurück
        '
        Me.cmdZurück.Location = New System.Drawing.Point(128, 205)
        Me.cmdZurück.Name = "cmdZurück"
        Me.cmdZurück.Size = New System.Drawing.Size(94, 23)
        Me.cmdZurück.TabIndex = 4
        Me.cmdZurück.Text = "<< Zurück"
        Me.cmdZurück.UseVisualStyleBackColor = True
        '
        'optDrückenLoslassen
        '
        Me.optDrückenLoslassen.AutoSize = True
        Me.optDrückenLoslassen.Location = New System.Drawing.Point(333, 130)
        Me.optDrückenLoslassen.Name = "optDrückenLoslassen"
        Me.optDrückenLoslassen.Size = New System.Drawing.Size(119, 17)
        Me.optDrückenLoslassen.TabIndex = 9
        Me.optDrückenLoslassen.Text = "Drücken+Loslassen"
        Me.optDrückenLoslassen.UseVisualStyleBackColor = True
        '
        'cmdOutHandler
        '
        Me.cmdOutHandler.Location = New System.Drawing.Point(12, 176)
        Me.cmdOutHandler.Name = "cmdOutHandler"
        Me.cmdOutHandler.Size = New System.Drawing.Size(440, 23)
        Me.cmdOutHandler.TabIndex = 10
        Me.cmdOutHandler.Text = "Outpuhandler einstellen (keiner eingestellt)"
        Me.cmdOutHandler.UseVisualStyleBackColor = True
        '
        'chkForAllFBs
        '
        Me.chkForAllFBs.AutoSize = True
        Me.chkForAllFBs.Location = New System.Drawing.Point(12, 153)
        Me.chkForAllFBs.Name = "chkForAllFBs"
        Me.chkForAllFBs.Size = New System.Drawing.Size(225, 17)
        Me.chkForAllFBs.TabIndex = 11
        Me.chkForAllFBs.Text = "Ereignis für alle Fernbedienungen erstellen"
        Me.chkForAllFBs.UseVisualStyleBackColor = True
        '
        'frmFastConfig
        '
        Me.AcceptButton = Me.cmdSkip
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(464, 243)
        Me.Controls.Add(Me.chkForAllFBs)
        Me.Controls.Add(Me.cmdOutHandler)
        Me.Controls.Add(Me.optDrückenLoslassen)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.cmdZurück)
        Me.Controls.Add(Me.cmdSkip)
        Me.Controls.Add(Me.optLoslassen)
        Me.Controls.Add(Me.optHalten)
        Me.Controls.Add(Me.cmdSkipPlugin)
        Me.Controls.Add(Me.optDrückenHalten)
        Me.Controls.Add(Me.optDrücken)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblAct)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFastConfig"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Schnellkonfiguration"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents cmdSkip As System.Windows.Forms.Button
    Friend WithEvents cmdSkipPlugin As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblAct As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents optDrücken As System.Windows.Forms.RadioButton
    Friend WithEvents optDrückenHalten As System.Windows.Forms.RadioButton
    Friend WithEvents optHalten As System.Windows.Forms.RadioButton
    Friend WithEvents optLoslassen As System.Windows.Forms.RadioButton
    Friend WithEvents cmdZurück As System.Windows.Forms.Button
    Friend WithEvents optDrückenLoslassen As System.Windows.Forms.RadioButton
    Friend WithEvents cmdOutHandler As System.Windows.Forms.Button
    Friend WithEvents chkForAllFBs As System.Windows.Forms.CheckBox

End Class

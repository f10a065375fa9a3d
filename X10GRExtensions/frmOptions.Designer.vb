<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptions))
        Me.cmdGNMBConfig = New System.Windows.Forms.Button()
        Me.cmdFastConfig = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdManipulateDefinitions = New System.Windows.Forms.Button()
        Me.cmdOldFBPluginImport = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.numSMSTastaturReleaseTime = New System.Windows.Forms.NumericUpDown()
        Me.GroupBox1.SuspendLayout()
        CType(Me.numSMSTastaturReleaseTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdGNMBConfig
        '
        Me.cmdGNMBConfig.Location = New System.Drawing.Point(12, 12)
        Me.cmdGNMBConfig.Name = "cmdGNMBConfig"
        Me.cmdGNMBConfig.Size = New System.Drawing.Size(268, 23)
        Me.cmdGNMBConfig.TabIndex = 0
        Me.cmdGNMBConfig.Text = "GetNumber- und MsgBox -Ersatz konfigurieren"
        Me.cmdGNMBConfig.UseVisualStyleBackColor = True
        '
        'cmdFastConfig
        '
        Me.cmdFastConfig.Location = New System.Drawing.Point(12, 41)
        Me.cmdFastConfig.Name = "cmdFastConfig"
        Me.cmdFastConfig.Size = New System.Drawing.Size(268, 23)
        Me.cmdFastConfig.TabIndex = 1
        Me.cmdFastConfig.Text = "FastConfigurationTool öffnen"
        Me.cmdFastConfig.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(12, 183)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(268, 23)
        Me.cmdClose.TabIndex = 2
        Me.cmdClose.Text = "Schließen"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdManipulateDefinitions
        '
        Me.cmdManipulateDefinitions.Location = New System.Drawing.Point(12, 99)
        Me.cmdManipulateDefinitions.Name = "cmdManipulateDefinitions"
        Me.cmdManipulateDefinitions.Size = New System.Drawing.Size(268, 23)
        Me.cmdManipulateDefinitions.TabIndex = 3
        Me.cmdManipulateDefinitions.Text = "Zielfernbedienung von Definitionen ändern"
        Me.cmdManipulateDefinitions.UseVisualStyleBackColor = True
        '
        'cmdOldFBPluginImport
        '
        Me.cmdOldFBPluginImport.Location = New System.Drawing.Point(12, 70)
        Me.cmdOldFBPluginImport.Name = "cmdOldFBPluginImport"
        Me.cmdOldFBPluginImport.Size = New System.Drawing.Size(268, 23)
        Me.cmdOldFBPluginImport.TabIndex = 4
        Me.cmdOldFBPluginImport.Text = "Aus altem Fernbedienungsplugin importieren"
        Me.cmdOldFBPluginImport.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(166, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "SMSTastatur Auslösedauer in ms:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.numSMSTastaturReleaseTime)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 128)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(268, 49)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Diverse Einstellungen"
        '
        'numSMSTastaturReleaseTime
        '
        Me.numSMSTastaturReleaseTime.Location = New System.Drawing.Point(178, 19)
        Me.numSMSTastaturReleaseTime.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.numSMSTastaturReleaseTime.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numSMSTastaturReleaseTime.Name = "numSMSTastaturReleaseTime"
        Me.numSMSTastaturReleaseTime.Size = New System.Drawing.Size(84, 20)
        Me.numSMSTastaturReleaseTime.TabIndex = 6
        Me.numSMSTastaturReleaseTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.numSMSTastaturReleaseTime.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'frmOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 219)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdOldFBPluginImport)
        Me.Controls.Add(Me.cmdManipulateDefinitions)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdFastConfig)
        Me.Controls.Add(Me.cmdGNMBConfig)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmOptions"
        Me.Text = "GRExtensions - Optionen"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.numSMSTastaturReleaseTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdGNMBConfig As System.Windows.Forms.Button
    Friend WithEvents cmdFastConfig As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdManipulateDefinitions As System.Windows.Forms.Button
    Friend WithEvents cmdOldFBPluginImport As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents numSMSTastaturReleaseTime As System.Windows.Forms.NumericUpDown
End Class

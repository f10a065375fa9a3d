<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDefinitionTransformer
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDefinitionTransformer))
        Me.lblFB = New System.Windows.Forms.Label
        Me.cmdZielfernbedienung = New System.Windows.Forms.Button
        Me.lstDefinitions = New System.Windows.Forms.CheckedListBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmdAll = New System.Windows.Forms.Button
        Me.cmdNone = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.OK_Button = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblFB
        '
        Me.lblFB.AutoSize = True
        Me.lblFB.Location = New System.Drawing.Point(151, 17)
        Me.lblFB.Name = "lblFB"
        Me.lblFB.Size = New System.Drawing.Size(110, 13)
        Me.lblFB.TabIndex = 0
        Me.lblFB.Text = "Alle Fernbedienungen"
        '
        'cmdZielfernbedienung
        '
        Me.cmdZielfernbedienung.Location = New System.Drawing.Point(12, 12)
        Me.cmdZielfernbedienung.Name = "cmdZielfernbedienung"
        Me.cmdZielfernbedienung.Size = New System.Drawing.Size(133, 23)
        Me.cmdZielfernbedienung.TabIndex = 1
        Me.cmdZielfernbedienung.Text = "Neue Zielfernbedienung"
        Me.cmdZielfernbedienung.UseVisualStyleBackColor = True
        '
        'lstDefinitions
        '
        Me.lstDefinitions.FormattingEnabled = True
        Me.lstDefinitions.Location = New System.Drawing.Point(15, 59)
        Me.lstDefinitions.Name = "lstDefinitions"
        Me.lstDefinitions.Size = New System.Drawing.Size(414, 214)
        Me.lstDefinitions.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(266, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Definitionen, deren Ereignisse verändert werden sollen:"
        '
        'cmdAll
        '
        Me.cmdAll.Location = New System.Drawing.Point(15, 279)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(75, 28)
        Me.cmdAll.TabIndex = 7
        Me.cmdAll.Text = "Alle"
        Me.cmdAll.UseVisualStyleBackColor = True
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(96, 279)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(75, 28)
        Me.cmdNone.TabIndex = 6
        Me.cmdNone.Text = "Keine"
        Me.cmdNone.UseVisualStyleBackColor = True
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(362, 279)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 28)
        Me.Cancel_Button.TabIndex = 5
        Me.Cancel_Button.Text = "Schließen"
        '
        'OK_Button
        '
        Me.OK_Button.Location = New System.Drawing.Point(228, 279)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(128, 28)
        Me.OK_Button.TabIndex = 4
        Me.OK_Button.Text = "Ereignisse verändern"
        '
        'frmDefinitionTransformer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(442, 321)
        Me.Controls.Add(Me.cmdAll)
        Me.Controls.Add(Me.cmdNone)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lstDefinitions)
        Me.Controls.Add(Me.cmdZielfernbedienung)
        Me.Controls.Add(Me.lblFB)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmDefinitionTransformer"
        Me.Text = "Ereignisse manipulieren"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblFB As System.Windows.Forms.Label
    Friend WithEvents cmdZielfernbedienung As System.Windows.Forms.Button
    Friend WithEvents lstDefinitions As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents cmdNone As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents OK_Button As System.Windows.Forms.Button
End Class

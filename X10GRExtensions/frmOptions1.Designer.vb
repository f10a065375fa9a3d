<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptions1))
        Me.cboNummernEingabe = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.chkMsgBoxErsatz = New System.Windows.Forms.CheckBox
        Me.cmdSchließen = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cboNummernEingabe
        '
        Me.cboNummernEingabe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNummernEingabe.FormattingEnabled = True
        Me.cboNummernEingabe.Items.AddRange(New Object() {"Deaktiviert", "Windows-Fenster", "InfoAnzeige"})
        Me.cboNummernEingabe.Location = New System.Drawing.Point(161, 49)
        Me.cboNummernEingabe.Name = "cboNummernEingabe"
        Me.cboNummernEingabe.Size = New System.Drawing.Size(99, 21)
        Me.cboNummernEingabe.TabIndex = 15
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(146, 13)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "Alternative Nummerneingabe:"
        '
        'chkMsgBoxErsatz
        '
        Me.chkMsgBoxErsatz.Location = New System.Drawing.Point(12, 12)
        Me.chkMsgBoxErsatz.Name = "chkMsgBoxErsatz"
        Me.chkMsgBoxErsatz.Size = New System.Drawing.Size(248, 31)
        Me.chkMsgBoxErsatz.TabIndex = 13
        Me.chkMsgBoxErsatz.Text = "Msgbox verwenden, die mit der Fernbedienung gesteuert werden kann."
        Me.chkMsgBoxErsatz.UseVisualStyleBackColor = True
        '
        'cmdSchließen
        '
        Me.cmdSchließen.Location = New System.Drawing.Point(12, 80)
        Me.cmdSchließen.Name = "cmdSchließen"
        Me.cmdSchließen.Size = New System.Drawing.Size(248, 22)
        Me.cmdSchließen.TabIndex = 16
        Me.cmdSchließen.Text = "Schließen"
        Me.cmdSchließen.UseVisualStyleBackColor = True
        '
        'frmOptions1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(274, 114)
        Me.Controls.Add(Me.cmdSchließen)
        Me.Controls.Add(Me.cboNummernEingabe)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.chkMsgBoxErsatz)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmOptions1"
        Me.Text = "GRE GetNumber/MsgBox"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cboNummernEingabe As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkMsgBoxErsatz As System.Windows.Forms.CheckBox
    Friend WithEvents cmdSchließen As System.Windows.Forms.Button
End Class

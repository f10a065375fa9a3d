<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdate
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUpdate))
        Me.chkDownloading = New System.Windows.Forms.CheckBox()
        Me.cmdSchließen = New System.Windows.Forms.Button()
        Me.chkFinish = New System.Windows.Forms.CheckBox()
        Me.chkFullyDownloaded = New System.Windows.Forms.CheckBox()
        Me.lblFile = New System.Windows.Forms.Label()
        Me.chkNoUpAviable = New System.Windows.Forms.CheckBox()
        Me.chkDownInfo = New System.Windows.Forms.CheckBox()
        Me.chkConn = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'chkDownloading
        '
        Me.chkDownloading.AutoCheck = False
        Me.chkDownloading.AutoSize = True
        Me.chkDownloading.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDownloading.Location = New System.Drawing.Point(12, 58)
        Me.chkDownloading.Name = "chkDownloading"
        Me.chkDownloading.Size = New System.Drawing.Size(219, 17)
        Me.chkDownloading.TabIndex = 20
        Me.chkDownloading.Text = "Es sind Updates verfügbar, lade herunter"
        Me.chkDownloading.UseVisualStyleBackColor = True
        '
        'cmdSchließen
        '
        Me.cmdSchließen.Location = New System.Drawing.Point(12, 163)
        Me.cmdSchließen.Name = "cmdSchließen"
        Me.cmdSchließen.Size = New System.Drawing.Size(313, 34)
        Me.cmdSchließen.TabIndex = 19
        Me.cmdSchließen.Text = "Den Updater schließen"
        Me.cmdSchließen.UseVisualStyleBackColor = True
        '
        'chkFinish
        '
        Me.chkFinish.AutoCheck = False
        Me.chkFinish.AutoSize = True
        Me.chkFinish.Location = New System.Drawing.Point(12, 140)
        Me.chkFinish.Name = "chkFinish"
        Me.chkFinish.Size = New System.Drawing.Size(175, 17)
        Me.chkFinish.TabIndex = 18
        Me.chkFinish.Text = "UpdateVorgang abgeschlossen"
        Me.chkFinish.UseVisualStyleBackColor = True
        '
        'chkFullyDownloaded
        '
        Me.chkFullyDownloaded.AutoCheck = False
        Me.chkFullyDownloaded.AutoSize = True
        Me.chkFullyDownloaded.Location = New System.Drawing.Point(12, 94)
        Me.chkFullyDownloaded.Name = "chkFullyDownloaded"
        Me.chkFullyDownloaded.Size = New System.Drawing.Size(219, 17)
        Me.chkFullyDownloaded.TabIndex = 16
        Me.chkFullyDownloaded.Text = "Alle Updates vollständig heruntergeladen"
        Me.chkFullyDownloaded.UseVisualStyleBackColor = True
        '
        'lblFile
        '
        Me.lblFile.AutoSize = True
        Me.lblFile.Location = New System.Drawing.Point(28, 78)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(197, 13)
        Me.lblFile.TabIndex = 15
        Me.lblFile.Text = "Im Moment wird heruntergeladen: Nichts"
        '
        'chkNoUpAviable
        '
        Me.chkNoUpAviable.AutoCheck = False
        Me.chkNoUpAviable.AutoSize = True
        Me.chkNoUpAviable.Location = New System.Drawing.Point(12, 117)
        Me.chkNoUpAviable.Name = "chkNoUpAviable"
        Me.chkNoUpAviable.Size = New System.Drawing.Size(180, 17)
        Me.chkNoUpAviable.TabIndex = 13
        Me.chkNoUpAviable.Text = "Es sind keine Updates verfügbar"
        Me.chkNoUpAviable.UseVisualStyleBackColor = True
        '
        'chkDownInfo
        '
        Me.chkDownInfo.AutoCheck = False
        Me.chkDownInfo.AutoSize = True
        Me.chkDownInfo.Location = New System.Drawing.Point(12, 35)
        Me.chkDownInfo.Name = "chkDownInfo"
        Me.chkDownInfo.Size = New System.Drawing.Size(270, 17)
        Me.chkDownInfo.TabIndex = 12
        Me.chkDownInfo.Text = "Lade Datei mit Informationen über Updates herunter"
        Me.chkDownInfo.UseVisualStyleBackColor = True
        '
        'chkConn
        '
        Me.chkConn.AutoCheck = False
        Me.chkConn.AutoSize = True
        Me.chkConn.Location = New System.Drawing.Point(12, 12)
        Me.chkConn.Name = "chkConn"
        Me.chkConn.Size = New System.Drawing.Size(209, 17)
        Me.chkConn.TabIndex = 11
        Me.chkConn.Text = "Verbinde zum Sellevex-UpdateServer"
        Me.chkConn.UseVisualStyleBackColor = True
        '
        'frmUpdate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(337, 211)
        Me.Controls.Add(Me.chkDownloading)
        Me.Controls.Add(Me.cmdSchließen)
        Me.Controls.Add(Me.chkFinish)
        Me.Controls.Add(Me.chkFullyDownloaded)
        Me.Controls.Add(Me.lblFile)
        Me.Controls.Add(Me.chkNoUpAviable)
        Me.Controls.Add(Me.chkDownInfo)
        Me.Controls.Add(Me.chkConn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmUpdate"
        Me.Text = "X10Receiver.NET Updater"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkDownloading As System.Windows.Forms.CheckBox
    Friend WithEvents cmdSchließen As System.Windows.Forms.Button
    Friend WithEvents chkFinish As System.Windows.Forms.CheckBox
    Friend WithEvents chkFullyDownloaded As System.Windows.Forms.CheckBox
    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents chkNoUpAviable As System.Windows.Forms.CheckBox
    Friend WithEvents chkDownInfo As System.Windows.Forms.CheckBox
    Friend WithEvents chkConn As System.Windows.Forms.CheckBox
End Class

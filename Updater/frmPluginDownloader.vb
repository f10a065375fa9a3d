Imports System.Net
Imports System.IO
Imports System.Xml

''' <summary>
''' Main window for listing, deleting and downloading plugin DLLs. Two parallel pairs are kept
''' aligned by index: LocalFiles with lstLocalPlugins, and RemoteFiles with lstRemotePlugins. The
''' server list is downloaded on load.
''' </summary>
Public Class frmPluginDownloader
    ''' <summary>
    ''' One entry from the server's file list. Any version part whose attribute is missing stays 0,
    ''' and a missing file name stays Nothing.
    ''' </summary>
    Private Structure StrucFileOnServer
        Public FileName As String
        Public VMajor As Integer
        Public VMinor As Integer
        Public VBuild As Integer
        Public VPrivate As Integer
    End Structure
    ''' <summary>
    ''' Indexed in step with lstLocalPlugins.Items. cmdLöschen_Click and
    ''' lstLocalPlugins_SelectedIndexChanged rely on that alignment, and GetLocalFiles rebuilds both
    ''' together.
    ''' </summary>
    Private LocalFiles As New List(Of FileInfo)
    Private PluginFolder As New DirectoryInfo(Application.StartupPath & "\Plugins")
    ''' <summary>
    ''' Scratch copy of the server's XML list. It is deleted before each download and again after
    ''' parsing.
    ''' </summary>
    Private TempFile As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\X10Receiver.NET\Files.info"
    ''' <summary>
    ''' A single WebClient used for every download. All calls on it are synchronous, so the UI
    ''' blocks while they run.
    ''' </summary>
    Private Downloader As New System.Net.WebClient
    ''' <summary>
    ''' Indexed in step with lstRemotePlugins.Items, because LoadInfos adds to both in the same
    ''' order.
    ''' </summary>
    Private RemoteFiles As New List(Of StrucFileOnServer)
    ''' <summary>
    ''' Set by the close button so that FormClosing does not ask the restart question a second time.
    ''' </summary>
    Private RestartAsked As Boolean

    ''' <summary>
    ''' Asks whether to launch the main executable from the startup folder, adding a backslash only
    ''' when the path lacks one. The flag is set before Close because Close raises FormClosing,
    ''' which checks it.
    ''' </summary>
    Private Sub cmdSchließen_Click(sender As System.Object, e As System.EventArgs) Handles cmdSchließen.Click
        If MessageBox.Show("Soll der X10Receiver wieder gestartet werden?", "X10Receiver.NET nun starten?", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
            If Application.StartupPath.EndsWith("\") Then
                Process.Start(Application.StartupPath & "X10Receiver.NET.exe")
            Else
                Process.Start(Application.StartupPath & "\X10Receiver.NET.exe")
            End If
        End If
        RestartAsked = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the local list from the top level of the Plugins folder, excluding the two shared
    ''' interface DLLs. If the folder is missing, GetFiles throws, the error is shown, and the list
    ''' stays empty.
    ''' </summary>
    Private Sub GetLocalFiles()

        lblStatus.Text = "Lade aktuell installierte Plugins"
        LocalFiles.Clear()
        lstLocalPlugins.Items.Clear()
        Try
            LocalFiles.AddRange(PluginFolder.GetFiles("*.dll", SearchOption.TopDirectoryOnly))
            ' The For bound is fixed when the loop starts, so after removals the Exit For check
            ' below ends the loop once Count is reached. For example, with [a, Interop.X10.dll,
            ' b]: i=1 removes the entry and steps back to 0, then the Next step moves to b at
            ' index 1, and the loop exits at 2 >= 2.
            For i As Integer = 0 To LocalFiles.Count - 1
                If LocalFiles.Item(i).Exists And LocalFiles.Item(i).Name <> "Interop.X10.dll" And LocalFiles.Item(i).Name <> "X10Interfaces.dll" Then
                    lstLocalPlugins.Items.Add(LocalFiles.Item(i).Name)
                Else
                    LocalFiles.RemoveAt(i)
                    i -= 1
                End If
                If i + 1 >= LocalFiles.Count Then Exit For
            Next
        Catch ex As System.Exception
            ErrorOccured(ex)
        End Try

        ' Deleting is only possible while at least one plugin is listed.
        If LocalFiles.Count = 0 Then
            cmdLöschen.Enabled = False
        Else
            cmdLöschen.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Reads the XML list, turning each File element's attributes into an entry. Core application
    ''' files are left out. Returns True only when at least one entry remains.
    ''' </summary>
    Private Function LoadInfos() As Boolean
        Dim XmlReader As XmlTextReader = Nothing
        Try
            XmlReader = New XmlTextReader(TempFile)
            With XmlReader
                While .Read
                    Select Case .NodeType
                        Case XmlNodeType.Element
                            Select Case .Name
                                Case "File"
                                    Dim F As New StrucFileOnServer
                                    While .MoveToNextAttribute
                                        Select Case .Name
                                            Case "Filename"
                                                F.FileName = .Value
                                            Case "Major"
                                                ' The attribute text is converted implicitly to
                                                ' Integer. Non-numeric text throws, which lands in
                                                ' the Catch and returns False.
                                                F.VMajor = .Value
                                            Case "Minor"
                                                F.VMinor = .Value
                                            Case "Build"
                                                F.VBuild = .Value
                                            Case "Private"
                                                F.VPrivate = .Value
                                        End Select
                                    End While
                                    If F.FileName <> "X10Receiver.NET.exe" _
                                        And F.FileName <> "Interop.X10.dll" _
                                        And F.FileName <> "Updater.exe" _
                                        And F.FileName <> "PluginDownloader.exe" _
                                        And F.FileName <> "X10Interfaces.dll" _
                                        Then
                                        RemoteFiles.Add(F)
                                        lstRemotePlugins.Items.Add(F.FileName)
                                    End If
                            End Select
                    End Select
                End While
                .Close()
            End With
            If RemoteFiles.Count = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As System.Exception
            ' The reader may still be open if parsing failed partway through, so it is closed here
            ' before returning.
            If XmlReader IsNot Nothing Then XmlReader.Close()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the selected plugin after confirmation.
    ''' </summary>
    Private Sub cmdLöschen_Click(sender As System.Object, e As System.EventArgs) Handles cmdLöschen.Click

        If lstLocalPlugins.SelectedIndex = -1 Then Exit Sub
        lblStatus.Text = "Lösche " & lstLocalPlugins.Text
        If MessageBox.Show("Wollen Sie das lokale Plugin """ & lstLocalPlugins.Text & """ wirklich löschen?", "Wirklich löschen?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' All three removals use SelectedIndex. The list item is removed last because removing
            ' it changes the selection.
            LocalFiles.Item(lstLocalPlugins.SelectedIndex).Delete()
            LocalFiles.RemoveAt(lstLocalPlugins.SelectedIndex)
            lstLocalPlugins.Items.RemoveAt(lstLocalPlugins.SelectedIndex)
        End If
        If LocalFiles.Count = 0 Then
            cmdLöschen.Enabled = False
        End If
        lblStatus.Text = "Bereit"

    End Sub

    ''' <summary>
    ''' Covers every other way of closing, including the Me.Close calls in the load handler when the
    ''' list cannot be fetched or is empty.
    ''' </summary>
    Private Sub frmPluginDownloader_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If RestartAsked = False Then
            If MessageBox.Show("Soll der X10Receiver wieder gestartet werden?", "X10Receiver.NET nun starten?", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                If Application.StartupPath.EndsWith("\") Then
                    Process.Start(Application.StartupPath & "X10Receiver.NET.exe")
                Else
                    Process.Start(Application.StartupPath & "\X10Receiver.NET.exe")
                End If
            End If
        End If
    End Sub

    Private Sub frmPluginDownloader_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        ' Shown before the blocking download so the status label is visible while the list loads.
        Me.Show()
        GetLocalFiles()
        lblStatus.Text = "Lade Liste der verfügbaren Plugins"
        ' The old list is removed first so that a failed download cannot leave a stale file for
        ' LoadInfos to read.
        If My.Computer.FileSystem.FileExists(TempFile) Then My.Computer.FileSystem.DeleteFile(TempFile)
        Try
            Downloader.DownloadFile("http://v1.pluginserver.example/plugins/update.php?Serial=" & GetCurrentSerial(), TempFile)
        Catch
            MessageBox.Show("Fehler beim Herstellen der Internetverbindung zum Lannozoserver")
            Me.Close()
            Exit Sub
        End Try
        lblStatus.Text = "Werte Liste der verfügbaren Plugins aus"
        If LoadInfos() = False Then
            MessageBox.Show("Es sind keine neuen Plugins zum Download vorhanden")
            System.IO.File.Delete(TempFile)
            Me.Close()
            Exit Sub
        End If
        System.IO.File.Delete(TempFile)
        lblStatus.Text = "Bereit"

    End Sub

    ''' <summary>
    ''' Reads the serial from HKCU\Software under the vendor subkey's ValidationSystems key,
    ''' creating both keys when the vendor key is absent. If the value does not exist, GetValue
    ''' returns Nothing.
    ''' </summary>
    Function GetCurrentSerial() As String

        Dim key As Microsoft.Win32.RegistryKey
        key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software").OpenSubKey("Lannozo")
        If key Is Nothing Then
            ' The first OpenSubKey opened Software read-only, so it is reopened writable in order
            ' to create the subkeys.
            key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True).CreateSubKey("Lannozo")
            key.CreateSubKey("ValidationSystems")
        End If
        Return key.OpenSubKey("ValidationSystems").GetValue("X10Receiver.NET-Serial")

    End Function

    Private Sub ErrorOccured(ByRef ex As System.Exception)
        MessageBox.Show("Es ist ein Fehler aufgetreten: " & ex.Message, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' Replaces LocalFilePath with the named file from the plugins path on the server. Errors are
    ''' reported here and not rethrown, so callers check afterwards whether the file exists.
    ''' </summary>
    Private Sub Download(ByVal RemoteFileName As String, ByVal LocalFilePath As String)
        Try
            If My.Computer.FileSystem.FileExists(LocalFilePath) Then
                My.Computer.FileSystem.DeleteFile(LocalFilePath)
            End If
            Downloader.DownloadFile("https://v1.pluginserver.example/plugins/" & RemoteFileName, LocalFilePath)
        Catch EX As WebException
            ' The web error's message, status, data count, remote name and local path each appear
            ' in their own input box, one after another.
            InputBox("", , EX.Message)
            InputBox("", , EX.Status.ToString)
            InputBox("", , EX.Data.Count)
            InputBox("", , RemoteFileName)
            InputBox("", , LocalFilePath)
        Catch ex As System.Exception
            ErrorOccured(ex)
        End Try
    End Sub

    ''' <summary>
    ''' First fetches the list of DLLs the selected plugin requires, then downloads the plugin
    ''' itself, and finally reloads the local list.
    ''' </summary>
    Private Sub cmdDownload_Click(sender As System.Object, e As System.EventArgs) Handles cmdDownload.Click

        If lstRemotePlugins.SelectedIndex = -1 Then Exit Sub
        lblStatus.Text = "Lade " & lstRemotePlugins.Text & " herunter"
        Dim LocalFile As FileInfo
        With RemoteFiles.Item(lstRemotePlugins.SelectedIndex)
            Try
                Dim RequiredFiles As String = Downloader.DownloadString("https://v1.pluginserver.example/plugins/requireddlls.calculate.php?ForDLL=" & lstRemotePlugins.Text)
                ' The server answers with the literal "none" or with comma-separated names. For
                ' example, "a.dll,b.dll" is displayed as "a.dll, b.dll" and then split into two
                ' names.
                If RequiredFiles <> "none" Then
                    If MessageBox.Show("Die folgenden Dateien werden von " & lstRemotePlugins.Text & " benötigt: " & RequiredFiles.Replace(",", ", ") & ". Wollen Sie sie ebenfalls herunterladen?", "Benötigte Dateien herunterladen?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        Dim FileNames As String() = RequiredFiles.Split(","c)

                        For i As Integer = 0 To FileNames.Length - 1
                            ' Each required name is used only when it resolves inside Plugins and
                            ' is not already present, so existing files are never overwritten.
                            If IsInPluginFolder(FileNames(i)) AndAlso Not System.IO.File.Exists(Application.StartupPath & "\Plugins\" & FileNames(i)) Then
                                Downloader.DownloadFile("https://v1.pluginserver.example/plugins/" & FileNames(i), Application.StartupPath & "\Plugins\" & FileNames(i))
                                MessageBox.Show(FileNames(i) & " wurde erfolgreich heruntergeladen.")
                            End If
                        Next
                    End If
                End If
            Catch ex As System.Exception
                ErrorOccured(ex)
            End Try
            If Not IsInPluginFolder(.FileName) Then
                MessageBox.Show("Der Download schlug fehl")
                lblStatus.Text = "Bereit"
                Exit Sub
            End If
            LocalFile = New FileInfo(Application.StartupPath & "\Plugins\" & .FileName)
            If LocalFile.Exists Then LocalFile.Delete()
            Download(.FileName, LocalFile.FullName)
            ' A FileInfo caches its state, so Refresh is needed before checking Exists to see the
            ' result of Download.
            LocalFile.Refresh()
        End With
        If LocalFile.Exists = False Then
            MessageBox.Show("Der Download schlug fehl")
            lblStatus.Text = "Bereit"
            Exit Sub
        End If
        GetLocalFiles()
        lblStatus.Text = "Bereit"
    End Sub

    ''' <summary>
    ''' Resolves the name against the Plugins folder with GetFullPath, which collapses "..". For
    ''' example, with StartupPath C:\App, "x\..\a.dll" becomes C:\App\Plugins\a.dll and passes,
    ''' while "..\a.dll" resolves outside the folder and fails.
    ''' </summary>
    Private Function IsInPluginFolder(ByVal FileName As String) As Boolean
        Try
            Dim BasePath As String = Path.GetFullPath(Application.StartupPath & "\Plugins\")
            Dim FullPath As String = Path.GetFullPath(Application.StartupPath & "\Plugins\" & FileName)
            ' The length test rejects an empty name, which resolves to the Plugins folder itself.
            Return FullPath.Length > BasePath.Length AndAlso FullPath.StartsWith(BasePath, StringComparison.OrdinalIgnoreCase)
        Catch
            ' Names that GetFullPath rejects, such as ones with invalid path characters, count as
            ' outside the folder.
            Return False
        End Try
    End Function

    Private Sub lstLocalPlugins_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles lstLocalPlugins.SelectedIndexChanged

        If lstLocalPlugins.SelectedIndex = -1 Then
            lblLocVersion.Text = "Version:"
            Exit Sub
        End If
        ' Shows the file version stored in the DLL on disk, which can be Nothing when the file has
        ' none.
        lblLocVersion.Text = "Version: " & FileVersionInfo.GetVersionInfo(LocalFiles.Item(lstLocalPlugins.SelectedIndex).FullName).FileVersion
        ' When a server entry has the same file name, it is selected too so the two versions can
        ' be compared.
        If lstRemotePlugins.Items.Contains(lstLocalPlugins.SelectedItem) Then lstRemotePlugins.SelectedItem = lstLocalPlugins.SelectedItem

    End Sub

    Private Sub lstRemotePlugins_DoubleClick(sender As System.Object, e As System.EventArgs) Handles lstRemotePlugins.DoubleClick

        cmdDownload.PerformClick()

    End Sub

    Private Sub lstRemotePlugins_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles lstRemotePlugins.SelectedIndexChanged

        If lstRemotePlugins.SelectedIndex = -1 Then
            lblRemVersion.Text = "Version:"
            Exit Sub
        End If
        lblRemVersion.Text = "Version: " & RemoteFiles.Item(lstRemotePlugins.SelectedIndex).VMajor & "." & RemoteFiles.Item(lstRemotePlugins.SelectedIndex).VMinor & "." & RemoteFiles.Item(lstRemotePlugins.SelectedIndex).VBuild & "." & RemoteFiles.Item(lstRemotePlugins.SelectedIndex).VPrivate
        ' Mirrors the local list's handler, selecting the installed copy with the same name when
        ' there is one.
        If lstLocalPlugins.Items.Contains(lstRemotePlugins.SelectedItem) Then lstLocalPlugins.SelectedItem = lstRemotePlugins.SelectedItem

    End Sub

End Class

Imports System.Xml
Imports System.Xml.XmlReader
Imports System.IO
Imports System.Collections.Generic
Imports System.Net
Imports Microsoft.Win32
Imports System.Diagnostics
''' <summary>
''' A progress form that checks the server for newer versions of the installed plug-in DLLs and main
''' program files, downloads them, and checks a box for each finished step. DoUpdate runs
''' UpdatesAvailable, then DownloadUpdates, then shows the form modally; closing it may start the
''' main program.
''' </summary>
Public Class frmUpdate

    Private strTempFile As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\X10Receiver.NET\Files.info"
    Private Downloader As New WebClient
    ''' <summary>
    ''' Read only by FormClosing; while False, closing the form offers to start the main program.
    ''' </summary>
    Private DontStartX10 As Boolean = False

    Overloads Sub DoUpdate(ByVal xDontStart As Boolean)
        DontStartX10 = xDontStart
        DoUpdate()
    End Sub
    ''' <summary>
    ''' Everything runs on the UI thread, so each step bolds its checkbox and calls DoEvents to
    ''' repaint before the blocking call. Entry 0 of the list from UpdatesAvailable is a status code
    ''' ("ok" or an error code), and the file names follow it.
    ''' </summary>
    Overloads Sub DoUpdate()
        Try
            Show()
            BringToFront()
            Activate()
            chkBold(chkConn)
            chkBold(chkDownInfo)
            Application.DoEvents()
            Dim li As List(Of String) = UpdatesAvailable()


            chkUnBold(chkConn)
            chkConn.Checked = True
            chkDownInfo.Checked = True
            Application.DoEvents()
            chkUnBold(chkDownInfo)
            If li(0) = "ok" Then
                li.RemoveAt(0)
                If li.Count = 0 Then
                    chkNoUpAviable.Checked = True
                Else
                    chkBold(chkDownloading)
                    If li.Contains("Updater.exe") Then
                        li.Remove("Updater.exe")
                    End If
                    DownloadUpdates(li)
                    chkUnBold(chkDownloading)
                    chkDownloading.Checked = True
                End If
            Else
                ' "invalidserial" and "error" are texts the server sent instead of XML; the other
                ' codes are set by UpdatesAvailable itself.
                Select Case li(0)
                    Case "invalidserial" : MessageBox.Show("Fehler beim Update: ungültiger Serial")
                    Case "parsingerror" : MessageBox.Show("Fehler beim Parsen der Updateliste")
                    Case "error" : MessageBox.Show("Fehler beim Update")
                    Case "downloaderror" : MessageBox.Show("Downloadfehler beim Update")
                    Case Else : MessageBox.Show("Unbekannter Fehler beim Update: " & li(0))
                End Select
            End If
            chkFinish.Checked = True
            Application.DoEvents()

            ' ShowDialog throws on a form that is already visible, so the form is hidden and then
            ' reopened modally until the user closes it.
            Visible = False
            TopMost = True
            Me.ShowDialog()
        Catch ex As Exception
            MsgBox("Fehler beim Update: " & vbNewLine & GetLongExString(ex))
        End Try
    End Sub
    ''' <summary>
    ''' Lists type, message, stack trace, source and each Data entry as key =&gt; value, then
    ''' recurses into InnerException, wrapping each nested report in START and ENDE markers, so the
    ''' innermost level ends with "Keine InnerException".
    ''' </summary>
    Public Shared Function GetLongExString(ByVal Ex As Exception) As String
        If Ex Is Nothing Then Return "Ex was Nothing (in GetLongExString())"
        Dim strRC As String
        strRC = "Exception:" & vbNewLine & _
            "Typ: " & Ex.GetType.Name & vbNewLine & _
            "Message: " & Ex.Message & vbNewLine & _
            "StackTrace: " & Ex.StackTrace.ToString & vbNewLine & _
            "Source: " & Ex.Source & vbNewLine

        If Ex.Data.Count = 0 Then
            strRC &= "Keine Daten in .Data vorhanden" & vbNewLine
        Else
            strRC &= "Daten in .Data: " & vbNewLine
            Dim Key As Object
            For Each Key In Ex.Data.Keys
                strRC &= Key.ToString & " => " & Ex.Data.Item(Key).ToString & vbNewLine
            Next
        End If
        If Ex.InnerException Is Nothing Then
            strRC &= "Keine InnerException"
        Else
            strRC &= "================ InnerException START ================" & vbNewLine
            strRC &= GetLongExString(Ex.InnerException) & vbNewLine
            strRC &= "================ InnerException ENDE ================="
        End If

        Return strRC
    End Function
    ''' <summary>
    ''' Maps each installed file name to its version: every DLL directly in Plugins, plus the main
    ''' program and X10Interfaces.dll. It then fetches the server's XML list and returns, after the
    ''' status entry, the names whose server version is higher.
    ''' </summary>
    Function UpdatesAvailable() As List(Of String)
        Dim tli As New List(Of String)
        tli.Add("ok")
        Dim fvi As New Dictionary(Of String, FileVersionInfo)
        For Each fileName As String In Directory.GetFiles(ProgramFolder & "\Plugins", "*.dll", SearchOption.TopDirectoryOnly)
            fvi.Add(Path.GetFileName(fileName), FileVersionInfo.GetVersionInfo(fileName))
        Next
        fvi.Add("X10Receiver.NET.exe", FileVersionInfo.GetVersionInfo(ProgramFolder & "\X10Receiver.NET.exe"))
        fvi.Add("X10Interfaces.dll", FileVersionInfo.GetVersionInfo(ProgramFolder & "\X10Interfaces.dll"))
        Dim XMLFile As String = SettingsFolder & "\Files.info"
        Dim web As New Net.WebClient
        ' Removing the old copy makes the existence check below reflect only this download.
        If File.Exists(XMLFile) Then File.Delete(XMLFile)
        Try
            ' Trim drops hyphens only at both ends, so "-AB-CD-" is sent as "AB-CD"; a failed
            ' request yields "downloaderror" instead of throwing.
            web.DownloadFile("http://v1.updateserver.example/plugins/update.php?Serial=" & GetCurrentSerial.Trim("-"c), XMLFile)
        Catch
            tli(0) = "downloaderror"
            Return tli
        End Try
        If Not File.Exists(XMLFile) Then tli(0) = "downloaderror" : Return tli
        Dim xr As New XmlTextReader(XMLFile)
        Dim fn As String
        Dim localVer As FileVersionInfo
        Dim major, minor, build, privat As Integer
        Try
            With xr
                Do While .Read()
                    If .NodeType = XmlNodeType.Element AndAlso .Name = "File" Then
                        fn = .GetAttribute("Filename")
                        ' Listed files that are not installed here are ignored, so only existing
                        ' files get updated.
                        If fvi.ContainsKey(fn) Then
                            localVer = fvi(fn)
                            ' A non-numeric attribute throws InvalidCastException, which the Catch
                            ' below handles like unreadable XML.
                            major = CType(.GetAttribute("Major"), Integer)
                            minor = CType(.GetAttribute("Minor"), Integer)
                            build = CType(.GetAttribute("Build"), Integer)
                            privat = CType(.GetAttribute("Private"), Integer)
                            If Not tli.Contains(fn) Then
                                If major > localVer.FileMajorPart Then
                                    tli.Add(fn)
                                    Continue Do
                                End If
                                If minor > localVer.FileMinorPart And _
                                major = localVer.FileMajorPart Then
                                    tli.Add(fn)
                                    Continue Do
                                End If
                                If build > localVer.FileBuildPart And _
                                major = localVer.FileMajorPart And _
                                minor = localVer.FileMinorPart Then
                                    tli.Add(fn)
                                    Continue Do
                                End If
                                If privat > localVer.FilePrivatePart And _
                                major = localVer.FileMajorPart And _
                                minor = localVer.FileMinorPart And _
                                build = localVer.FileBuildPart Then
                                    tli.Add(fn)
                                    Continue Do
                                End If
                            End If
                        End If
                    End If
                Loop
                .Close()
                Return tli
            End With

        Catch ex As Exception When TypeOf ex Is XmlException OrElse TypeOf ex Is InvalidCastException

            Try
                xr.Close()
            Catch
            End Try
            Dim FehlerMeldung As String = File.ReadAllText(XMLFile)
            If FehlerMeldung = "invalidserial" Or FehlerMeldung = "error" Then
                tli(0) = FehlerMeldung
                Return tli
            Else
                tli(0) = "parsingerror"
                Return tli
            End If

        End Try
    End Function

    ''' <summary>
    ''' Clears read-only on the startup and Plugins folders, then downloads each name in order,
    ''' overwriting local files: the three fixed names go into the startup folder and all others
    ''' into Plugins. The first failed download throws and skips the rest.
    ''' </summary>
    Private Sub DownloadUpdates(ByVal Files As List(Of String))
        Dim ApplDirInfo As New DirectoryInfo(Application.StartupPath)
        ' Subtracting is correct only because the check proves the bit is set; subtracting an
        ' unset bit would change other attributes.
        If (ApplDirInfo.Attributes And IO.FileAttributes.ReadOnly) <> 0 Then ApplDirInfo.Attributes -= IO.FileAttributes.ReadOnly
        Dim PluginInfo As New DirectoryInfo(Application.StartupPath & "\Plugins")
        If (PluginInfo.Attributes And IO.FileAttributes.ReadOnly) <> 0 Then PluginInfo.Attributes -= IO.FileAttributes.ReadOnly
        PluginInfo = Nothing
        Application.DoEvents()
        For Each File As String In Files
            lblFile.Text = "Im Moment wird heruntergeladen: " & File
            Application.DoEvents()
            Select Case File
                Case "PluginDownloader.exe", "X10Interfaces.dll", "X10Receiver.NET.exe"
                    Downloader.DownloadFile("https://v1.updateserver.example/plugins/" & File, ApplDirInfo.FullName & "\" & File)
                Case Else
                    Downloader.DownloadFile("https://v1.updateserver.example/plugins/" & File, ApplDirInfo.FullName & "\Plugins\" & File)
            End Select
        Next
        Application.DoEvents()
        chkFullyDownloaded.Checked = True
    End Sub

    ''' <summary>
    ''' Replaces the font with a bold copy of the same family and size; chkUnBold restores regular
    ''' style the same way.
    ''' </summary>
    Private Sub chkBold(ByRef chkCheckbox As CheckBox)
        chkCheckbox.Font = New Font(chkCheckbox.Font, FontStyle.Bold)
    End Sub
    Private Sub chkUnBold(ByRef chkCheckbox As CheckBox)
        chkCheckbox.Font = New Font(chkCheckbox.Font, FontStyle.Regular)
    End Sub


    ''' <summary>
    ''' Reads the value X10Receiver.NET-Serial under the current user's Software key; if the first
    ''' subkey is missing, the subkeys are created with write access first.
    ''' </summary>
    Function GetCurrentSerial() As String
        Dim bsVerkey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software") _
            .OpenSubKey("Lannozo")
        If bsVerkey Is Nothing Then _
        bsVerkey = Registry.CurrentUser.OpenSubKey("Software", True) _
            .CreateSubKey("Lannozo") _
            .CreateSubKey("ValidationSystems")
        Dim bsValKey As RegistryKey = bsVerkey.OpenSubKey("ValidationSystems")
        Return CStr(bsValKey.GetValue("X10Receiver.NET-Serial"))
    End Function

    Private Sub cmdSchließen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSchließen.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Handles every close, including the title-bar button, so unless DontStartX10 is set the user
    ''' is asked each time; Yes starts the main program with -manuallyupdated.
    ''' </summary>
    Private Sub frmUpdate_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If DontStartX10 = False Then
            If MessageBox.Show("Soll der X10Receiver jetzt gestartet werden", "X10Receiver.NET nun starten?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Process.Start(Application.StartupPath & "\X10Receiver.NET.exe", "-manuallyupdated")
            End If
        End If
    End Sub
End Class

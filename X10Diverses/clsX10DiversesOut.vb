' Provides output actions for a plugin host: playing and stopping sounds, showing the formatted
' current time, starting programs or shell commands, waiting, pumping messages, killing processes
' by name, and a few internal functions. The host hands over its IHost through LoadPlugin and
' lists the actions with GetActionList, where an array index is the ActionID. When an action is
' configured, CatchAddinfo asks the user for its parameter and fills AdditionalInformation and
' Description. At run time, ExecuteAction reads that same string back and interprets it according
' to the ActionID. Sound actions share one MCI device alias, X10RecNet, which is opened by actions
' 1 and 2 and closed by action 3 and by UnloadPlugin. Two further classes derive from
' clsABOutputHandler and supply a yes/no check, two event descriptions and a prompt for their
' parameter.
Imports X10Interfaces
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

''' <summary>
'''Ausgabe-Plugin für diverse Anwendungen.
'''Diese Klasse ist ein konkretes Plugin das das Interface IOutput implementiert.
''' </summary>
Public Class clsX10DiversesOut
    Implements IOutput

    ''' <summary>
    ''' Nachfolgend einige Funktionen, die hier als API-Calls nötig sind.
    ''' </summary>
    <DllImport("winmm.dll", EntryPoint:="mciSendStringA")> _
    Private Shared Function mciSendstring(ByVal lpstrCommand As String, ByVal lpstrReturnString As String, ByVal uReturnLength As Integer, ByVal hwndCallback As Integer) As Integer
    End Function
    ''' <summary>
    ''' The Windows API writes the 8.3 short form of lpszLongPath into the caller's buffer. It
    ''' returns the length of that form without the terminating null, or 0 on failure.
    ''' </summary>
    Declare Function GetShortPathName Lib "kernel32" Alias "GetShortPathNameA" (ByVal lpszLongPath As String, ByVal lpszShortPath As String, ByVal cchBuffer As Integer) As Integer
    ''' <summary>
    ''' Ermittelt über die API die kurze Variante eines Dateinamens.
    ''' </summary>
    ''' <param name="DateiName">Eine Datei mit langem Namen</param>
    ''' <returns>Die Datei-8.3-Variante</returns>
    Private Function GetShortFileName(ByVal DateiName As String) As String
        Dim shortpath As String
        Dim ret As Integer

        ' Preallocates 255 null characters as the buffer the API writes into, and passes that same
        ' size as cchBuffer.
        shortpath = New String(CChar(vbNullChar), 255)
        ret = GetShortPathName(DateiName, shortpath, 255)
        ' Cuts the buffer down to the returned length so the trailing nulls are dropped; for
        ' example, ret = 24 keeps the first 24 characters. A failed call returns 0 and so yields
        ' an empty string.
        Return Left$(shortpath, ret)
    End Function

    ''' <summary>
    ''' Gibt den Namen des Plugins zurück (diverse [X10Diverses]).
    ''' </summary>
    ''' <remarks>Plugin-Name (Property)</remarks>
    Public ReadOnly Property PluginName() As String Implements IOutput.PluginName
        Get
            Return "Diverses"
        End Get
    End Property

    ''' <summary>
    ''' Gibt die PluginID zurück (17).
    ''' </summary>
    ''' <remarks>Liefert die ID zurück, die das Plugin von allen Low-Level-Plugins kennzeichnet</remarks>
    Public ReadOnly Property PluginID() As Integer Implements IOutput.PluginID
        Get
            Return 17
        End Get
    End Property

    ''' <summary>
    ''' Gibt an, welche Aktionen vom Plugin unterstützt werden.
    ''' </summary>
    ''' <returns>Die Namen der Aktionen als Text</returns>
    Public Function GetActionList() As String() Implements IOutput.GetActionList
        ' Upper bound 12 gives 13 entries. Each index is the ActionID that CatchAddinfo and
        ' ExecuteAction handle in their Select Case, so reordering the entries changes which code
        ' runs for a listed name.
        Dim myReturn(12) As String
        'Die Actionliste hier besorgen
        'zu übergebene Actionidenifier
        myReturn(0) = "Nichts unternehmen"
        myReturn(1) = "Sound abspielen"
        myReturn(2) = "Sound abspielen (Loop)"
        myReturn(3) = "Soundwiedergabe stoppen"
        myReturn(4) = "Datum und Uhrzeit anzeigen"
        myReturn(5) = "Anwendung ausführen"
        myReturn(6) = "Shellbefehl ausführen"
        myReturn(7) = "Andere Programme weiterarbeiten lassen (Doevents)"
        myReturn(8) = "Prozess 50 ms anhalten (Kurz warten)"
        myReturn(9) = "Prozess xx ms anhalten"
        myReturn(10) = "Shellbefehl mit Parameter"
        myReturn(11) = "Anderen Prozess beenden (Kill)"
        myReturn(12) = "Lannozointern (do not use)"

        Return myReturn
    End Function


    ''' <summary>
    ''' Gibt zurück ob das Plugin eine Optionsdialog zur Verfügung stellt
    ''' </summary>
    Public ReadOnly Property HasOptionWindow() As Boolean Implements IOutput.HasOptionWindow
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Wird dann aufgerufen, wenn der Benutzer an diesem Plugin irgendwas machen will
    ''' </summary>
    Public Sub ShowOptions() Implements IOutput.ShowOptions
        'Hier könnte man einen Optionsdialog aufrufen, im Normalfall (default) jedoch nichts tun
    End Sub

    ''' <summary>
    ''' Shared, so every instance sees the host passed to the last LoadPlugin call. UnloadPlugin
    ''' clears it, and only the internal action 12 in ExecuteAction reads it.
    ''' </summary>
    Public Shared Host As IHost

    ''' <summary>
    ''' Wird vom Hauptprogramm zu Beginn aufgerufen und gibt dem Plugin einen Zeiger auf das Hauptprogramm.
    ''' </summary>
    ''' <param name="mHost">Zeiger auf das Hauptprogramm</param>
    Public Sub LoadPlugin(ByRef mHost As IHost) Implements IOutput.LoadPlugin
        Host = mHost
    End Sub

    ''' <summary>
    ''' Wird vom Hauptprogramm kurz nach dem Start aufgerufen und erfragt
    ''' den Typ des Plugins. Gibt an, ob es ein High-Level oder ein Low-Level-Event ist.
    ''' </summary>
    ''' <remarks>Eine konstante EnumPluginType</remarks>
    Public ReadOnly Property PluginType() As EnumPluginType Implements IOutput.PluginType
        Get
            Return EnumPluginType.OutputPlugin
        End Get
    End Property

    ''' <summary>
    ''' Wird aufgerufen, wenn das Plugin aus dem Speicher entfernt wird
    ''' </summary>
    Public Sub UnloadPlugin() Implements IOutput.UnloadPlugin
        ' Releases the shared MCI alias so a playing or looping sound stops before the plugin goes
        ' away. The return code is ignored, so closing an alias that was never opened has no
        ' visible effect.
        mciSendstring("close X10RecNet", 0, 0, 0)
        Host = Nothing
    End Sub


    ''' <summary>
    ''' Fragt die Zusatzinformationen zu einer Aktion ab und legt deren Beschreibung fest.
    ''' </summary>
    ''' <param name="TheAction">Plugin-interne ActionID und Name</param>
    ''' <param name="IsEdit">Gibt an, ob ein neuer Add-Info gesucht wird oder ob beim Editieren eine vorhandene Add-Info vorgespannt wird</param>
    ''' <returns>True, falls AdditionalInformation gefüllt werden soll, ansonsten false</returns>
    Public Function CatchAddinfo(ByRef TheAction As StrucAction, ByVal IsEdit As Boolean) As Boolean Implements IOutput.CatchAddinfo
        ' Every branch either returns True after setting Description, and usually
        ' AdditionalInformation, or returns False when the user cancels or enters something
        ' unusable. Unknown IDs fall through to Case Else and return False.
        Select Case TheAction.ActionID
            Case 0
                'keine weiteren Parameter nötig
                TheAction.AdditionalInformation = ""
                TheAction.Description = "Nichts unternehmen"
                Return True
            ' AdditionalInformation is left as it is here, because ExecuteAction does not read it
            ' for action 3.
            Case 3
                TheAction.Description = "Soundwiedergabe stoppen"
                Return True
            Case 1, 2
                'Soundfile
                Using dialog As New OpenFileDialog
                    With dialog
                        .CheckFileExists = True
                        .CheckPathExists = True
                        .Filter = "Alle Audiodateien|*.wav;*.mid;*.midi;*.mp3;*.mp4;*.wave|Alle Dateien|*.*"
                        .Multiselect = False
                        .Title = "Bitte wählen Sie eine Audiodatei"

                        ' Any result other than OK returns False before TheAction is touched, so
                        ' cancelling an edit keeps the previous file.
                        If .ShowDialog <> DialogResult.OK Then
                            Return False
                        End If
                        ' The full path is stored for ExecuteAction, while the description shows
                        ' only the file name; for example, "C:\Music\a.mp3" becomes "Sound
                        ' Abspielen: a.mp3".
                        TheAction.AdditionalInformation = .FileName
                        If TheAction.ActionID = 1 Then
                            TheAction.Description = "Sound Abspielen: " & System.IO.Path.GetFileName(.FileName)
                        Else
                            TheAction.Description = "Abspielen (Loop): " & System.IO.Path.GetFileName(.FileName)
                        End If
                    End With
                End Using
                Return True
            Case 4
                ' An empty mask means a new action: the prompt starts at "F" and writes straight
                ' into AdditionalInformation. Otherwise the Else branch prefills the existing mask
                ' and reads into a local, so a cancelled or rejected edit leaves the stored mask
                ' unchanged.
                If TheAction.AdditionalInformation = "" Then
                    TheAction.AdditionalInformation = InputBox("Bitte geben Sie eine Maske zur Ausgabe der Zeit an, z.B.:" & vbCrLf & _
                        """F"" ==> ""Samstag, 6. Januar 2007 11:32:01""" & vbCrLf & _
                        """f"" ==> ""Samstag, 6. Januar 2007 11:35""" & vbCrLf & _
                        """d"" ==> ""06.01.2007""" & vbCrLf & _
                        """D"" ==> ""Samstag, 6. Januar 2007""" & vbCrLf & _
                        """g"" ==> ""06.01.2007 11:37""" & vbCrLf & _
                        """G"" ==> ""06.01.2007 11:37:47""" & vbCrLf & _
                        """m"" ==> ""06 Januar""" & vbCrLf & _
                        """o"" ==> ""2007-01-06T11:38:20.9062500+01:00""" & vbCrLf & _
                        """r"" ==> ""Sat, 06 Jan 2007 11:38:39 GMT""" & vbCrLf & _
                        """s"" ==> ""2007-01-06T11:38:55""" & vbCrLf & _
                        """t"" ==> ""11:39""" & vbCrLf & _
                        """T"" ==> ""11:39:12""" & vbCrLf & _
                        """u"" ==> ""2007-01-06 11:39:18Z""" & vbCrLf & _
                        """U"" ==> ""Samstag, 6. Januar 2007 10:39:30""" & vbCrLf & _
                        """y"" ==> ""Januar 2007""" & vbCrLf & _
                        """ddd"" ==> ""Sa""" & vbCrLf & _
                        "Natürlich sind auch beliebige Kombinationen möglich.", "Ausgabe-Maske", "F")
                    If TheAction.AdditionalInformation = "" Then
                        Return False
                    End If
                    Try
                        ' The formatted result is discarded. This call only checks whether Format
                        ' accepts the mask, so a mask that throws makes the method return False.
                        Format(Now, TheAction.AdditionalInformation)
                        TheAction.Description = "Datum und Uhrzeit anzeigen"
                        Return True
                    Catch ex As Exception
                        Return False
                    End Try
                Else
                    Dim Ausgabe As String
                    Ausgabe = InputBox("Bitte geben Sie eine Maske zur Ausgabe der Zeit an, z.B.:" & vbCrLf & _
                               """F"" ==> ""Samstag, 6. Januar 2007 11:32:01""" & vbCrLf & _
                               """f"" ==> ""Samstag, 6. Januar 2007 11:35""" & vbCrLf & _
                               """d"" ==> ""06.01.2007""" & vbCrLf & _
                               """D"" ==> ""Samstag, 6. Januar 2007""" & vbCrLf & _
                               """g"" ==> ""06.01.2007 11:37""" & vbCrLf & _
                               """G"" ==> ""06.01.2007 11:37:47""" & vbCrLf & _
                               """m"" ==> ""06 Januar""" & vbCrLf & _
                               """o"" ==> ""2007-01-06T11:38:20.9062500+01:00""" & vbCrLf & _
                               """r"" ==> ""Sat, 06 Jan 2007 11:38:39 GMT""" & vbCrLf & _
                               """s"" ==> ""2007-01-06T11:38:55""" & vbCrLf & _
                               """t"" ==> ""11:39""" & vbCrLf & _
                               """T"" ==> ""11:39:12""" & vbCrLf & _
                               """u"" ==> ""2007-01-06 11:39:18Z""" & vbCrLf & _
                               """U"" ==> ""Samstag, 6. Januar 2007 10:39:30""" & vbCrLf & _
                               """y"" ==> ""Januar 2007""" & vbCrLf & _
                               """ddd"" ==> ""Sa""" & vbCrLf & _
                               "Natürlich sind auch beliebige Kombinationen möglich.", "Ausgabe-Maske", TheAction.AdditionalInformation)
                    If Ausgabe = "" Then
                        Return False
                    End If
                    Try
                        Format(Now, Ausgabe)
                        TheAction.Description = "Datum und Uhrzeit anzeigen"
                        TheAction.AdditionalInformation = Ausgabe
                        Return True
                    Catch ex As Exception
                        Return False
                    End Try
                End If
            ' This dialog is not in a Using block, so it is disposed by hand on both the cancel
            ' path and the success path.
            Case 5
                'executeable suchen
                Dim dialog As New OpenFileDialog
                With dialog
                    .CheckFileExists = True
                    .CheckPathExists = True
                    .Filter = "Anwendungen|*.exe; *.bat|Alle Dateien|*.*"
                    .Title = "Bitte wählen Sie eine Anwendung"
                    ' Only Cancel is treated as an abort here, unlike the sound case, which
                    ' requires OK.
                    If .ShowDialog = DialogResult.Cancel Then
                        dialog.Dispose()
                        Return False
                    End If
                    TheAction.AdditionalInformation = .FileName
                    TheAction.Description = "Anwendung ausführen: " & System.IO.Path.GetFileName(.FileName)
                End With
                dialog.Dispose()
                Return True
            Case 6
                'Ausgabeaktion, enthält Shellbefehl, der Überladbar sein soll
                TheAction.AdditionalInformation = InputBox("Bitte geben Sie den Shellbefehl ein", "Shellbefehl", IIf(TheAction.AdditionalInformation = "", "msconfig", TheAction.AdditionalInformation))

                'Tests anstellen
                If TheAction.AdditionalInformation = "" Then
                    Return False
                End If

                'Beschreibung festlegen
                If TheAction.AdditionalInformation.Length > 40 Then
                    TheAction.Description = "Shellbefehl: " & TheAction.AdditionalInformation.Substring(0, 40)
                Else
                    TheAction.Description = "Shellbefehl: " & TheAction.AdditionalInformation
                End If

                Return True
            Case 7
                'Programme weiterarbeiten lassen (Doevents)
                TheAction.Description = "Andere Pr. weiterarbeiten lassen (Doevents)"
                Return True
            Case 8
                'Prozess 50 Millisekunden anhalten
                TheAction.Description = "Prozess 50 ms anhalten (Kurz warten)"
                Return True
            Case 9
                'Prozess x Millisekunden anhalten
                Dim inStr As String
                inStr = InputBox("Bitte geben Sie die Anzahl der Millisekunden ein, die gewartet werden soll")
                ' IsNumeric also accepts decimals. The range check then uses CDbl, and CInt rounds
                ' to the nearest even integer; for example, "12.5" passes the check and is stored
                ' as 12.
                If Not IsNumeric(inStr) Then
                    Return False
                Else
                    If CDbl(inStr) < 1 Or CDbl(inStr) > 9000 Then
                        MessageBox.Show("Der Wert muss zwischen 1 und 9000 liegen")
                        Return False
                    End If
                    ' The integer is implicitly converted to its text form, which ExecuteAction
                    ' parses back with CInt.
                    TheAction.AdditionalInformation = CInt(inStr)
                    TheAction.Description = "Prozess " & CInt(inStr) & " ms anhalten"
                    Return True
                End If
            Case 10
                'Ausgabeaktion,, enthält Shellbefehl, der Überladbar sein soll und Parameter, der überladbar sein soll
                TheAction.AdditionalInformation = InputBox("Bitte geben Sie den Shellbefehl ein", "Shellbefehl", "")

                'Tests anstellen
                If TheAction.AdditionalInformation = "" Then
                    Return False
                End If

                'Beschreibung festlegen
                If TheAction.AdditionalInformation.Length > 40 Then
                    TheAction.Description = "Shellbefehl: " & TheAction.AdditionalInformation.Substring(0, 40)
                Else
                    TheAction.Description = "Shellbefehl: " & TheAction.AdditionalInformation
                End If
                'Parameter abfragen
                Dim instr As String = InputBox("Bitte geben Sie den Parameter ein", "Parameter", "")
                If instr = "" Then Return False
                ' Stored as "command&parameter". ExecuteAction splits only at the first "&", so
                ' the command must not contain "&" but the parameter may. Example:
                ' "notepad&C:\a&b.txt" runs "notepad" with "C:\a&b.txt".
                TheAction.AdditionalInformation += "&" & instr
                Return True
            Case 11
                'Prozess beenden
                'Prozessnamen abfragen
                TheAction.AdditionalInformation = InputBox("Bitte geben Sie den Prozessnamen ein (Exename ohne die Endung "".exe"")!" & vbCrLf & _
                                                            "Bitte beachten Sie, dass alle Prozesse mit diesem Namen beendet werden " & _
                                                            "und dass diese Prozesse ihre Daten nicht mehr speichern können!", "Prozessname", IIf(IsEdit, TheAction.AdditionalInformation, "X10Receiver.NET"))
                If TheAction.AdditionalInformation = "" Then
                    Return False
                End If
                TheAction.Description = "Prozess(e) beenden: " & TheAction.AdditionalInformation
                Return True
            Case 12
                'Passworteingabe für interne Funktionen
                TheAction.AdditionalInformation = InputBox("Bitte geben Sie das Passwort ein.", "Passwortabfrage")
                ' Only three recognised input values return True. A fourth value deliberately
                ' throws ApplicationException out of CatchAddinfo to the caller, and any other
                ' input returns False.
                Select Case TheAction.AdditionalInformation
                    Case "publicx10"
                        TheAction.Description = "Lannozo Manager: Auf Ereignisse prüfen"
                        Return True
                    Case "accesstest"
                        TheAction.Description = "Verzeichniszugriffstest"
                        Return True
                    Case "antilinux"
                        TheAction.Description = "Jonas sein ZENRATEC-Event-Checker"
                        Return True
                    Case "throwerror"
                        Throw New System.ApplicationException("Dies ist eine Testfehlermeldung")
                    Case Else
                        Return False
                End Select
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Wird aufgerufen, wenn eine Aktion des Plugins ausgeführt wird
    ''' </summary>
    Public Sub ExecuteAction(ByRef ActionID As Integer, ByRef AdditionalInformation As String) Implements IOutput.ExecuteAction
        ' The ByRef parameters are only read and never changed here. Each ActionID uses the
        ' AdditionalInformation that CatchAddinfo stored for it.
        Select Case ActionID
            Case 0
                'Nichts unternehmen
            Case 1, 2
                'Sound abspielen
                mciSendstring("close X10RecNet", 0, 0, 0)
                ' MCI command strings are separated by spaces, so the 8.3 short path keeps a long
                ' path that contains spaces from being split into several tokens.
                mciSendstring("open " & GetShortFileName(AdditionalInformation) & " type MPEGVideo alias X10RecNet", 0, 0, 0)
                ' Action 2 produces "play X10RecNet repeat from 0" and action 1 produces "play
                ' X10RecNet from 0". MCI error codes are ignored, so a missing or unplayable file
                ' fails silently.
                mciSendstring("play X10RecNet " & IIf(ActionID = 2, "repeat ", "") & "from 0", 0, 0, 0)
            Case 3
                'Sound stoppen
                mciSendstring("close X10RecNet", 0, 0, 0)
            Case 4
                'Datum und Uhrzeit
                modInfo.Info.Show(EnumInfowichtigkeit.Auskunft, Format(Now, AdditionalInformation))
            Case 5, 6
                'Anwendung starten oder Shellbefehl
                Try
                    ' The whole string is passed as the file name. Action 5 therefore runs a
                    ' chosen file, and action 6 runs whatever single command the user typed; start
                    ' failures are reported instead of being thrown.
                    System.Diagnostics.Process.Start(AdditionalInformation)
                Catch ex As Exception
                    modInfo.Info.Show(EnumInfowichtigkeit.Fehler, "Fehler: " & ex.Message)
                End Try
            Case 7
                'Andere Prozesse weiterarbeiten lassen
                Application.DoEvents()
            Case 8
                'Prozess 50 ms anhalten
                System.Threading.Thread.Sleep(50)
            Case 9
                'Prozess X ms anhalten
                System.Threading.Thread.Sleep(CInt(AdditionalInformation))
            Case 10
                'Shellbefehl mit Parameter
                Dim params() As String = AdditionalInformation.Split("&".ToCharArray(), 2)
                If params.Length > 1 Then
                    Try
                        System.Diagnostics.Process.Start(params(0), params(1))
                    Catch ex As Exception
                        modInfo.Info.Show(EnumInfowichtigkeit.Fehler, "Fehler: " & ex.Message)
                    End Try
                End If
            Case 11
                'Externen Prozess beenden
                Try
                    Dim proc As System.Diagnostics.Process
                    ' Kills every process with this name; the name is given without ".exe", and no
                    ' matching process means no action. A failing Kill leaves the loop, so later
                    ' matches survive, and only one generic error is shown.
                    For Each proc In System.Diagnostics.Process.GetProcessesByName(AdditionalInformation)
                        proc.Kill()
                    Next proc
                Catch ex As Exception
                    modInfo.Info.Show(EnumInfowichtigkeit.Fehler, "Beim Beenden des Prozesses ist ein Fehler aufgetreten")
                End Try
            Case 12
                'Interne Funktionen
                Try
                    ' Only one of the values accepted in CatchAddinfo does anything here; the
                    ' others reach no Case and do nothing.
                    Select Case AdditionalInformation
                        Case "accesstest"
                            Dim AppPath As String
                            Try
                                ' The host must provide an advanced controller that can be cast to
                                ' IDefinitionListControlling. The copy, delete and move steps
                                ' below put a copy of the updater file back under its original
                                ' name.
                                AppPath = CType(Host.GetAdvancedController, IDefinitionListControlling).GetAppPath
                                ' File.Copy does not overwrite, so a leftover Updater2.exe makes
                                ' this step throw, and the inner handler shows the message.
                                System.IO.File.Copy(AppPath & "\Updater.exe", AppPath & "\Updater2.exe")
                                System.IO.File.Delete(AppPath & "\Updater.exe")
                                System.IO.File.Move(AppPath & "\Updater2.exe", AppPath & "\Updater.exe")
                            Catch ex As Exception
                                MessageBox.Show(ex.Message)
                            End Try
                    End Select
                Catch ex As Exception
                    modInfo.Info.Show(EnumInfowichtigkeit.Fehler, "Fehler: " & ex.GetType.ToString)
                End Try
        End Select
    End Sub

End Class

''' <summary>
''' Ausgabehandler, der eine Sicherheitsabfrage mit Ja oder Nein anzeigt
''' </summary>
Public Class clsSicherheitsabfrage
    Inherits clsABOutputHandler

    ''' <summary>
    ''' Returns True when the user answers No and False for Yes. ForAddInfo is the message text
    ''' chosen through GetAddInfo.
    ''' </summary>
    Protected Overrides Function GetABValue(ByRef ForAddInfo As String) As Boolean
        Return MessageBox.Show(ForAddInfo, "Sicherheitsabfrage", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No
    End Function

    Protected Overrides Function GetEventDescA() As String
        Return "Abfrage mit Ja beantwortet"
    End Function

    Protected Overrides Function GetEventDescB() As String
        Return "Abfrage mit Nein beantwortet"
    End Function


    Protected Overrides Function GetAddInfo(ByVal DefaultValue As String) As String
        ' An empty DefaultValue, as for a new action, is replaced by a standard confirmation
        ' question.
        Return InputBox("Bitte geben Sie die Meldung ein, die beim Ausführen angezeigt werden soll", "Meldung", IIf(DefaultValue = "", "Wollen Sie die gewählten Actions wirklich ausführen?", DefaultValue))
    End Function

    Public Overrides ReadOnly Property PluginID() As Integer
        Get
            ' The ID that distinguishes this handler from the other plugins.
            Return 207
        End Get
    End Property

    Public Overrides ReadOnly Property PluginName() As String
        Get
            Return "Sicherheitsabfrage"
        End Get
    End Property
End Class

''' <summary>
''' Ausgabehandler, der abfragt, ob ein Prozess läuft
''' </summary>
Public Class clsIsProcessRunningHandler
    Inherits clsABOutputHandler

    Protected Overrides Function GetABValue(ByRef ForAddInfo As String) As Boolean
        ' True when no process with this name is running, and False when at least one is.
        Return System.Diagnostics.Process.GetProcessesByName(ForAddInfo).Length = 0
    End Function

    Protected Overrides Function GetEventDescA() As String
        Return "Prozess wird ausgeführt"
    End Function

    Protected Overrides Function GetEventDescB() As String
        Return "Prozess wird nicht ausgeführt"
    End Function


    Protected Overrides Function GetAddInfo(ByVal DefaultValue As String) As String
        ' The user enters the name without ".exe", which GetProcessesByName expects; cancelling
        ' returns an empty string.
        Return InputBox("Bitte geben Sie den Exenamen ohne die Endung "".exe"" ein", "Exename?", DefaultValue)
    End Function

    Public Overrides ReadOnly Property PluginID() As Integer
        Get
            ' The ID that distinguishes this handler from the other plugins.
            Return 210
        End Get
    End Property

    Public Overrides ReadOnly Property PluginName() As String
        Get
            Return "Läuft Prozess?"
        End Get
    End Property
End Class

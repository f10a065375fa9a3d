' Stand-in for the main program's plug-in contract: the info display, the settings store and the
' replaceable GetNumber/GetMsgBox services.

Public Enum EnumInfowichtigkeit
    Normal
    Auskunft
    Hinweis
    Hinweis_nicht_ablesbar
    Zwischeninformation
    Wichtig
    Fehler
    Fehlermeldung
    Kritischer_Fehler
    Schreibmaschinenartiges_Text_fuer_Ausgaben_mit_unbegrenzter_Zeit
End Enum

Public Delegate Sub delIntegerResult(ByVal Result As Integer)
Public Delegate Sub delMsgBoxResult(ByVal Result As MsgBoxResult)
Public Delegate Sub delGetNumber(ByVal Title As String, ByVal Given As String, ByRef ResultDelegate As delIntegerResult)
Public Delegate Sub delGetMsgBox(ByVal Message As String, ByVal Title As String, ByVal Buttons As MessageBoxButtons, ByVal Icon As MessageBoxIcon, ByRef ResultDelegate As delMsgBoxResult)

Public Module modInfo
    ''' <summary>The info display: each shown text is one line on standard output.</summary>
    Public Class Info
        ''' <summary>The text the display shows now; Nothing once it is hidden.</summary>
        Public Shared Current As String

        Public Shared Sub Show(ByVal Wichtigkeit As EnumInfowichtigkeit, ByVal Text As String, Optional ByVal Flag1 As Boolean = False, Optional ByVal Flag2 As Boolean = False)
            Current = Text
            Console.WriteLine(Text)
        End Sub

        Public Shared Sub InfoAusblenden()
            Current = Nothing
        End Sub
    End Class
End Module

Public Module modExchange
    Public Settings As New clsSettings
    Public GetNumber As delGetNumber = AddressOf DefaultGetNumber
    Public GetMsgBox As delGetMsgBox = AddressOf DefaultGetMsgBox

    Private Sub DefaultGetNumber(ByVal Title As String, ByVal Given As String, ByRef ResultDelegate As delIntegerResult)
        Dim s As String = InputBox(Title, Title, Given)
        If IsNumeric(s) Then ResultDelegate.Invoke(CInt(s))
    End Sub

    Private Sub DefaultGetMsgBox(ByVal Message As String, ByVal Title As String, ByVal Buttons As MessageBoxButtons, ByVal Icon As MessageBoxIcon, ByRef ResultDelegate As delMsgBoxResult)
        ResultDelegate.Invoke(CType(MessageBox.Show(Message, Title, Buttons, Icon), MsgBoxResult))
    End Sub
End Module

''' <summary>Settings by name, kept as name=value lines in Settings.txt in the settings folder.</summary>
Public Class clsSettings
    Private ReadOnly FileName As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "X10Receiver.NET", "Settings.txt")

    Public Property Setting(ByVal Name As String) As String
        Get
            If Not IO.File.Exists(FileName) Then Return Nothing
            For Each line As String In IO.File.ReadAllLines(FileName)
                If line.StartsWith(Name & "=") Then Return line.Substring(Name.Length + 1)
            Next
            Return Nothing
        End Get
        Set(ByVal value As String)
            Dim lines As New List(Of String)
            If IO.File.Exists(FileName) Then lines.AddRange(IO.File.ReadAllLines(FileName))
            lines.RemoveAll(Function(l) l.StartsWith(Name & "="))
            lines.Add(Name & "=" & value)
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(FileName))
            IO.File.WriteAllLines(FileName, lines)
        End Set
    End Property

    Public Function GetSettingWithDefault(ByVal Name As String, ByVal DefaultValue As String) As String
        Dim value As String = Setting(Name)
        Return If(value Is Nothing, DefaultValue, value)
    End Function
End Class

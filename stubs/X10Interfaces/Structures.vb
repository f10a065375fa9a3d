' Stand-in for the main program's plug-in contract: the data classes that pass between host and
' plug-ins.

Public Class StrucAction
    Public PluginID As Integer
    Public ActionID As Integer
    Public AdditionalInformation As String = ""
    Public Description As String = ""
End Class

Public Class StrucEvent
    Public PluginID As Integer
    Public EventID As Integer
    Public AdditionalInformation As String = ""
    Public Description As String = ""
End Class

Public Class StrucOutputHandler
    Public PluginID As Integer
    Public AdditionalInformation As String = ""

    Public Function Clone() As StrucOutputHandler
        Return CType(MemberwiseClone(), StrucOutputHandler)
    End Function
End Class

Public Class StrucDefinition
    Public Input As StrucEvent
    Public Output As clsActionCollection
    Public OutputHandler As StrucOutputHandler
End Class

Public Class clsActionCollection
    Inherits Collections.ObjectModel.Collection(Of StrucAction)
End Class

''' <summary>The loaded output plug-ins; Item takes a PluginID.</summary>
Public Class OutputPluginCollection
    Inherits Collections.ObjectModel.Collection(Of IOutput)

    Default Public Shadows ReadOnly Property Item(ByVal PluginID As Integer) As IOutput
        Get
            For Each p As IOutput In Me
                If p.PluginID = PluginID Then Return p
            Next
            Return Nothing
        End Get
    End Property
End Class

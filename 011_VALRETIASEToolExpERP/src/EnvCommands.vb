Imports System.Collections.ObjectModel

''' <summary>
''' The commands offered in one environment (written for this build, as 013's EnvCommands).
''' </summary>
Friend Class EnvCommands

    ''' <summary>Environment category id in lower case.</summary>
    Public Property Catid As String

    Public Property CommandIDs As Collection(Of Integer)

End Class

Imports System.Collections.ObjectModel

''' <summary>
''' The command ids a tool shows in one Solid Edge environment (written for this build from 013's
''' EnvCommands and the callers in 008/016).
''' </summary>
Public Class EnvCommands

    ''' <summary>
    ''' The environment's category id, lower case.
    ''' </summary>
    Public Property Catid As String

    ''' <summary>
    ''' Starts as Nothing and must be assigned before IDs are added.
    ''' </summary>
    Public Property CommandIDs As Collection(Of Integer)

End Class

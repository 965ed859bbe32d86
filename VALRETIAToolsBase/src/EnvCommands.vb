Imports System.Collections.ObjectModel

''' <summary>
''' The command ids a tool shows in one Solid Edge environment.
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

' Pairs a category identifier string with a collection of integer command IDs.
Imports System.Collections.ObjectModel

Friend Class EnvCommands

    Public Property Catid As String

    Public Property CommandIDs As Collection(Of Integer)

End Class

' Adds no members to the LngSelect form class, whose CboLanguages box the switch-layer behavior
' fills.
Imports System.Windows.Forms

Friend Class LngSelect

End Class

Namespace Common

    ''' <summary>
    ''' Command line switches of the licence command. A switch is given as -x or --long; one that
    ''' takes a value (flag FLAG_VALUE) reads the next argument.
    ''' Parse calls each given switch's action with the parser and the value ("" for plain
    ''' switches). Unknown arguments go to UnknownCommands; a value switch without its value goes to
    ''' MissingRequiredCommands.
    ''' </summary>
    Public Class CommandParser

        ''' <summary>The switch takes a value</summary>
        Public Const FLAG_VALUE As Integer = 1

        ''' <summary>
        ''' One registered switch. Parse, FindArgument and Usage read it; it is never changed after
        ''' Argument adds it.
        ''' </summary>
        Private Class ArgumentInfo
            Public ShortName As String
            Public LongName As String
            Public Description As String
            Public ValueName As String
            Public Flags As Integer
            Public Action As Action(Of CommandParser, String)
        End Class

        Private ReadOnly _Title As String
        ''' <summary>
        ''' Kept in registration order. FindArgument returns the first match, so a later switch with
        ''' a duplicate name is never reached, and GetHelp lists switches in this order.
        ''' </summary>
        Private ReadOnly _Arguments As New List(Of ArgumentInfo)
        ''' <summary>
        ''' Both lists are cleared at the start of each Parse. The properties return these same
        ''' instances, so they hold only the results of the latest Parse.
        ''' </summary>
        Private ReadOnly _UnknownCommands As New List(Of String)
        Private ReadOnly _MissingCommands As New List(Of String)

        Public Sub New(title As String)
            _Title = title
        End Sub

        Public ReadOnly Property UnknownCommands As List(Of String)
            Get
                Return _UnknownCommands
            End Get
        End Property

        Public Function MissingRequiredCommands() As List(Of String)
            Return _MissingCommands
        End Function

        ''' <summary>
        ''' The shorter overloads pass an empty ValueName, so Usage prints "&lt;value&gt;" for a
        ''' value switch registered this way.
        ''' </summary>
        Public Sub Argument(shortName As String, longName As String, description As String, action As Action(Of CommandParser, String))
            Argument(shortName, longName, description, "", 0, action)
        End Sub

        Public Sub Argument(shortName As String, longName As String, description As String, flags As Integer, action As Action(Of CommandParser, String))
            Argument(shortName, longName, description, "", flags, action)
        End Sub

        Public Sub Argument(shortName As String, longName As String, description As String, valueName As String, flags As Integer, action As Action(Of CommandParser, String))
            _Arguments.Add(New ArgumentInfo With {.ShortName = shortName, .LongName = longName, .Description = description,
                                                  .ValueName = valueName, .Flags = flags, .Action = action})
        End Sub

        ''' <summary>Parses the arguments the program was started with.</summary>
        Public Sub Parse()
            ' Element 0 of the command line is the program path, which GetHelp uses as the program
            ' name, so it is not parsed.
            Parse(Environment.GetCommandLineArgs().Skip(1).ToArray())
        End Sub

        Public Sub Parse(args() As String)
            _UnknownCommands.Clear()
            _MissingCommands.Clear()

            Dim Index As Integer = 0
            While Index < args.Length
                Dim Token As String = args(Index)
                Index += 1
                Dim Name As String = Nothing
                Dim Value As String = Nothing
                Dim Info As ArgumentInfo = Nothing
                ' The "--" test must come first because such tokens also start with "-". A bare
                ' "--" fails it, gets the name "-" from the second branch, and is still looked up
                ' as a long name.
                If Token.StartsWith("--") AndAlso Token.Length > 2 Then
                    Name = Token.Substring(2)
                ElseIf Token.StartsWith("-") AndAlso Token.Length > 1 Then
                    Name = Token.Substring(1)
                End If
                ' A token without a leading "-", or a lone "-", has no name and goes to
                ' UnknownCommands. This includes a stray value after a plain switch.
                If Name IsNot Nothing Then Info = FindArgument(Name, Token.StartsWith("--"))
                If Info Is Nothing Then
                    _UnknownCommands.Add(Token)
                    Continue While
                End If

                ' Only bit 1 is tested. Flags 4, as used for -?, gives 4 And 1 = 0, so that switch
                ' reads no value.
                If (Info.Flags And FLAG_VALUE) <> 0 Then
                    ' A following token that looks like a switch is left for the next round. With
                    ' "-f -q", -f is reported missing and -q is still parsed. An empty argument is
                    ' consumed here and then rejected as missing.
                    If Index < args.Length AndAlso Not IsSwitch(args(Index)) Then
                        Value = args(Index)
                        Index += 1
                    End If
                    If String.IsNullOrEmpty(Value) Then
                        ' Records the usage text, for example "-f, --filename <Path to license
                        ' file>". The action is not called.
                        _MissingCommands.Add(Usage(Info))
                        Continue While
                    End If
                End If
                ' Actions run in command line order, so a repeated switch whose action assigns a
                ' field keeps the last value. A switch registered without an action is accepted
                ' silently.
                Info.Action?.Invoke(Me, If(Value, ""))
            End While
        End Sub

        ''' <summary>The help text: an empty line, title, usage line and one line per switch.</summary>
        Public Function GetHelp() As String
            Dim Text As New System.Text.StringBuilder
            ' Only the file name of the program path is shown, without its directory.
            Dim Exe As String = IO.Path.GetFileName(Environment.GetCommandLineArgs()(0))
            ' starts on a new line, as it follows the header written without a line end (-?)
            Text.AppendLine()
            If Not String.IsNullOrEmpty(_Title) Then Text.AppendLine(_Title)
            Text.AppendLine("Usage: " & Exe & " [options]")
            Text.AppendLine("Options:")
            For Each Arg As ArgumentInfo In _Arguments
                ' {0,-40} left-aligns the usage text in 40 characters. A longer text is not cut
                ' and pushes the description right.
                Text.AppendLine(String.Format("  {0,-40} {1}", Usage(Arg), Arg.Description))
            Next
            Return Text.ToString()
        End Function

        Private Function FindArgument(name As String, isLong As Boolean) As ArgumentInfo
            For Each Arg As ArgumentInfo In _Arguments
                If isLong Then
                    If String.Equals(Arg.LongName, name, StringComparison.OrdinalIgnoreCase) Then Return Arg
                ElseIf Arg.ShortName = name Then
                    Return Arg
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>A switch is "-" with text.</summary>
        Private Shared Function IsSwitch(token As String) As Boolean
            ' The same test Parse uses to find a name, so a lone "-" counts as a value here.
            Return token.StartsWith("-") AndAlso token.Length > 1
        End Function

        Private Shared Function Usage(arg As ArgumentInfo) As String
            Dim Text As String = "-" & arg.ShortName & ", --" & arg.LongName
            ' With an empty ValueName this gives, for example, "-x, --long <value>".
            If (arg.Flags And FLAG_VALUE) <> 0 Then Text &= " <" & If(arg.ValueName = "", "value", arg.ValueName) & ">"
            Return Text
        End Function

    End Class

End Namespace

''' <summary>
''' Empty preferences type that MyProgramOptions registers as global options.
''' </summary>
Class ToolGlobalPreferences

End Class

''' <summary>
''' Win32 calls of the add-in. On Linux the
''' kernel32 call is served by the native replacement stubs/native/kernel32.c (libkernel32.so).
''' </summary>
Module Win32

    ''' <summary>
    ''' Loads a module and returns its handle (0 on failure). The add-in passes the handle of its own
    ''' DLL to SetAddInInfo as the module holding the command resources.
    ''' </summary>
    Public Declare Ansi Function api_LoadLibrary Lib "kernel32.dll" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As Integer

End Module

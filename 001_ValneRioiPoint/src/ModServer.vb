Module ModServer
    ''' <summary>
    ''' The folder of the running executable.
    ''' </summary>
    Public _EnvironmentVariable_ExecutingAssemblyLocation As String
End Module

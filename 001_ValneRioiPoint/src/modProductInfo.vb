''' <summary>
''' Public names for the program, its group, company, event log and Windows service, shared across
''' the program.
''' </summary>
Module modProductInfo
    Public ccProgramGroupName As String = "iPoint"
    Public ccProgramName As String = "iPoint Enterprise edition"
    Public ccProgramCompany As String = "ValneRio"
    Public ccEventLogName As String = "server"
    Public ccServiceName As String = "iPointServer"

End Module

''' <summary>
''' Holds the naming strings that Main joins into the upgrade folder path and passes to event
''' logging.
''' </summary>
Module modProductInfo

    Public ccProgramGroupName As String = "iPoint"
    Public ccProgramFullGroupName As String = "iPoint Enterprise Edition"
    Public ccProgramName As String = "iPoint Player"
    Public ccProgramCompany As String = "ValneRio"
    Public ccEventLogName As String = "player"


End Module

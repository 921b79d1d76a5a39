Public Class clsIO
    ''' <summary>
    ''' The system's temporary folder; copies of playlist files go below TempFolder\ValneRio.
    ''' </summary>
    Public ReadOnly Property TempFolder() As String = Path.GetTempPath.TrimEnd(Path.DirectorySeparatorChar)
End Class

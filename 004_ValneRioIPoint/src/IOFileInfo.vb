''' <summary>
''' A serializable record of one file's names, UTC timestamps and attribute bits stored as an
''' integer.
''' </summary>
<Serializable()> _
Public Class IOFileInfo
    Public Name As String
    Public FullName As String
    Public CreationTimeUTC As DateTime
    Public LastAccessTimeUTC As DateTime
    Public LastWriteTimeUTC As DateTime
    Public Attributes As Integer
    Sub New()

    End Sub
End Class

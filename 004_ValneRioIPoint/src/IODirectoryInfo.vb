''' <summary>
''' A serializable description of one directory: its name, an existence flag, its UTC creation time,
''' and arrays of child file and directory descriptors. Files and GetFiles return the same stored
''' array, as do Directories and GetDirectories, so a directory tree can be nested and passed around
''' as plain data.
''' </summary>
<Serializable()> _
Public Class IODirectoryInfo
    Public Name As String
    Public Exists As Boolean
    Private _Files() As IOFileInfo
    Private _Directories() As IODirectoryInfo
    Public CreationTimeUtc As DateTime

    Public Property Files() As IOFileInfo()
        Set(ByVal Value As IOFileInfo())
            _Files = Value
        End Set
        Get
            Return _Files
        End Get
    End Property
    Public Property Directories() As IODirectoryInfo()
        Set(ByVal Value As IODirectoryInfo())
            _Directories = Value
        End Set
        Get
            Return _Directories
        End Get
    End Property
    Public Function GetFiles() As IOFileInfo()
        Return _Files
    End Function
    Public Function GetDirectories() As IODirectoryInfo()
        Return _Directories
    End Function
End Class

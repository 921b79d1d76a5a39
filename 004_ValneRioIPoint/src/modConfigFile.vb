''' <summary>
''' The product's XML config file: one element per setting under the root, for example
''' &lt;settings&gt;&lt;ServerPortNumber&gt;8000&lt;/ServerPortNumber&gt;&lt;/settings&gt;.
''' </summary>
Public Module modConfigFile
    Private ReadOnly _configLock As New Object

    ''' <summary>
    ''' Nothing when the file or the setting is missing.
    ''' </summary>
    Public Function GetConfigFileSetting(ByVal ConfigFile As String, ByVal Key As String) As String
        SyncLock _configLock
            If Not File.Exists(ConfigFile) Then Return Nothing
            Dim doc As New XmlDocument
            doc.Load(ConfigFile)
            Dim node As XmlNode = doc.DocumentElement.Item(Key)
            If node Is Nothing Then Return Nothing
            Return node.InnerText
        End SyncLock
    End Function

    Public Sub SaveConfigFileSetting(ByVal ConfigFile As String, ByVal Key As String, ByVal Value As String)
        SyncLock _configLock
            Dim doc As New XmlDocument
            If File.Exists(ConfigFile) Then
                doc.Load(ConfigFile)
            Else
                doc.AppendChild(doc.CreateElement("settings"))
            End If
            Dim node As XmlNode = doc.DocumentElement.Item(Key)
            If node Is Nothing Then node = doc.DocumentElement.AppendChild(doc.CreateElement(Key))
            node.InnerText = Value
            doc.Save(ConfigFile)
        End SyncLock
    End Sub
End Module

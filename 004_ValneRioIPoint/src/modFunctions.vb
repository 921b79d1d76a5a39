Imports System.Data.OleDb
Imports System.Security
Public Module modFunctions
    ''' <summary>
    ''' Shared by both LogEvent overloads, which skip it when it is Nothing.
    ''' </summary>
    Public _notify As New Notifications
    ''' <summary>
    ''' Keyed by drive letter; each value is the root that MappedName puts in place of that drive.
    ''' </summary>
    Public MappedDrives As New Collection
    ''' <summary>
    ''' Sends a message to the notification log, the Windows event log, the debug log and,
    ''' optionally, the system mail queue. Each step has its own empty Catch, so one failing target
    ''' neither stops the rest nor reaches the caller.
    ''' </summary>
    Public Sub LogEvent(ByVal msg As String, ByVal EventType As System.Diagnostics.EventLogEntryType, ByVal LogAsMail As Boolean, ByVal Parent As Server)
        'as log as debug
        'as event log
        'AsmailMessage
        Try
            If _notify IsNot Nothing Then _notify.LogServerMessage(Nothing, EventType, msg)
        Catch ex As Exception
        End Try
        Try
            WriteToEventLog(msg, ccProgramName, EventType, ccEventLogName)
        Catch ex As Exception
        End Try
        Try
            LogDebug(msg)
        Catch ex As Exception
        End Try

        Try
            If LogAsMail Then
                'send general error message to syst.
                If Not Parent Is Nothing Then
                    Parent.AddMail(_SystemGuid, msg)
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Same as the overload above, except that writing to the Windows event log is optional.
    ''' </summary>
    Public Sub LogEvent(ByVal msg As String, ByVal EventType As System.Diagnostics.EventLogEntryType, ByVal LogAsEventLog As Boolean, ByVal LogAsMail As Boolean, ByVal Parent As Server)
        'as log as debug
        'as event log
        'AsmailMessage
        Try
            If _notify IsNot Nothing Then _notify.LogServerMessage(Nothing, EventType, msg)
        Catch ex As Exception
        End Try
        Try
            If LogAsEventLog Then WriteToEventLog(msg, ccProgramName, EventType, ccEventLogName)
        Catch ex As Exception
        End Try
        Try
            LogDebug(msg)
        Catch ex As Exception
        End Try

        Try
            If LogAsMail Then
                'send general error message to syst.
                If Not Parent Is Nothing Then
                    Parent.AddMail(_SystemGuid, msg)
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Swaps a mapped drive prefix for its stored root. For example, with MappedDrives("X") holding
    ''' "D:\Media", the input "X:\clips\a.mp4" becomes "D:\Media\clips\a.mp4". Paths that have no
    ''' drive letter or use an unmapped drive come back unchanged, and an empty string returns "".
    ''' </summary>
    Public Function MappedName(ByVal FolderOrFileName As String) As String
        If FolderOrFileName.Length > 0 Then
            ' Requires "letter, colon, backslash" at the start; "X:" alone or a relative path is
            ' treated as not drive based.
            If FolderOrFileName.Length >= 3 AndAlso FolderOrFileName.Substring(1, 2) = ":\" Then 'is drive based
                Dim DriveLetter As String = FolderOrFileName.Substring(0, 1)
                If MappedDrives.Contains(DriveLetter) Then
                    Return FolderOrFileName.Replace(FolderOrFileName.Substring(0, 3), MappedDrives(DriveLetter) & "\")
                End If
            End If
            Return FolderOrFileName
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Doubles each single quote so that the text can sit inside a quoted SQL literal; for example,
    ''' it's becomes it''s.
    ''' </summary>
    Public Function QuoteSafe(ByVal s As String) As String
        Try
            s = Replace(s, "'", "''", 1, -1, CompareMethod.Binary)
            Return s
        Catch ex As Exception

        End Try
    End Function

End Module

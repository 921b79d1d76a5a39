Imports ValneRio.IPoint
Imports ValneRio.iPoint.modVars

''' <summary>
''' The rules the player kernel's playlists rest on: which schedule is in force, which files a
''' playlist id names, and when a file counts as modified.
''' </summary>
Public Class LocalDataTests
    Public Sub New()
        ' Creates the shared logger only if nothing in this process has made one, so one made
        ' earlier is kept.
        If myLogging Is Nothing Then myLogging = New clsLogging
    End Sub

    <Fact>
    Public Sub ScheduleInForceIsTheHighestPriorityWithinItsTimes()
        Dim file As String = Path.Combine(NewTempFolder(), "data.xml")
        ' Gives the time h hours from now, in the form the local data holds times.
        Dim t As Func(Of Double, String) = Function(h) Now.AddHours(h).ToString("yyyy-MM-dd HH:mm:ss")
        IO.File.WriteAllText(file, "<localdata>" &
            "<playlist DBID=""1""><item>/a/1.jpg</item><item>/a/2.jpg</item></playlist><playlist DBID=""3""><item>/a/3.jpg</item></playlist><playlist DBID=""13""><item>/a/13.jpg</item></playlist>" &
            "<schedule AssignmentType=""Video"" Name=""Low"" Priority=""1"" TimeFrom=""" & t(-1) & """ TimeTo=""" & t(1) & """ />" &
            "<schedule AssignmentType=""Video"" Name=""High"" Priority=""5"" TimeFrom=""" & t(-1) & """ TimeTo=""" & t(1) & """ />" &
            "<schedule AssignmentType=""Video"" Name=""Later"" Priority=""9"" TimeFrom=""" & t(2) & """ TimeTo=""" & t(3) & """ />" &
            "<schedule AssignmentType=""Video"" Name=""Soon"" Priority=""0"" TimeFrom=""" & t(1) & """ TimeTo=""" & t(2) & """ />" &
            "<schedule AssignmentType=""Video"" Name=""Over"" Priority=""9"" TimeFrom=""" & t(-3) & """ TimeTo=""" & t(-2) & """ />" &
            "<schedule AssignmentType=""Audio"" Name=""Music"" TimeFrom=""" & t(-1) & """ TimeTo=""" & t(1) & """ />" &
            "<schedule AssignmentType=""Audio"" Name=""Quiet"" Priority=""-1"" TimeFrom=""" & t(-1) & """ TimeTo=""" & t(3) & """ />" &
            "<schedule AssignmentType=""Audio"" Name=""Jingle"" Priority=""5"" TimeFrom=""" & t(0.5) & """ TimeTo=""" & t(0.75) & """ /></localdata>")
        Dim data As New clsLocalData(file)
        ' Low and High are both in force now, and High wins with priority 5 against 1. Later and
        ' Soon have not begun, and Over has ended.
        Assert.Equal("High", data.Schedule(Server.AssignmentType.Video).Name)
        ' Soon starts after one hour and Later after two, so the next one is Soon despite its
        ' priority 0 against 9.
        Assert.Equal("Soon", data.NextPlaylist(Server.AssignmentType.Video).Name)
        ' Music, with no Priority, beats Quiet's -1 while both are in force. Jingle, starting in
        ' half an hour, is next.
        Assert.Equal("Music", data.Schedule(Server.AssignmentType.Audio).Name)
        Assert.Equal("Jingle", data.NextPlaylist(Server.AssignmentType.Audio).Name)
        ' No TV schedule exists, so none is in force.
        Assert.Null(data.Schedule(Server.AssignmentType.TV))
        Assert.Equal({"/a/1.jpg", "/a/2.jpg"}, data.PlaylistFiles("1"))
        ' +1+13+ names playlists 1 and 13 in that order. Playlist 3 is left out even though 3 is
        ' part of 13.
        Assert.Equal({"/a/1.jpg", "/a/2.jpg", "/a/13.jpg"}, data.PlaylistFiles("+1+13+"))
    End Sub

    <Fact>
    Public Sub FileModifiedComparesTheFileWithItsPlaylist()
        Dim file As String = Path.Combine(NewTempFolder(), "deck.pptx")
        IO.File.WriteAllText(file, "")
        Dim item As New clsLocalDatabase.PlaylistItemDetail With {.RemoteFilename = file, .LastModified = IO.File.GetLastWriteTime(file)}
        Dim schedule As New clsLocalDatabase.Schedule
        Using viewer As New frmViewer
            ' With the write time as recorded, the file counts as unchanged. Five minutes later it
            ' counts as modified, but without a schedule the answer is False.
            Assert.False(viewer.FileModified(Server.AssignmentType.Video, schedule, item))
            IO.File.SetLastWriteTime(file, Now.AddMinutes(5))
            Assert.True(viewer.FileModified(Server.AssignmentType.Video, schedule, item))
            Assert.False(viewer.FileModified(Server.AssignmentType.Video, Nothing, item))
        End Using
    End Sub
End Class

Public Module SystemTimeSync

  ''' <summary>
  ''' Field order and types must match the Win32 SYSTEMTIME layout, and reordering them garbles the
  ''' call.
  ''' </summary>
  Private Structure SYSTEMTIME
    Dim wYear As UShort
    Dim wMonth As UShort
    Dim wDayOfWeek As UShort
    Dim wDay As UShort
    Dim wHour As UShort
    Dim wMinute As UShort
    Dim wSecond As UShort
    Dim wMilliseconds As UShort
  End Structure

  Private Declare Function SetSystemTime Lib "kernel32" (ByRef lpSystemTime As SYSTEMTIME) As Integer

  ''' <summary>
  ''' Set the Systemtime
  ''' </summary>
  ''' <param name="value">Datetime value</param>
  Public Sub ServerSystemTime(ByVal value As Date)
    Try
      ' wDayOfWeek stays 0 because SetSystemTime ignores it.
      Dim sSystemTime As SYSTEMTIME = New SYSTEMTIME
      sSystemTime.wYear = CUShort(value.Year)
      sSystemTime.wMonth = CUShort(value.Month)
      sSystemTime.wDay = CUShort(value.Day)
      sSystemTime.wHour = CUShort(value.Hour)
      sSystemTime.wMinute = CUShort(value.Minute)
      sSystemTime.wSecond = CUShort(value.Second)
      sSystemTime.wMilliseconds = CUShort(value.Millisecond)

      ' SetSystemTime reads these fields as UTC, not local time. It returns 0 when the clock was
      ' not set, for example without the right to set it.
      If SetSystemTime(sSystemTime) = 0 Then Throw New ComponentModel.Win32Exception()
      myLogging.LogDebug("New time " & value.ToString & " set")
    Catch ex As Exception
      myLogging.LogEvent("Failed to set new system time. " & ex.Message, EventLogEntryType.Error)
    End Try
  End Sub

End Module

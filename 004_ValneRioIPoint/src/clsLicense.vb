Imports System.Security.Cryptography
''' <summary>
''' Reads license rows from a Jet database when constructed. It decodes each row's code and totals
''' the limits of rows whose serial matches this machine and whose date range covers the current
''' moment. Set writes a new code back.
''' </summary>
Public Class clsLicense

    Private _connstr As String
    Private _IsDemo As Boolean
    Private _IsLicensed As Boolean
    Private _StartDate As Date
    ''' <summary>
    ''' Starts at Today so that LoadData can only raise it, never lower it, when it takes the latest
    ''' end date.
    ''' </summary>
    Private _EndDate As Date = Today
    Private _MaxSchedulers As Double = 0
    Private _MaxPlayers As Double = 0
    ''' <summary>
    ''' Key used by EncryptText and DecryptText; both must use the same value to read stored codes,
    ''' and an empty key makes both return their text unchanged.
    ''' </summary>
    Private _strPwd As String = "aaweiWDF"
    ''' <summary>
    ''' Filled by LoadData in the constructor; Set and WriteData depend on it already holding the
    ''' tbllicenses rows.
    ''' </summary>
    Private dtlic As DataTable
    ''' <summary>
    ''' ANSI Win32 call; the volume serial comes back through the ByRef UInt32 argument.
    ''' </summary>
    Public Declare Function GetVolumeInformation Lib "kernel32.dll" Alias "GetVolumeInformationA" (ByVal PathName As String, _
    ByVal VolumeNameBuffer As System.Text.StringBuilder, ByVal VolumeNameSize As UInt32, ByRef VolumeSerialNumber As UInt32, _
    ByRef MaximumComponentLength As UInt32, ByRef FileSystemFlags As UInt32, ByVal FileSystemNameBuffer As System.Text.StringBuilder, ByVal FileSystemNameSize As UInt32) As Boolean

    ''' <summary>
    ''' Builds a Jet 4.0 connection string from a database file path and loads licenses at once, so
    ''' every getter reflects stored data as soon as the object exists.
    ''' </summary>
    Sub New(ByVal db As String)
        Try
            _connstr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db & ";"
            LoadData()
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the 32-bit volume serial of drive C: widened to Long, so it is at most 4294967295
    ''' and fits the ten-digit serial field of a code. If any exception is raised, a fixed fallback
    ''' number is returned instead.
    ''' </summary>
    Public Function SerialNumber() As Long
        Try
            Dim RootPath As String = "C:\"
            Dim VolumeSerialNo As UInt32, MaximumComponentLength As UInt32, FileSystemFlags As UInt32
            Dim VolumeNameBuffer As New System.Text.StringBuilder(256)
            Dim FileSystemNameBuffer As New System.Text.StringBuilder(256)
            GetVolumeInformation(RootPath, _
            VolumeNameBuffer, Convert.ToUInt32(VolumeNameBuffer.Capacity), VolumeSerialNo, MaximumComponentLength, FileSystemFlags, _
            FileSystemNameBuffer, Convert.ToUInt32(FileSystemNameBuffer.Capacity))
            Return CLng(VolumeSerialNo.ToString)
        Catch ex As Exception
            Return CLng("6995176251")
        End Try
    End Function
    ''' <summary>
    ''' Seeds a trial row when the table is empty. It then decodes every row and sums the limits of
    ''' matching, current rows into the fields. Finally it decides the demo and licensed flags from
    ''' the resulting date range.
    ''' </summary>
    Private Sub LoadData()
        Dim Dr As DataRow
        Dim Code As String
        Try
            LogDebug("Load license data from " & _connstr)
            dtlic = GetDataText(_connstr, "tbllicenses", "select * from tbllicenses")
            LogDebug("rows found " & dtlic.Rows.Count)
            If dtlic.Rows.Count = 0 Then
                LogDebug("Starting trial period")

                Dr = dtlic.NewRow

                _StartDate = Today
                _EndDate = Today.AddDays(15)
                _MaxSchedulers = 1
                _MaxPlayers = 3
                ' Code layout: a type digit, then start as yyyymmdd, end as yyyymmdd, a six-digit
                ' scheduler count, a six-digit player count and a ten-digit serial, all separated
                ' by single spaces. That makes 44 characters, which the fixed Substring offsets
                ' below rely on.
                Code = "1 " & Format(_StartDate.Year, "0000") & Format(_StartDate.Month, "00") & Format(_StartDate.Day, "00") & " " & Format(_EndDate.Year, "0000") & Format(_EndDate.Month, "00") & Format(_EndDate.Day, "00") & " " & Format(_MaxSchedulers, "000000") & " " & Format(_MaxPlayers, "000000") & " " & Format(SerialNumber(), "0000000000")
                Code = EncryptText(Code)
                Dr("Code") = Code
                dtlic.Rows.Add(Dr)
                LogDebug("Writing trial information")
                WriteData(dtlic)
                ' Re-reading makes the loop below decode the trial row just saved, exactly as it
                ' would any stored row.
                dtlic = GetDataText(_connstr, "tbllicenses", "select * from tbllicenses")
            End If
            ' Reset before summing, so the totals come only from rows that pass the serial and
            ' date checks.
            _EndDate = Today
            _MaxSchedulers = 0
            _MaxPlayers = 0
            LogDebug("Calculating license information")
            Dim sn As Long
            Dim serial As Long
            For Each Dr In dtlic.Rows
                If Not IsDBNull(Dr("Code")) Then
                    ' Rows whose Code is blank are skipped instead of failing in the Substring
                    ' calls.
                    If Trim(Dr("Code")) & "" = "" Then
                        ' do not add
                    Else
                        Code = Dr("code")
                        Code = DecryptText(Code)
                        ' A first character of 1 marks demo and 2 marks licensed; any other digit
                        ' sets neither flag, but that row's limits are still added if it is valid.
                        Dim lt As Double = CDbl(Code.Substring(0, 1))
                        Select Case lt
                            Case 1
                                LogDebug("Calculating license information is demo")
                                _IsDemo = True
                            Case 2
                                LogDebug("Calculating license information is licensed")
                                _IsLicensed = True
                        End Select
                        Dim sd, ed As Date
                        Dim maxs, maxp As Double
                        ' Builds the date as 1 January of the year field, then adds month minus
                        ' one and day minus one. For example, month "03" and day "15" add 2 months
                        ' and 14 days, giving 15 March.
                        sd = CDate("#1/1/" & Code.Substring(2, 4) & "#")
                        sd = sd.AddMonths(CDbl(Code.Substring(6, 2)) - 1)
                        sd = sd.AddDays(CDbl(Code.Substring(8, 2)) - 1)

                        ed = CDate("#1/1/" & Code.Substring(11, 4) & "#")
                        ed = ed.AddMonths(CDbl(Code.Substring(15, 2)) - 1)
                        ed = ed.AddDays(CDbl(Code.Substring(17, 2)) - 1)
                        maxs = CDbl(Code.Substring(20, 6))
                        LogDebug("Calculating license information maxs: " & maxs)
                        maxp = CDbl(Code.Substring(27, 6))
                        LogDebug("Calculating license information maxp: " & maxp)
                        ' Characters 34 to 43 hold the serial recorded when the code was written.
                        Dim serstr = Code.Substring(34, 10)
                        serial = CLng(serstr)
                        sn = SerialNumber()
                        LogDebug("Serial 1: " & serial.ToString & "   Serial 2: " & sn.ToString)
                        LogDebug("sd: " & sd.ToString)
                        LogDebug("ed: " & ed.ToString)
                        ' Rows written on another volume serial add nothing.
                        If sn = serial Then
                            ' ed is midnight at the start of its day and Now includes the time, so
                            ' a row stops counting once its end day begins.
                            If sd <= Now And Now <= ed Then
                                If ed > _EndDate Then
                                    _EndDate = ed
                                End If
                                ' Limits from all valid rows add up; for example, two rows each
                                ' giving 1 scheduler and 3 players yield 2 and 6.
                                _MaxSchedulers += maxs
                                _MaxPlayers += maxp
                                LogDebug("Calculating license information _maxschedulers: " & _MaxSchedulers)
                                LogDebug("Calculating license information _maxplayers: " & _MaxPlayers)
                            End If
                        Else
                            LogDebug("Serial is not correct. " & serstr & " " & sn)
                        End If
                    End If
                End If
            Next
            LogDebug("Calculating license information done.")
            ' Unless a valid row pushed _EndDate past Today's midnight, Now is later than
            ' _EndDate, so both flags are cleared here. _StartDate left unset is Date.MinValue,
            ' which never fails the first test.
            If _StartDate <= Now And Now <= _EndDate Then
                If _IsLicensed Then
                    ' When both kinds of row are valid, licensed takes precedence over demo.
                    _IsDemo = False
                End If
                LogDebug("Licensed")
            Else
                _IsDemo = False
                _IsLicensed = False
                LogDebug("Trial license expired ")
            End If
        Catch ex As Exception
            LogDebug("LoadData error: " & ex.Message)
            Throw New Exception(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' OleDbCommandBuilder derives INSERT and UPDATE commands from the tbllicenses schema, and
    ''' Update opens and closes the connection itself while it pushes the pending changes in dtlic.
    ''' </summary>
    Private Sub WriteData(ByVal dt As DataTable)
        Dim ocmd As OleDb.OleDbCommand
        Dim oda As OleDb.OleDbDataAdapter
        Dim ocb As OleDb.OleDbCommandBuilder
        Try
            ocmd = New OleDb.OleDbCommand
            ocmd.CommandType = CommandType.TableDirect
            ocmd.CommandText = "tbllicenses"
            ocmd.Connection = New OleDb.OleDbConnection(_connstr)
            oda = New OleDb.OleDbDataAdapter(ocmd)
            ocb = New OleDb.OleDbCommandBuilder(oda)
            oda.Update(dtlic)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            Try
                If Not ocmd Is Nothing Then ocmd.Dispose()
            Catch ex As Exception
            End Try
            Try
                If Not oda Is Nothing Then oda.Dispose()
            Catch ex As Exception
            End Try
            Try
                If Not ocb Is Nothing Then ocb.Dispose()
            Catch ex As Exception
            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the in-memory license values and encodes them into the first row, or into a new row
    ''' if the table is empty, then saves. The stored type digit depends only on IsLicensed; IsDemo
    ''' changes only the in-memory flag.
    ''' </summary>
    Public Sub [Set](ByVal IsDemo As Boolean, ByVal IsLicensed As Boolean, ByVal EndDate As Date, ByVal Schedulers As Double, ByVal Players As Double, ByVal DataPoints As Double)

        Dim Code As String
        Dim DR As DataRow
        _StartDate = Today
        _IsDemo = IsDemo
        _IsLicensed = IsLicensed
        _EndDate = EndDate
        _MaxSchedulers = Schedulers
        _MaxPlayers = Players

        If dtlic.Rows.Count = 0 Then
            DR = dtlic.NewRow
        Else
            DR = dtlic.Rows(0)
        End If
        Code = "1"
        If _IsLicensed Then Code = "2"
        Code = Code & " " & Format(_StartDate.Year, "0000") & Format(_StartDate.Month, "00") & Format(_StartDate.Day, "00") & " " & _
            Format(_EndDate.Year, "0000") & Format(_EndDate.Month, "00") & Format(_EndDate.Day, "00") & " " & Format(_MaxSchedulers, "000000") & " " & Format(_MaxPlayers, "000000") & " " & Format(SerialNumber(), "0000000000")
        Code = EncryptText(Code)
        DR("Code") = Code
        ' The row is added only when it is new; an existing first row is updated in place.
        If dtlic.Rows.Count = 0 Then dtlic.Rows.Add(DR)
        WriteData(dtlic)

    End Sub
    Public Function IsDemo() As Boolean
        IsDemo = _IsDemo
    End Function
    Public Function EndDate() As Date
        EndDate = _EndDate
    End Function
    Public Function IsLicensed() As Boolean
        IsLicensed = _IsLicensed
    End Function
    Public Function MaxPlayers() As Double
        MaxPlayers = _MaxPlayers
    End Function
    Public Function MaxSchedulers() As Double
        MaxSchedulers = _MaxSchedulers
    End Function
    ''' <summary>
    ''' Each character's code plus a cycling key character's code plus 437 becomes a three-digit
    ''' group, so the output is three times as long as the input. The key index i Mod Len + 1 starts
    ''' at the key's second character and wraps. Two single-byte codes plus 437 stay below 1000, so
    ''' three digits suffice.
    ''' </summary>
    Public Function EncryptText(ByVal strText As String)

        Dim i As Integer
        Dim iAsc As Integer
        Dim EncypText As String = ""


        'if no password then do not encrypt
        If Len(_strPwd) = 0 Then
            EncypText = strText
        Else
            For i = 1 To Len(strText)
                iAsc = Asc(Mid$(strText, i, 1))
                iAsc = iAsc + Asc(Mid$(_strPwd, i Mod Len(_strPwd) + 1, 1))

                EncypText = EncypText & Format(iAsc + 437, "000")
            Next i
        End If
        EncryptText = EncypText

    End Function

    ''' <summary>
    ''' Reads the input in three-digit groups. iPwd counts 1, 2, 3 and so on, matching i in
    ''' EncryptText, so each group subtracts the same key character used to build it.
    ''' </summary>
    Public Function DecryptText(ByVal strText As String)

        Dim i As Integer
        Dim iAsc As Integer
        Dim DecypText As String = ""

        Dim iPwd As Integer

        If Len(_strPwd) = 0 Then
            DecypText = strText
        Else
            For i = 1 To Len(strText) Step +3
                iPwd = iPwd + 1
                iAsc = CType(Mid$(strText, i, 3), Integer)
                iAsc = iAsc - Asc(Mid$(_strPwd, iPwd Mod Len(_strPwd) + 1, 1))
                ' Arithmetic binds tighter than And, so this computes (iAsc - 437) And 255,
                ' keeping the result in single-byte range.
                DecypText = DecypText & Chr(iAsc - 437 And 255)
            Next i
        End If
        DecryptText = DecypText
    End Function
End Class

Imports System.Data.OleDb
Module Database

    ''' <summary>
    ''' Opens its own connection, reads every row of the named table into a new DataTable and gives
    ''' the table that name. CommandType.TableDirect makes the provider treat CommandText as a table
    ''' name rather than SQL, so tablename must name an existing table. Any failure is rethrown as a
    ''' plain Exception carrying only the message, so callers lose the original exception type.
    ''' </summary>
    Public Function GetDataTableDirect(ByVal connectionstring As String, ByVal tablename As String) As DataTable
        Dim con As New OleDbConnection(connectionstring)
        Dim ocmd As OleDb.OleDbCommand
        Dim oda As OleDbDataAdapter
        Dim dt As DataTable
        Try
            con.Open()
            dt = New DataTable
            ocmd = New OleDbCommand
            ocmd.CommandType = CommandType.TableDirect
            ocmd.CommandText = tablename
            ocmd.Connection = con
            oda = New OleDbDataAdapter(ocmd)
            oda.Fill(dt)
            dt.TableName = tablename
            con.Close()
            Return dt
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            ' Each disposal has its own Try so that a failure releasing one object cannot skip
            ' releasing the others; Finally runs after the Return value is chosen, on success and
            ' on error.
            Try
                If Not dt Is Nothing Then dt.Dispose()
            Catch ex As Exception
            End Try
            Try
                If Not oda Is Nothing Then oda.Dispose()
            Catch ex As Exception
            End Try
            Try
                If Not con Is Nothing Then
                    ' The connection is closed here as well, because an exception after Open would
                    ' skip the Close inside the Try block.
                    If con.State = ConnectionState.Open Then con.Close()
                    con.Dispose()
                End If
            Catch ex As Exception
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Follows the same open, fill, close and dispose steps as GetDataTableDirect, but runs the
    ''' given SQL text. The tablename argument only labels the returned table and plays no part in
    ''' the query.
    ''' </summary>
    Public Function GetDataText(ByVal connectionstring As String, ByVal tablename As String, ByVal text As String) As DataTable
        Dim con As New OleDbConnection(connectionstring)
        Dim ocmd As OleDb.OleDbCommand
        Dim oda As OleDbDataAdapter
        Dim dt As DataTable
        Try
            con.Open()
            dt = New DataTable
            ocmd = New OleDbCommand
            ocmd.CommandType = CommandType.Text
            ocmd.CommandText = text
            ocmd.Connection = con
            oda = New OleDbDataAdapter(ocmd)
            oda.Fill(dt)
            dt.TableName = tablename
            con.Close()
            Return dt
        Catch ex As Exception
            ' Rethrowing only the message drops the provider's exception type, so callers can
            ' catch only the general Exception.
            Throw New Exception(ex.Message)
        Finally
            Try
                If Not dt Is Nothing Then dt.Dispose()
            Catch ex As Exception
            End Try
            Try
                If Not oda Is Nothing Then oda.Dispose()
            Catch ex As Exception
            End Try
            Try
                If Not con Is Nothing Then
                    If con.State = ConnectionState.Open Then con.Close()
                    con.Dispose()
                End If
            Catch ex As Exception
            End Try
        End Try
    End Function
End Module

' Stand-in for Jet OLE DB (System.Data.OleDb), which Mono does not implement: its constructors throw
' NotImplementedException. The parts that use OleDb compile this file in when they are not built on
' Windows; a type declared here takes precedence over the framework's.
' Each database is a DataSet XML file with its schema, kept at the path that the connection
' string's "Data Source" names. The SQL understood is what the parts hold: "select * from table",
' "select top N * from table" and a TableDirect table name. Update writes back the rows that were
' added, changed and deleted, finding a changed or deleted row by all its original values, as the
' statements of a command builder do.
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    Friend Class OleDbConnection
        Implements IDisposable

        Public ConnectionString As String
        Private _State As ConnectionState = ConnectionState.Closed

        Public Sub New()
        End Sub

        Public Sub New(ByVal ConnectionString As String)
            Me.ConnectionString = ConnectionString
        End Sub

        Public ReadOnly Property State() As ConnectionState
            Get
                Return _State
            End Get
        End Property

        Public ReadOnly Property DataSource() As String
            Get
                Return Regex.Match(ConnectionString, "Data Source=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value.Trim
            End Get
        End Property

        Public Sub Open()
            ' A missing file raises InvalidOperationException in this stub; Jet reports it as an
            ' OleDbException.
            If Not IO.File.Exists(DataSource) Then Throw New InvalidOperationException("Could not find file '" & DataSource & "'.")
            _State = ConnectionState.Open
        End Sub

        Public Sub Close()
            _State = ConnectionState.Closed
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        Friend Function Load() As DataSet
            ' Every Fill and Update goes through here and leaves the connection Open, while the
            ' framework's data adapter closes again a connection it had to open itself.
            Open()
            Dim ds As New DataSet
            ds.ReadXml(DataSource, XmlReadMode.ReadSchema)
            ds.AcceptChanges()
            Return ds
        End Function

        Friend Sub Save(ByVal ds As DataSet)
            ds.AcceptChanges()
            ds.WriteXml(DataSource, XmlWriteMode.WriteSchema)
        End Sub
    End Class

    Friend Class OleDbCommand
        Implements IDisposable

        Public CommandText As String
        Public CommandType As CommandType = Global.System.Data.CommandType.Text
        Public Connection As OleDbConnection

        Private Function Parse() As Match
            Dim m As Match = Regex.Match(CommandText, "^\s*select\s+(?:top\s+(\d+)\s+)?\*\s+from\s+\[?(\w+)\]?\s*;?\s*$", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New NotSupportedException("Statement not supported: " & CommandText)
            Return m
        End Function

        Friend ReadOnly Property TableName() As String
            Get
                If CommandType = Global.System.Data.CommandType.TableDirect Then Return CommandText
                Return Parse().Groups(2).Value
            End Get
        End Property

        ''' <summary>
        ''' 0 means all rows.
        ''' </summary>
        Friend ReadOnly Property TopRows() As Integer
            Get
                If CommandType = Global.System.Data.CommandType.TableDirect OrElse Not Parse().Groups(1).Success Then Return 0
                Return CInt(Parse().Groups(1).Value)
            End Get
        End Property

        Friend Function Table(ByVal ds As DataSet) As DataTable
            If Not ds.Tables.Contains(TableName) Then Throw New InvalidOperationException("The database engine cannot find the input table or query '" & TableName & "'.")
            Return ds.Tables(TableName)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Friend Class OleDbDataAdapter
        Implements IDisposable

        Public SelectCommand As OleDbCommand
        Friend CommandBuilder As OleDbCommandBuilder

        Public Sub New()
        End Sub

        Public Sub New(ByVal SelectCommand As OleDbCommand)
            Me.SelectCommand = SelectCommand
        End Sub

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Dim source As DataTable = SelectCommand.Table(SelectCommand.Connection.Load())
            If dataTable.Columns.Count = 0 Then
                For Each c As DataColumn In source.Columns
                    dataTable.Columns.Add(c.ColumnName, c.DataType)
                Next
            End If
            Dim count As Integer = 0
            For Each r As DataRow In source.Rows
                If count = SelectCommand.TopRows AndAlso count > 0 Then Exit For
                ' Values go in by position, whereas DataAdapter.Fill matches columns by name, so a
                ' table whose columns already exist must list them in the file's order.
                dataTable.LoadDataRow(r.ItemArray, True)
                count += 1
            Next
            Return count
        End Function

        Public Function Update(ByVal dataTable As DataTable) As Integer
            If CommandBuilder Is Nothing Then Throw New InvalidOperationException("Update requires a command builder for the adapter.")
            Dim ds As DataSet = SelectCommand.Connection.Load()
            Dim target As DataTable = SelectCommand.Table(ds)
            Dim count As Integer = 0
            For Each row As DataRow In dataTable.Rows
                Select Case row.RowState
                    Case DataRowState.Added
                        Dim newRow As DataRow = target.NewRow
                        For Each c As DataColumn In dataTable.Columns
                            newRow(c.ColumnName) = row(c)
                        Next
                        target.Rows.Add(newRow)
                    Case DataRowState.Modified, DataRowState.Deleted
                        Dim match As DataRow = FindOriginal(target, row)
                        If match Is Nothing Then Throw New DBConcurrencyException("Concurrency violation: the command affected 0 of the expected 1 records.")
                        If row.RowState = DataRowState.Deleted Then
                            match.Delete()
                        Else
                            For Each c As DataColumn In dataTable.Columns
                                match(c.ColumnName) = row(c)
                            Next
                        End If
                    Case Else
                        Continue For
                End Select
                count += 1
            Next
            SelectCommand.Connection.Save(ds)
            dataTable.AcceptChanges()
            Return count
        End Function

        Private Function FindOriginal(ByVal target As DataTable, ByVal row As DataRow) As DataRow
            For Each candidate As DataRow In target.Rows
                If candidate.RowState = DataRowState.Deleted Then Continue For
                Dim same As Boolean = True
                For Each c As DataColumn In row.Table.Columns
                    If Not Object.Equals(candidate(c.ColumnName), row(c, DataRowVersion.Original)) Then same = False
                Next
                If same Then Return candidate
            Next
            Return Nothing
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Friend Class OleDbCommandBuilder
        Implements IDisposable

        Public QuotePrefix As String = ""
        Public QuoteSuffix As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal adapter As OleDbDataAdapter)
            adapter.CommandBuilder = Me
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace

' Stand-in for the dBase inventory system and its OLE DB provider, compiled into the program only
' off Windows (Mono implements no OLE DB). It declares just the OleDb members the program calls and
' runs the dBase SQL on the SQLite file named by the connection string's Data Source, through
' Mono.Data.Sqlite; a new file gets the tables of dBase.sql.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Friend ReadOnly Sqlite As SqliteConnection

        ''' <summary>
        ''' Unlike OleDbConnection, which only parses the connection string, this constructor reads
        ''' Data Source and, when that file does not exist, creates it as an SQLite file and runs
        ''' the embedded schema script on it.
        ''' </summary>
        Public Sub New(connectionString As String)
            Dim builder As New DbConnectionStringBuilder With {.ConnectionString = connectionString}
            Dim file As String = builder("Data Source")
            Dim isNew As Boolean = Not IO.File.Exists(file)
            Sqlite = New SqliteConnection("Data Source=" & file & ";Version=3")
            If isNew Then
                Sqlite.Open()
                Using schema As New IO.StreamReader(GetType(OleDbConnection).Assembly.GetManifestResourceStream("dBase.sql")),
                      command As New SqliteCommand(schema.ReadToEnd(), Sqlite)
                    command.ExecuteNonQuery()
                End Using
                Sqlite.Close()
            End If
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return Sqlite.State
            End Get
        End Property

        Public Sub Open()
            Sqlite.Open()
        End Sub

        Public Sub Close()
            Sqlite.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Sqlite.Dispose()
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Values As New List(Of Object)

        ' OLE DB parameters are positional: the name is not used.
        Public Function AddWithValue(name As String, value As Object) As Object
            Values.Add(value)
            ' Hands back the value itself, where OleDbParameterCollection.AddWithValue returns the
            ' new OleDbParameter.
            Return value
        End Function
    End Class

    Public Class OleDbCommand
        Private ReadOnly Sql As String
        Private ReadOnly Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New(sql As String, connection As OleDbConnection)
            Me.Sql = sql
            Me.Connection = connection
        End Sub

        ' Like OLE DB, a command needs an open connection.
        Private Function Run(Of T)(work As Func(Of SqliteCommand, T)) As T
            If Connection.State <> ConnectionState.Open Then
                Throw New InvalidOperationException("The command requires an open and available Connection.")
            End If
            Using command As New SqliteCommand(Sql, Connection.Sqlite)
                For Each value As Object In Parameters.Values
                    command.Parameters.Add(New SqliteParameter With {.Value = value})
                Next
                Return work(command)
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Return Run(Function(command) command.ExecuteScalar())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return Run(Function(command) command.ExecuteNonQuery())
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return Run(Function(command) New OleDbDataReader(command))
        End Function
    End Class

    ' The rows are read at once, so the reader outlives the SQLite command; it hands on to them.
    Public Class OleDbDataReader
        Inherits DbDataReader

        Private ReadOnly Rows As DataTableReader

        Friend Sub New(command As SqliteCommand)
            Dim table As New DataTable
            Using reader = command.ExecuteReader()
                table.Load(reader)
            End Using
            Rows = table.CreateDataReader()
        End Sub

        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return Rows(ordinal)
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return Rows(name)
            End Get
        End Property
        Public Overrides ReadOnly Property Depth As Integer = 0
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return Rows.FieldCount
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return Rows.HasRows
            End Get
        End Property
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return Rows.IsClosed
            End Get
        End Property
        ''' <summary>
        ''' Fixed at -1 in this stub, even after statements that change rows, for which an OleDb
        ''' reader reports the count.
        ''' </summary>
        Public Overrides ReadOnly Property RecordsAffected As Integer = -1
        Public Overrides Sub Close()
            Rows.Close()
        End Sub
        Public Overrides Function Read() As Boolean
            Return Rows.Read()
        End Function
        ''' <summary>
        ''' Always false here: only the first result set is loaded into the table, so the later
        ''' result sets of a batch are lost, where OleDb moves on to the next one.
        ''' </summary>
        Public Overrides Function NextResult() As Boolean
            Return False
        End Function
        Public Overrides Function GetSchemaTable() As DataTable
            Return Rows.GetSchemaTable()
        End Function
        Public Overrides Function GetName(ordinal As Integer) As String
            Return Rows.GetName(ordinal)
        End Function
        Public Overrides Function GetOrdinal(name As String) As Integer
            Return Rows.GetOrdinal(name)
        End Function
        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return Rows.GetDataTypeName(ordinal)
        End Function
        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            Return Rows.GetFieldType(ordinal)
        End Function
        Public Overrides Function GetValue(ordinal As Integer) As Object
            Return Rows.GetValue(ordinal)
        End Function
        Public Overrides Function GetValues(values() As Object) As Integer
            Return Rows.GetValues(values)
        End Function
        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return Rows.IsDBNull(ordinal)
        End Function
        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return Rows.GetBoolean(ordinal)
        End Function
        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return Rows.GetByte(ordinal)
        End Function
        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Return Rows.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return Rows.GetChar(ordinal)
        End Function
        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Return Rows.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetDateTime(ordinal As Integer) As Date
            Return Rows.GetDateTime(ordinal)
        End Function
        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return Rows.GetDecimal(ordinal)
        End Function
        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return Rows.GetDouble(ordinal)
        End Function
        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return Rows.GetFloat(ordinal)
        End Function
        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return Rows.GetGuid(ordinal)
        End Function
        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return Rows.GetInt16(ordinal)
        End Function
        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return Rows.GetInt32(ordinal)
        End Function
        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return Rows.GetInt64(ordinal)
        End Function
        Public Overrides Function GetString(ordinal As Integer) As String
            Return Rows.GetString(ordinal)
        End Function
        Public Overrides Function GetEnumerator() As IEnumerator
            Return Rows.GetEnumerator()
        End Function
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly Command As OleDbCommand
        Private ReadOnly Connection As OleDbConnection

        Public Sub New(sql As String, connection As OleDbConnection)
            Command = New OleDbCommand(sql, connection)
            Me.Connection = connection
        End Sub

        ' Like a data adapter, Fill opens a closed connection for the call and closes it again.
        Public Function Fill(dataSet As DataSet) As Integer
            Dim wasClosed As Boolean = Connection.State <> ConnectionState.Open
            If wasClosed Then Connection.Open()
            Try
                Dim reader As IDataReader = Command.ExecuteReader()
                ' Rows go into the set's first table whatever its name, or else into a new table
                ' with DataTableCollection's default name (Table1), whereas a data adapter fills
                ' or creates the table named Table.
                Dim table As DataTable = If(dataSet.Tables.Count > 0, dataSet.Tables(0), dataSet.Tables.Add())
                Dim before As Integer = table.Rows.Count
                table.Load(reader)
                Return table.Rows.Count - before
            Finally
                If wasClosed Then Connection.Close()
            End Try
        End Function
    End Class
End Namespace

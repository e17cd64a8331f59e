' Stand-in for the Jet OLE DB provider, which Mono does not implement: the System.Data.OleDb members
' that Form2 calls, handing the SQL on as given to SQLite through Mono.Data.Sqlite. The file named
' by the connection string's Data Source is an SQLite database.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

Public Class OleDbConnection
    Friend ReadOnly Conexao As SqliteConnection

    Public Sub New(ByVal connectionString As String)
        Dim partes As New DbConnectionStringBuilder()
        partes.ConnectionString = connectionString
        Conexao = New SqliteConnection("Data Source=" & CStr(partes("Data Source")))
    End Sub

    Public Sub Open()
        Conexao.Open()
    End Sub

    Public Sub Close()
        Conexao.Close()
    End Sub

    Public ReadOnly Property State() As ConnectionState
        Get
            Return Conexao.State
        End Get
    End Property
End Class

Public Class OleDbCommand
    Private ReadOnly comando As SqliteCommand

    Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
        comando = New SqliteCommand(cmdText, connection.Conexao)
        Parameters = New OleDbParameterCollection(comando)
    End Sub

    Public ReadOnly Property Parameters() As OleDbParameterCollection

    Public Function ExecuteNonQuery() As Integer
        Return comando.ExecuteNonQuery()
    End Function

    Public Function ExecuteReader() As OleDbDataReader
        Return New OleDbDataReader(comando.ExecuteReader())
    End Function

    Public Function ExecuteScalar() As Object
        Return comando.ExecuteScalar()
    End Function
End Class

Public Class OleDbParameterCollection
    Private ReadOnly comando As SqliteCommand

    Friend Sub New(ByVal comando As SqliteCommand)
        Me.comando = comando
    End Sub

    ' OLE DB binds "?" marks by position: the parameter goes in unnamed, in the order it is added,
    ' and SQLite takes its type from the value.
    Public Function Add(ByVal name As String, ByVal oleDbType As OleDbType) As SqliteParameter
        Dim parametro As New SqliteParameter()
        comando.Parameters.Add(parametro)
        Return parametro
    End Function
End Class

Public Class OleDbDataReader
    Private ReadOnly leitor As SqliteDataReader

    Friend Sub New(ByVal leitor As SqliteDataReader)
        Me.leitor = leitor
    End Sub

    Public ReadOnly Property HasRows() As Boolean
        Get
            Return leitor.HasRows
        End Get
    End Property
End Class

Public Class OleDbDataAdapter
    Private ReadOnly adaptador As SqliteDataAdapter

    Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
        adaptador = New SqliteDataAdapter(selectCommandText, selectConnection.Conexao)
    End Sub

    Public Function Fill(ByVal dataSet As DataSet) As Integer
        Return adaptador.Fill(dataSet)
    End Function
End Class

End Namespace

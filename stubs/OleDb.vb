' Stand-in for the Jet OLE DB provider (System.Data.OleDb), which Mono does not implement:
' each call is handed on to Mono.Data.Sqlite, on the file that the connection string's Data Source names.
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Inner As SqliteConnection

        Public Sub New(ByVal connstring As String)
            Dim builder As New Common.DbConnectionStringBuilder()
            builder.ConnectionString = connstring
            ' Keeps only Data Source; the real OleDbConnection also passes Provider and other keys
            ' to an OLE DB provider.
            Inner = New SqliteConnection("Data Source=" & CStr(builder("Data Source")))
        End Sub

        Public ReadOnly Property State() As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Friend ReadOnly Inner As SqliteCommand

        Public Sub New(ByVal query As String, ByVal conn As OleDbConnection)
            Inner = New SqliteCommand(query, conn.Inner)
        End Sub

        Public ReadOnly Property Parameters() As SqliteParameterCollection
            Get
                Return Inner.Parameters
            End Get
        End Property

        Public Property CommandText() As String
            Get
                Return Inner.CommandText
            End Get
            Set(ByVal value As String)
                Inner.CommandText = value
            End Set
        End Property

        Public Function ExecuteNonQuery() As Integer
            Return Inner.ExecuteNonQuery()
        End Function

        Public Function ExecuteScalar() As Object
            Return Inner.ExecuteScalar()
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader() With {.Inner = Inner.ExecuteReader()}
        End Function
    End Class

    ''' <summary>
    ''' Only IsClosed and Close exist here, unlike the real reader, which also reads rows.
    ''' </summary>
    Public Class OleDbDataReader
        Friend Inner As SqliteDataReader

        Public ReadOnly Property IsClosed() As Boolean
            Get
                Return Inner.IsClosed
            End Get
        End Property

        Public Sub Close()
            Inner.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Public Property SelectCommand() As OleDbCommand

        Public Sub New(ByVal query As String, ByVal conn As OleDbConnection)
            SelectCommand = New OleDbCommand(query, conn)
        End Sub

        Public Function Fill(ByVal dt As DataTable) As Integer
            Return New SqliteDataAdapter(SelectCommand.Inner).Fill(dt)
        End Function
    End Class

End Namespace

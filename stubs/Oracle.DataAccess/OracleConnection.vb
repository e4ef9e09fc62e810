' Stand-in for ODP.NET's OracleConnection: hands every call on to an NpgsqlConnection, whose
' ConnectionString names the PostgreSQL server that stubs/pgserver.sh starts.
Public Class OracleConnection
    Friend ReadOnly mcnnNpgsql As New NpgsqlConnection

    Public Property ConnectionString As String
        Get
            Return mcnnNpgsql.ConnectionString
        End Get
        Set(value As String)
            mcnnNpgsql.ConnectionString = value
        End Set
    End Property

    Public Sub Open()
        mcnnNpgsql.Open()
    End Sub

    Public Sub Close()
        mcnnNpgsql.Close()
    End Sub

    Public Function BeginTransaction() As OracleTransaction
        Return New OracleTransaction(mcnnNpgsql.BeginTransaction())
    End Function
End Class

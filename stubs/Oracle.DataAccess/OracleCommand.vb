' Stand-in for ODP.NET's OracleCommand: hands every call on to an NpgsqlCommand. The SQL text
' goes through as it is.
Public Class OracleCommand
    ''' <summary>
    ''' Unlike ODP.NET's OracleCommand, a DbCommand, this class has no base type: no Dispose, no
    ''' Parameters, so values must sit inside CommandText.
    ''' </summary>
    Private ReadOnly mcmdNpgsql As New NpgsqlCommand
    Private mcnnOracle As OracleConnection
    Private mtrnOracle As OracleTransaction

    Public Property CommandText As String
        Get
            Return mcmdNpgsql.CommandText
        End Get
        Set(value As String)
            mcmdNpgsql.CommandText = value
        End Set
    End Property

    Public Property CommandType As CommandType
        Get
            Return mcmdNpgsql.CommandType
        End Get
        Set(value As CommandType)
            mcmdNpgsql.CommandType = value
        End Set
    End Property

    Public Property Connection As OracleConnection
        Get
            Return mcnnOracle
        End Get
        Set(value As OracleConnection)
            mcnnOracle = value
            mcmdNpgsql.Connection = value?.mcnnNpgsql
        End Set
    End Property

    Public Property Transaction As OracleTransaction
        Get
            Return mtrnOracle
        End Get
        Set(value As OracleTransaction)
            mtrnOracle = value
            mcmdNpgsql.Transaction = value?.mtrnNpgsql
        End Set
    End Property

    Public Function ExecuteReader() As OracleDataReader
        Return New OracleDataReader(mcmdNpgsql.ExecuteReader())
    End Function

    Public Function ExecuteNonQuery() As Integer
        Return mcmdNpgsql.ExecuteNonQuery()
    End Function
End Class

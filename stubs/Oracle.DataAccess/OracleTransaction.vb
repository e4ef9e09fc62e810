' Stand-in for ODP.NET's OracleTransaction: hands every call on to an NpgsqlTransaction.
Public Class OracleTransaction
    Friend ReadOnly mtrnNpgsql As NpgsqlTransaction

    Friend Sub New(trnNpgsql As NpgsqlTransaction)
        mtrnNpgsql = trnNpgsql
    End Sub

    Public Sub Commit()
        mtrnNpgsql.Commit()
    End Sub

    Public Sub Rollback()
        mtrnNpgsql.Rollback()
    End Sub
End Class

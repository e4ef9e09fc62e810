' Stand-in for ODP.NET's OracleDataReader: a DbDataReader that hands every call on to an
' NpgsqlDataReader, so that DataTable.Load and the default Item work as on Oracle's reader.
Public Class OracleDataReader
    Inherits DbDataReader

    ''' <summary>
    ''' ODP.NET's reader also offers Oracle-typed getters such as GetOracleDecimal and
    ''' GetOracleString; this one has only the DbDataReader members.
    ''' </summary>
    Private ReadOnly mdrdNpgsql As NpgsqlDataReader

    Friend Sub New(drdNpgsql As NpgsqlDataReader)
        mdrdNpgsql = drdNpgsql
    End Sub

    Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
        Get
            Return mdrdNpgsql(ordinal)
        End Get
    End Property

    Default Public Overrides ReadOnly Property Item(name As String) As Object
        Get
            Return mdrdNpgsql(name)
        End Get
    End Property

    Public Overrides ReadOnly Property Depth As Integer
        Get
            Return mdrdNpgsql.Depth
        End Get
    End Property

    Public Overrides ReadOnly Property FieldCount As Integer
        Get
            Return mdrdNpgsql.FieldCount
        End Get
    End Property

    Public Overrides ReadOnly Property HasRows As Boolean
        Get
            Return mdrdNpgsql.HasRows
        End Get
    End Property

    Public Overrides ReadOnly Property IsClosed As Boolean
        Get
            Return mdrdNpgsql.IsClosed
        End Get
    End Property

    Public Overrides ReadOnly Property RecordsAffected As Integer
        Get
            Return mdrdNpgsql.RecordsAffected
        End Get
    End Property

    Public Overrides Function Read() As Boolean
        Return mdrdNpgsql.Read()
    End Function

    Public Overrides Function NextResult() As Boolean
        Return mdrdNpgsql.NextResult()
    End Function

    Public Overrides Sub Close()
        mdrdNpgsql.Close()
    End Sub

    Public Overrides Function GetSchemaTable() As DataTable
        Return mdrdNpgsql.GetSchemaTable()
    End Function

    Public Overrides Function GetEnumerator() As IEnumerator
        Return mdrdNpgsql.GetEnumerator()
    End Function

    Public Overrides Function GetName(ordinal As Integer) As String
        Return mdrdNpgsql.GetName(ordinal)
    End Function

    Public Overrides Function GetOrdinal(name As String) As Integer
        Return mdrdNpgsql.GetOrdinal(name)
    End Function

    Public Overrides Function GetDataTypeName(ordinal As Integer) As String
        Return mdrdNpgsql.GetDataTypeName(ordinal)
    End Function

    ''' <summary>
    ''' Field types and values follow Npgsql's mapping of the PostgreSQL columns, not ODP.NET's
    ''' mapping of Oracle types.
    ''' </summary>
    Public Overrides Function GetFieldType(ordinal As Integer) As Type
        Return mdrdNpgsql.GetFieldType(ordinal)
    End Function

    Public Overrides Function GetValue(ordinal As Integer) As Object
        Return mdrdNpgsql.GetValue(ordinal)
    End Function

    Public Overrides Function GetValues(values() As Object) As Integer
        Return mdrdNpgsql.GetValues(values)
    End Function

    Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
        Return mdrdNpgsql.IsDBNull(ordinal)
    End Function

    Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
        Return mdrdNpgsql.GetBoolean(ordinal)
    End Function

    Public Overrides Function GetByte(ordinal As Integer) As Byte
        Return mdrdNpgsql.GetByte(ordinal)
    End Function

    Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
        Return mdrdNpgsql.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function

    Public Overrides Function GetChar(ordinal As Integer) As Char
        Return mdrdNpgsql.GetChar(ordinal)
    End Function

    Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
        Return mdrdNpgsql.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function

    Public Overrides Function GetDateTime(ordinal As Integer) As Date
        Return mdrdNpgsql.GetDateTime(ordinal)
    End Function

    Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
        Return mdrdNpgsql.GetDecimal(ordinal)
    End Function

    Public Overrides Function GetDouble(ordinal As Integer) As Double
        Return mdrdNpgsql.GetDouble(ordinal)
    End Function

    Public Overrides Function GetFloat(ordinal As Integer) As Single
        Return mdrdNpgsql.GetFloat(ordinal)
    End Function

    Public Overrides Function GetGuid(ordinal As Integer) As Guid
        Return mdrdNpgsql.GetGuid(ordinal)
    End Function

    Public Overrides Function GetInt16(ordinal As Integer) As Short
        Return mdrdNpgsql.GetInt16(ordinal)
    End Function

    Public Overrides Function GetInt32(ordinal As Integer) As Integer
        Return mdrdNpgsql.GetInt32(ordinal)
    End Function

    Public Overrides Function GetInt64(ordinal As Integer) As Long
        Return mdrdNpgsql.GetInt64(ordinal)
    End Function

    Public Overrides Function GetString(ordinal As Integer) As String
        Return mdrdNpgsql.GetString(ordinal)
    End Function
End Class

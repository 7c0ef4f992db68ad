' Stand-in for Oracle's System.Data.OracleClient, which .NET 10 lacks and whose server can't be had
' here. It holds only what clsBAIHN and clsCommDB call, and hands the work to MySqlConnector on the
' MariaDB server that stubs/oracle-db.sh starts in sql_mode ORACLE.
Imports System.Data.Common
Imports MySqlConnector

''' <summary>
''' Oracle's OracleConnection is a DbConnection, but this class derives from nothing and has no
''' Dispose, so it can't be used in Using or passed where a DbConnection is expected.
''' </summary>
Public Class OracleConnection
    Friend ReadOnly cnnMySql As New MySqlConnection

    ''' <summary>
    ''' Like Oracle's client, a command runs in the connection's open transaction, if any, whatever
    ''' its Transaction holds, so one whose transaction has ended runs outside it.
    ''' </summary>
    Public Property ConnectionString As String
        Get
            Return cnnMySql.ConnectionString
        End Get
        Set(ByVal value As String)
            cnnMySql.ConnectionString = New MySqlConnectionStringBuilder(value) With {.IgnoreCommandTransaction = True}.ConnectionString
        End Set
    End Property

    Public Sub Open()
        cnnMySql.Open()
    End Sub

    Public Sub Close()
        cnnMySql.Close()
    End Sub

    Public Function BeginTransaction() As OracleTransaction
        Return New OracleTransaction(cnnMySql.BeginTransaction())
    End Function
End Class

Public Class OracleTransaction
    Private ReadOnly trnMySql As MySqlTransaction

    Friend Sub New(ByVal trn As MySqlTransaction)
        trnMySql = trn
    End Sub

    Public Sub Commit()
        trnMySql.Commit()
    End Sub

    Public Sub Rollback()
        trnMySql.Rollback()
    End Sub
End Class

''' <summary>
''' Oracle's OracleCommand has Parameters, ExecuteScalar and Dispose, but this one has none of them,
''' so SQL runs only as literal text through these two Execute methods.
''' </summary>
Public Class OracleCommand
    Public Property CommandText As String
    Public Property Connection As OracleConnection
    Public Property Transaction As OracleTransaction
    Public Property CommandType As CommandType = CommandType.Text

    Private Function NewCommand() As MySqlCommand
        ' If Connection is Nothing, this fails with a NullReferenceException, whereas Oracle's
        ' client raises an InvalidOperationException.
        Return New MySqlCommand(CommandText, Connection.cnnMySql) With {.CommandType = CommandType}
    End Function

    Public Function ExecuteReader() As OracleDataReader
        Return New OracleDataReader(NewCommand().ExecuteReader())
    End Function

    Public Function ExecuteNonQuery() As Integer
        Return NewCommand().ExecuteNonQuery()
    End Function
End Class

''' <summary>
''' A DbDataReader, so that DataTable.Load reads it; every member hands on to MySqlDataReader.
''' </summary>
Public Class OracleDataReader
    Inherits DbDataReader

    Private ReadOnly drdMySql As MySqlDataReader

    Friend Sub New(ByVal drd As MySqlDataReader)
        drdMySql = drd
    End Sub

    Public Overrides Sub Close()
        drdMySql.Close()
    End Sub

    Public Overrides Function Read() As Boolean
        Return drdMySql.Read()
    End Function

    Public Overrides Function NextResult() As Boolean
        Return drdMySql.NextResult()
    End Function

    Public Overrides Function GetSchemaTable() As DataTable
        Return drdMySql.GetSchemaTable()
    End Function

    Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
        Get
            Return drdMySql.Item(ordinal)
        End Get
    End Property

    Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
        Get
            Return drdMySql.Item(name)
        End Get
    End Property

    Public Overrides ReadOnly Property IsClosed As Boolean
        Get
            Return drdMySql.IsClosed
        End Get
    End Property

    Public Overrides ReadOnly Property Depth As Integer
        Get
            Return drdMySql.Depth
        End Get
    End Property

    Public Overrides ReadOnly Property FieldCount As Integer
        Get
            Return drdMySql.FieldCount
        End Get
    End Property

    Public Overrides ReadOnly Property HasRows As Boolean
        Get
            Return drdMySql.HasRows
        End Get
    End Property

    Public Overrides ReadOnly Property RecordsAffected As Integer
        Get
            Return drdMySql.RecordsAffected
        End Get
    End Property

    Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
        Return drdMySql.GetBoolean(ordinal)
    End Function

    Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
        Return drdMySql.GetByte(ordinal)
    End Function

    Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
        Return drdMySql.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function

    Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
        Return drdMySql.GetChar(ordinal)
    End Function

    Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
        Return drdMySql.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function

    Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
        Return drdMySql.GetDataTypeName(ordinal)
    End Function

    Public Overrides Function GetDateTime(ByVal ordinal As Integer) As Date
        Return drdMySql.GetDateTime(ordinal)
    End Function

    Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
        Return drdMySql.GetDecimal(ordinal)
    End Function

    Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
        Return drdMySql.GetDouble(ordinal)
    End Function

    Public Overrides Function GetEnumerator() As IEnumerator
        Return drdMySql.GetEnumerator()
    End Function

    Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
        Return drdMySql.GetFieldType(ordinal)
    End Function

    Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
        Return drdMySql.GetFloat(ordinal)
    End Function

    Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
        Return drdMySql.GetGuid(ordinal)
    End Function

    Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
        Return drdMySql.GetInt16(ordinal)
    End Function

    Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
        Return drdMySql.GetInt32(ordinal)
    End Function

    Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
        Return drdMySql.GetInt64(ordinal)
    End Function

    Public Overrides Function GetName(ByVal ordinal As Integer) As String
        Return drdMySql.GetName(ordinal)
    End Function

    Public Overrides Function GetOrdinal(ByVal name As String) As Integer
        Return drdMySql.GetOrdinal(name)
    End Function

    Public Overrides Function GetString(ByVal ordinal As Integer) As String
        Return drdMySql.GetString(ordinal)
    End Function

    Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
        Return drdMySql.GetValue(ordinal)
    End Function

    Public Overrides Function GetValues(ByVal values() As Object) As Integer
        Return drdMySql.GetValues(values)
    End Function

    Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
        Return drdMySql.IsDBNull(ordinal)
    End Function
End Class

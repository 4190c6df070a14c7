' Stand-in for Oracle's client (System.Data.OracleClient) and the Oracle server: the whole result is
' read at once, numbers as Decimal (Oracle's NUMBER) and text as String, and served by a
' DataTableReader. The members below are those that DbDataReader requires.
Imports System.Data.Common
Imports Microsoft.Data.Sqlite

Public Class OracleDataReader
    Inherits DbDataReader

    Private ReadOnly mrdr As DataTableReader

    Friend Sub New(ByVal rdr As SqliteDataReader)
        ' The whole result is copied here and the SQLite reader is disposed before the caller
        ' reads a row. OracleClient's reader fetches rows from the server as it goes.
        mrdr = fnc結果読込(rdr).CreateDataReader()
    End Sub

    Private Shared Function fnc結果読込(ByVal rdr As SqliteDataReader) As DataTable
        Dim tbl As New DataTable
        Dim lstRows As New List(Of Object())
        While rdr.Read()
            Dim objValues(rdr.FieldCount - 1) As Object
            rdr.GetValues(objValues)
            lstRows.Add(objValues)
        End While
        For intCol As Integer = 0 To rdr.FieldCount - 1
            Dim ii As Integer = intCol
            ' 文字列が一つでもあれば文字列の列、数値だけなら Decimal の列
            Dim typ As Type = GetType(String)
            If lstRows.Exists(Function(o) TypeOf o(ii) Is Long OrElse TypeOf o(ii) Is Double) AndAlso
               Not lstRows.Exists(Function(o) TypeOf o(ii) Is String) Then
                typ = GetType(Decimal)
            End If
            tbl.Columns.Add(rdr.GetName(intCol), typ)
        Next
        For Each objValues As Object() In lstRows
            tbl.Rows.Add(objValues)
        Next
        Return tbl
    End Function

    Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
        Get
            Return mrdr(ordinal)
        End Get
    End Property
    Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
        Get
            Return mrdr(name)
        End Get
    End Property
    Public Overrides ReadOnly Property Depth As Integer
        Get
            Return mrdr.Depth
        End Get
    End Property
    Public Overrides ReadOnly Property FieldCount As Integer
        Get
            Return mrdr.FieldCount
        End Get
    End Property
    Public Overrides ReadOnly Property HasRows As Boolean
        Get
            Return mrdr.HasRows
        End Get
    End Property
    Public Overrides ReadOnly Property IsClosed As Boolean
        Get
            Return mrdr.IsClosed
        End Get
    End Property
    Public Overrides ReadOnly Property RecordsAffected As Integer
        Get
            Return mrdr.RecordsAffected
        End Get
    End Property
    Public Overrides Sub Close()
        mrdr.Close()
    End Sub
    Public Overrides Function GetSchemaTable() As DataTable
        Return mrdr.GetSchemaTable()
    End Function
    Public Overrides Function Read() As Boolean
        Return mrdr.Read()
    End Function
    Public Overrides Function NextResult() As Boolean
        Return mrdr.NextResult()
    End Function
    Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
        Return mrdr.GetBoolean(ordinal)
    End Function
    Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
        Return mrdr.GetByte(ordinal)
    End Function
    Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
        Return mrdr.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function
    Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
        Return mrdr.GetChar(ordinal)
    End Function
    Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
        Return mrdr.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function
    Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
        Return mrdr.GetDataTypeName(ordinal)
    End Function
    Public Overrides Function GetDateTime(ByVal ordinal As Integer) As Date
        Return mrdr.GetDateTime(ordinal)
    End Function
    Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
        Return mrdr.GetDecimal(ordinal)
    End Function
    Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
        Return mrdr.GetDouble(ordinal)
    End Function
    Public Overrides Function GetEnumerator() As IEnumerator
        Return mrdr.GetEnumerator()
    End Function
    Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
        Return mrdr.GetFieldType(ordinal)
    End Function
    Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
        Return mrdr.GetFloat(ordinal)
    End Function
    Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
        Return mrdr.GetGuid(ordinal)
    End Function
    Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
        Return mrdr.GetInt16(ordinal)
    End Function
    Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
        Return mrdr.GetInt32(ordinal)
    End Function
    Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
        Return mrdr.GetInt64(ordinal)
    End Function
    Public Overrides Function GetName(ByVal ordinal As Integer) As String
        Return mrdr.GetName(ordinal)
    End Function
    Public Overrides Function GetOrdinal(ByVal name As String) As Integer
        Return mrdr.GetOrdinal(name)
    End Function
    Public Overrides Function GetString(ByVal ordinal As Integer) As String
        Return mrdr.GetString(ordinal)
    End Function
    Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
        Return mrdr.GetValue(ordinal)
    End Function
    Public Overrides Function GetValues(ByVal values() As Object) As Integer
        Return mrdr.GetValues(values)
    End Function
    Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
        Return mrdr.IsDBNull(ordinal)
    End Function

End Class

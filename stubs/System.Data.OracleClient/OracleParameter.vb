' Stand-in for Oracle's client (System.Data.OracleClient) and the Oracle server: a bind variable.

Public Enum OracleType
    Number
    VarChar
End Enum

Public Class OracleParameter

    Public Property ParameterName As String
    Public Property OracleType As OracleType
    Public Property Value As Object

    Public Sub New(ByVal strName As String, ByVal typ As OracleType)
        ParameterName = strName
        OracleType = typ
    End Sub

End Class

' Stand-in for a member that outside code lacks: Npgsql no longer has NpgsqlException.Code.
' This extension returns the SQLSTATE of a server error (PostgresException.SqlState), Nothing otherwise.
Imports System.Runtime.CompilerServices

Public Module NpgsqlExceptionCode
    <Extension()>
    Public Function Code(ByVal ex As Npgsql.NpgsqlException) As String
        Dim pg As Npgsql.PostgresException = TryCast(ex, Npgsql.PostgresException)
        Return If(pg Is Nothing, Nothing, pg.SqlState)
    End Function
End Module

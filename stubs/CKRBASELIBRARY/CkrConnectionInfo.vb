' Stand-in for CKRBASELIBRARY.CkrConnectionInfo of the company's base library: the connection
' settings, read from the environment variables OBTAREN_CONNECTION_KYU and OBTAREN_CONNECTION_COM,
' each with a default on this machine's PostgreSQL.
Imports System.Data.Common

Namespace CKRBASELIBRARY

    Public Class CkrConnectionInfo

        Private Const DEFAULT_CONNECTION As String = "Host=localhost;Database=obtaren;Username=postgres;Search Path=dbo"

        ''' <summary>給与DB</summary>
        Public Shared ReadOnly Property ConnectionStringKyu As String =
            If(Environment.GetEnvironmentVariable("OBTAREN_CONNECTION_KYU"), DEFAULT_CONNECTION)

        ''' <summary>COMMON DB</summary>
        Public Shared ReadOnly Property ConnectionStringCom As String =
            If(Environment.GetEnvironmentVariable("OBTAREN_CONNECTION_COM"), DEFAULT_CONNECTION)

        ''' <summary>The database that ConnectionStringCom opens.</summary>
        Public Shared ReadOnly Property InitialDatabaseCom As String =
            CStr(New DbConnectionStringBuilder With {.ConnectionString = ConnectionStringCom}("Database"))

    End Class

End Namespace

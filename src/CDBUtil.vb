Imports System.Configuration
Imports MySql.Data.MySqlClient

Namespace POSControl

    ' Database access for the pages: the connection string "POSConnection" comes from Web.config.
    Public Class CDBUtil

        ''' <summary>
        ''' Opens the connection before returning it, so the caller gets an open connection and is
        ''' responsible for closing it; if Web.config has no "POSConnection" entry, the lookup
        ''' returns Nothing and reading ConnectionString throws.
        ''' </summary>
        Public Function EstablishConnection() As MySqlConnection
            Dim objCnn As New MySqlConnection(ConfigurationManager.ConnectionStrings("POSConnection").ConnectionString)
            objCnn.Open()
            Return objCnn
        End Function

        ''' <summary>
        ''' Runs the SQL text as given on the caller's connection. Fill leaves an already open
        ''' connection open, so this method never closes it, and only the adapter is disposed here.
        ''' </summary>
        Public Function List(ByVal sql As String, ByVal objCnn As MySqlConnection) As DataTable
            Dim dt As New DataTable
            Using da As New MySqlDataAdapter(sql, objCnn)
                da.Fill(dt)
            End Using
            Return dt
        End Function

    End Class

End Namespace

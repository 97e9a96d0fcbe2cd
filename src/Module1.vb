Imports MySql.Data.MySqlClient

Module Module1
    ' The program's one connection to the hamlog database on this PC.
    Private conn As MySqlConnection
    Public MySqlOpen As Boolean = False

    ''' <summary>
    ''' Must run before the other members, which all use conn; each call builds a new connection and
    ''' opens it at once.
    ''' </summary>
    Public Sub sql_st()
        conn = New MySqlConnection("Server=localhost;Database=hamlog;User Id=hamlog;Password=hamlog")
        conn.Open()
    End Sub

    Public Sub sql_cl()
        conn.Close()
    End Sub

    Public Sub sql_result_no(ByVal sql As String)
        ' Runs statements whose rows aren't read; the affected-row count is dropped.
        Using cmd As New MySqlCommand(sql, conn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function sql_result_return(ByVal sql As String) As DataTable
        Dim dt As New DataTable
        Using da As New MySqlDataAdapter(sql, conn)
            ' Fill leaves conn open as it found it, and an empty result gives an empty table.
            da.Fill(dt)
        End Using
        Return dt
    End Function
End Module

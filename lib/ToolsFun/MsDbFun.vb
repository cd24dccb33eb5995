Public Class MsDbFun

    ''' <summary>
    ''' Opens a connection with the connection string "MsDb" of Web.config.
    ''' </summary>
    Public Shared Function NewConn() As SqlConnection
        Dim Conn As New SqlConnection(ConfigurationManager.ConnectionStrings("MsDb").ConnectionString)
        Conn.Open()
        Return Conn
    End Function

    Public Shared Sub CloseConn(ByVal Conn As SqlConnection)
        If Conn IsNot Nothing Then Conn.Close()
    End Sub

    ''' <summary>
    ''' Runs SqlStr with the values of pm and returns its first result. Without Conn it opens its own
    ''' connection and closes it again.
    ''' </summary>
    Public Shared Function GetDbTable(ByVal SqlStr As String, Optional ByVal pm As DbClass.ParameterCollection = Nothing,
                                      Optional ByVal Conn As SqlConnection = Nothing) As DataTable
        Dim OwnConn As Boolean = Conn Is Nothing
        Dim DT As New DataTable
        If OwnConn Then Conn = NewConn()
        Try
            Dim Cmd As New SqlCommand(SqlStr, Conn)
            If pm IsNot Nothing Then
                For Each P As KeyValuePair(Of String, Object) In pm
                    Cmd.Parameters.AddWithValue(P.Key, If(P.Value, DBNull.Value))
                Next
            End If
            Call New SqlDataAdapter(Cmd).Fill(DT)
        Finally
            If OwnConn Then CloseConn(Conn)
        End Try
        Return DT
    End Function

End Class

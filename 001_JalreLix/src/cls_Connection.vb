''' <summary>
''' Opens SQL Server connections from a shared table of connection strings, chosen by a 1-based slot
''' number. TakeConnectionString fills a slot. GetSQLConnection opens that slot's string, trying
''' once more if the first attempt fails, and on success copies the string into the same slot of
''' g_CacheConnectionStrings. The constructors build up to three connection strings that share one
''' login.
''' </summary>
Public Class cls_Connection
    Private m_SQLConnection As SqlClient.SqlConnection = Nothing
    Private m_ConnectionString As String = ""
    Private m_ConnectionString2 As String = ""
    Private m_ConnectionString3 As String = ""

    Public Sub New()
    End Sub

    Public Sub New(ByVal TheUserID As String, ByVal ThePW As String, ByVal TheConnectionString As String, Optional ByVal TheConnectionString2 As String = "",
                   Optional ByVal TheConnectionString3 As String = "")
        ' The builder parses the given string, then UserID and Password overwrite any credentials
        ' it held, so the rebuilt string always carries the passed login.
        Dim thisConnStrBuilder As New SqlClient.SqlConnectionStringBuilder(TheConnectionString)

        thisConnStrBuilder.UserID = TheUserID
        thisConnStrBuilder.Password = ThePW
        m_ConnectionString = thisConnStrBuilder.ConnectionString

        If TheConnectionString2.Length > 0 Then
            ' Assigning ConnectionString resets the builder to the new string and drops the
            ' credentials set above, which is why they are applied again; an empty second or third
            ' string leaves its field empty.
            thisConnStrBuilder.ConnectionString = TheConnectionString2
            thisConnStrBuilder.UserID = TheUserID
            thisConnStrBuilder.Password = ThePW
            m_ConnectionString2 = thisConnStrBuilder.ConnectionString
        End If

        If TheConnectionString3.Length > 0 Then
            thisConnStrBuilder.ConnectionString = TheConnectionString3
            thisConnStrBuilder.UserID = TheUserID
            thisConnStrBuilder.Password = ThePW
            m_ConnectionString3 = thisConnStrBuilder.ConnectionString
        End If
    End Sub

    Public Sub New(ByVal TheConnectionString As String)
        Dim thisConnStrBuilder As New SqlClient.SqlConnectionStringBuilder(TheConnectionString)
        m_ConnectionString = thisConnStrBuilder.ConnectionString
    End Sub

    Public Function GetSQLConnection(ByVal TheConnectionDef() As Integer) As SqlClient.SqlConnection
        Dim xSQLConnection As SqlClient.SqlConnection = Nothing
        Try
            ' Only element 0 of the definition is read, as a 1-based slot: a definition of {2}
            ' opens g_ConnectionStrings(1).
            xSQLConnection = New SqlClient.SqlConnection(g_ConnectionStrings(TheConnectionDef(0) - 1))
            xSQLConnection.Open()
            g_CacheConnectionStrings(TheConnectionDef(0) - 1) = g_ConnectionStrings(TheConnectionDef(0) - 1)
            Return xSQLConnection
        Catch s As Exception
            ' After a first failure the connection is closed and one more attempt is made with the
            ' same string. A second failure returns Nothing instead of throwing, and this includes
            ' an empty definition array or a slot out of range.
            Try
                If Not xSQLConnection Is Nothing Then xSQLConnection.Close()
                xSQLConnection = New SqlClient.SqlConnection(g_ConnectionStrings(TheConnectionDef(0) - 1))
                xSQLConnection.Open()
                g_CacheConnectionStrings(TheConnectionDef(0) - 1) = g_ConnectionStrings(TheConnectionDef(0) - 1)
                Return xSQLConnection
            Catch ex As Exception
                Return Nothing
            End Try
        End Try
    End Function


    Public Function GetSQLConnection12(ByVal TheConnectionDef() As Integer) As SqlClient.SqlConnection
        Return Nothing
    End Function


    Public Sub ClearConnection()
        If m_SQLConnection IsNot Nothing Then m_SQLConnection.Close()
    End Sub

    ''' <summary>
    ''' TheRefNo uses the same 1-based numbering as GetSQLConnection, so a string stored as 1 is the
    ''' one opened for definition {1}.
    ''' </summary>
    Public Sub TakeConnectionString(ByVal TheConnectionString As String, ByVal TheRefNo As Short)
        g_ConnectionStrings(TheRefNo - 1) = TheConnectionString
    End Sub

    Public Sub GetSQLConnection33()

    End Sub
End Class

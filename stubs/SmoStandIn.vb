' Stand-in for SQL Server Management Objects (Microsoft.SqlServer.Management.Smo / .Common): the
' real package fails under Mono. Only the members that IxteVex uses; the work goes through
' System.Data.SqlClient (server version, statements with results, BACKUP DATABASE / BACKUP LOG).
Imports System.Data.SqlClient

Namespace Microsoft.SqlServer.Management.Common

    Public Class ServerConnection
        Public Property ServerInstance As String
        Public Property Login As String
        Public Property Password As String
        Public Property StatementTimeout As Integer = 600

        Public Sub New(ByVal TheServerInstance As String, ByVal TheLogin As String, ByVal ThePassword As String)
            ServerInstance = TheServerInstance
            Login = TheLogin
            Password = ThePassword
        End Sub

        Public Function OpenConnection(ByVal TheDatabase As String) As SqlConnection
            Dim TheBuilder As New SqlConnectionStringBuilder
            TheBuilder.DataSource = ServerInstance
            TheBuilder.InitialCatalog = TheDatabase
            TheBuilder.UserID = Login
            TheBuilder.Password = Password
            Dim TheConnection As New SqlConnection(TheBuilder.ConnectionString)
            TheConnection.Open()
            Return TheConnection
        End Function

        Public Function ExecuteWithResults(ByVal TheDatabase As String, ByVal TheSql As String) As DataSet
            Using TheConnection = OpenConnection(TheDatabase), TheCommand As New SqlCommand(TheSql, TheConnection)
                TheCommand.CommandTimeout = StatementTimeout
                Dim TheResult As New DataSet
                Using TheAdapter As New SqlDataAdapter(TheCommand)
                    TheAdapter.Fill(TheResult)
                End Using
                Return TheResult
            End Using
        End Function
    End Class
End Namespace

Namespace Microsoft.SqlServer.Management.Smo

    Public Enum DeviceType
        LogicalDevice
        Tape
        File
        Pipe
        VirtualDevice
        Url
    End Enum

    Public Enum BackupActionType
        Database
        Files
        Log
    End Enum

    Public Enum BackupTruncateLogType
        TruncateOnly
        NoTruncate
        Truncate
    End Enum

    Public Class Server
        Public ReadOnly Property ConnectionContext As Common.ServerConnection
        Public ReadOnly Property Information As New ServerInformation

        Public Sub New(ByVal TheConnection As Common.ServerConnection)
            ConnectionContext = TheConnection
            ' Connects at once to read the version, so a server that can't be reached fails in
            ' this constructor, whereas SMO connects only when it first needs to.
            Using TheSqlConnection = TheConnection.OpenConnection("master")
                Information.Version = New Version(TheSqlConnection.ServerVersion)
            End Using
        End Sub

        Public ReadOnly Property Databases(ByVal TheName As String) As Database
            Get
                ' Gives a Database for any name, even one the server lacks, where SMO gives
                ' Nothing.
                Return New Database(Me, TheName)
            End Get
        End Property
    End Class

    Public Class ServerInformation
        Public Property Version As Version
    End Class

    Public Class Database
        Private ReadOnly m_Server As Server
        Public ReadOnly Property Name As String

        Public Sub New(ByVal TheServer As Server, ByVal TheName As String)
            m_Server = TheServer
            Name = TheName
        End Sub

        Public Function ExecuteWithResults(ByVal TheSql As String) As DataSet
            Return m_Server.ConnectionContext.ExecuteWithResults(Name, TheSql)
        End Function
    End Class

    Public Class BackupDeviceItem
        Public ReadOnly Property Name As String
        Public ReadOnly Property DeviceType As DeviceType

        Public Sub New(ByVal TheName As String, ByVal TheDeviceType As DeviceType)
            Name = TheName
            DeviceType = TheDeviceType
        End Sub
    End Class

    Public Class Backup
        Public Property Action As BackupActionType
        Public Property BackupSetDescription As String = ""
        Public Property BackupSetName As String = ""
        Public Property Database As String
        Public Property LogTruncation As BackupTruncateLogType
        Public Property Incremental As Boolean
        Public ReadOnly Property Devices As New List(Of BackupDeviceItem)

        Public Sub SqlBackup(ByVal TheServer As Server)
            Dim TheSql As New System.Text.StringBuilder("BACKUP ")
            TheSql.Append(If(Action = BackupActionType.Log, "LOG ", "DATABASE "))
            TheSql.Append("[" & Database.Replace("]", "]]") & "] TO ")
            ' Every device is written as DISK whatever its DeviceType, and LogTruncation is never
            ' used; SMO honours both.
            TheSql.Append(String.Join(", ", Devices.Select(Function(d) "DISK = N'" & d.Name.Replace("'", "''") & "'")))
            TheSql.Append(" WITH NAME = N'" & BackupSetName.Replace("'", "''") & "', DESCRIPTION = N'" & BackupSetDescription.Replace("'", "''") & "'")
            If Incremental Then TheSql.Append(", DIFFERENTIAL")
            TheServer.ConnectionContext.ExecuteWithResults("master", TheSql.ToString)
        End Sub
    End Class
End Namespace

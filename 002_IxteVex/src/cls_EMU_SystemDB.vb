Imports Microsoft.SqlServer.Management.Smo
Imports IxteVex.mod_Main
Imports Microsoft.SqlServer.Management.Common
Imports JalreLix
Imports System.Data.SqlClient
''' <summary>
''' Not every slot-indexed property below is shown with its own comment: Server, DataBase,
''' ServerName, CatalogName, IP and Version all read the GL_ globals that CreateSMOConnection fills
''' for a connection slot.
''' </summary>
Public Class cls_EMU_SystemDB
    ''' <summary>
    ''' Reads the provider server address with VB's GetSetting (application JUMASXP, section
    ''' AlreTixUpdate, key ProviderServer) and falls back to a built-in default when the key is
    ''' absent; CreateConnectionProvider uses it as the data source for slot 1.
    ''' </summary>
    Public ReadOnly Property IP1_Provider As String
        Get
            Return GetSetting("JUMASXP", "AlreTixUpdate", "ProviderServer", "192.168.1.10")
        End Get
    End Property
    ''' <summary>
    ''' Fixed catalog used by both the ADO and the SMO provider connection in slot 1.
    ''' </summary>
    Public ReadOnly Property CatalogName1_Provider As String
        Get
            Return "JUMASXP_Work"
        End Get
    End Property
    ''' <summary>
    ''' Fixed server name for the SMO provider connection; the ADO provider connection connects by
    ''' IP1_Provider instead.
    ''' </summary>
    Public ReadOnly Property ServerName1_Provider As String
        Get
            Return "ServerHost01"
        End Get
    End Property

    Public ReadOnly Property Database1_Provider As String
        Get
            Return "ServerHost01"
        End Get
    End Property

    ''' <summary>
    ''' Default property, so an instance can be indexed directly by slot number; it returns the SMO
    ''' Server that CreateSMOConnection stored for that slot, so that method must have run for the
    ''' slot first.
    ''' </summary>
    Default Public ReadOnly Property Server(ByVal TheConnectNo As Integer) As Server
        Get
            Return GL_Server(TheConnectNo)
        End Get
    End Property

    ''' <summary>
    ''' DataBase is the entry CreateSMOConnection looked up by name on the server, and Version is
    ''' the version text read when that connection was made.
    ''' </summary>
    Public ReadOnly Property DataBase(ByVal TheConnectNo As Integer) As Database
        Get
            Return GL_Database(TheConnectNo)
        End Get
    End Property

    Public ReadOnly Property ServerName(ByVal TheConnectNo As Integer) As String
        Get
            Return GL_ServerName(TheConnectNo)
        End Get
    End Property

    Public ReadOnly Property CatalogName(ByVal TheConnectNo As Integer) As String
        Get
            Return GL_CatalogName(TheConnectNo)
        End Get
    End Property

    Public ReadOnly Property IP(ByVal TheConnectNo As Integer) As String
        Get
            Return GL_IP(TheConnectNo)
        End Get
    End Property

    Public ReadOnly Property Version(ByVal TheConnectNo As Integer) As String
        Get
            Return GL_Version(TheConnectNo)
        End Get
    End Property


    ''' <summary>
    ''' Builds the backup path from registry keys with the system number zero-padded to two digits.
    ''' For example, system 3 reads SicherungNachtDatei03 for the file name (default AlretixXP) and
    ''' SicherungNacht03 for the folder, giving folder\AlretixXP.BAK; system 12 reads
    ''' SicherungNachtDatei12 and SicherungNacht12.
    ''' </summary>
    Public Sub SaveDatabaseNacht(ByRef TheActionTextBuilder As System.Text.StringBuilder, ByRef TheErrorTextBuilder As System.Text.StringBuilder, ByVal TheSystem_No As Integer)
        Try
            Dim MyTempBackupfile As String = GetSetting("JUMASXP", "AlreTixUpdate", "SicherungNachtDatei" + IIf(TheSystem_No < 10, "0", "") + TheSystem_No.ToString, "")
            If MyTempBackupfile = String.Empty Then
                MyTempBackupfile = "AlretixXP"
            End If

            Dim MyBackupFile As String = GetSetting("JUMASXP", "AlreTixUpdate", "SicherungNacht" + IIf(TheSystem_No < 10, "0", "") + TheSystem_No.ToString, "")
            ' With no folder configured the path stays empty, and SaveDatabase then returns
            ' without writing a backup or any log line.
            If MyBackupFile <> String.Empty Then MyBackupFile = MyBackupFile + "\" + MyTempBackupfile + ".BAK"
            SaveDatabase(TheActionTextBuilder, TheErrorTextBuilder, TheSystem_No, MyBackupFile, "")
        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Built the same way as SaveDatabaseNacht but from the SicherungMittagDatei and
    ''' SicherungMittag keys, so the two can target different files.
    ''' </summary>
    Public Sub SaveDatabaseMittag(ByRef TheActionTextBuilder As System.Text.StringBuilder, ByRef TheErrorTextBuilder As System.Text.StringBuilder, ByVal TheSystem_No As Integer)
        Try
            Dim MyTempBackupfile As String = GetSetting("JUMASXP", "AlreTixUpdate", "SicherungMittagDatei" + IIf(TheSystem_No < 10, "0", "") + TheSystem_No.ToString, "")
            If MyTempBackupfile = String.Empty Then
                MyTempBackupfile = "AlretixXP"
            End If

            Dim MyBackupFile As String = GetSetting("JUMASXP", "AlreTixUpdate", "SicherungMittag" + IIf(TheSystem_No < 10, "0", "") + TheSystem_No.ToString, "")
            If MyBackupFile <> String.Empty Then MyBackupFile = MyBackupFile + "\" + MyTempBackupfile + ".BAK"

            SaveDatabase(TheActionTextBuilder, TheErrorTextBuilder, TheSystem_No, MyBackupFile, "")
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes to the per-system path in VCOF_NET_DB_TempBackUp_PathNames, the same file
    ''' RestoreDatabase reads, so a backup made here is what a later restore for that system brings
    ''' back.
    ''' </summary>
    Public Sub SaveDatabaseForUpdate(ByRef TheActionTextBuilder As System.Text.StringBuilder, ByRef TheErrorTextBuilder As System.Text.StringBuilder, ByVal TheSystem_No As Integer)
        Try
            SaveDatabase(TheActionTextBuilder, TheErrorTextBuilder, TheSystem_No, VCOF_NET_DB_TempBackUp_PathNames(TheSystem_No), "")
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs a full backup of the slot's catalog to TheTempBackUp_FPN and, when TheTempLogBackUp_FPN
    ''' is not empty, a log backup after it. The slot must already be set up by CreateSMOConnection.
    ''' Failures go into TheErrorTextBuilder instead of being thrown, so callers see them only in
    ''' that builder.
    ''' </summary>
    Public Sub SaveDatabase(ByRef TheActionTextBuilder As System.Text.StringBuilder, ByRef TheErrorTextBuilder As System.Text.StringBuilder, ByVal TheSystem_No As Integer, ByVal TheTempBackUp_FPN As String, ByVal TheTempLogBackUp_FPN As String)
        Try
            If TheTempBackUp_FPN = String.Empty Then Exit Sub
            TheActionTextBuilder.Append("Start Sicherung Datanbank: ")
            TheActionTextBuilder.Append(GL_CatalogName(TheSystem_No))
            TheActionTextBuilder.Append("  ")
            TheActionTextBuilder.AppendLine(Now.ToString)

            Dim myFis As New cls_EMU_FileSystem
            ' Removing the previous file matters because a SQL Server backup appends to an
            ' existing file by default, while RestoreDatabase restores backup set 1 of the file.
            myFis.TryDeleteFile(TheTempBackUp_FPN)
            myFis.CreateDirsToFile(TheTempBackUp_FPN)

            If TheTempLogBackUp_FPN <> String.Empty Then
                myFis.TryDeleteFile(TheTempLogBackUp_FPN)
                myFis.CreateDirsToFile(TheTempLogBackUp_FPN)
            End If

            ' StatementTimeout is in seconds, so this allows 27 minutes; it is set on the slot's
            ' shared ServerConnection and stays in effect for later statements on that slot.
            GL_Server(TheSystem_No).ConnectionContext.StatementTimeout = 1620

            ' The file path is opened by the SQL Server service, so it must be valid and writable
            ' as seen from the server machine.
            Dim MyFullBackupDeviceItem As New Microsoft.SqlServer.Management.Smo.BackupDeviceItem(TheTempBackUp_FPN, Microsoft.SqlServer.Management.Smo.DeviceType.File)
            Dim Mybackup As New Microsoft.SqlServer.Management.Smo.Backup()
            With Mybackup
                .Action = Microsoft.SqlServer.Management.Smo.BackupActionType.Database
                .BackupSetDescription = "Full backup of DBs"
                .BackupSetName = GL_CatalogName(TheSystem_No) + " Backup"
                .Database = GL_CatalogName(TheSystem_No)

                .LogTruncation = Microsoft.SqlServer.Management.Smo.BackupTruncateLogType.TruncateOnly
                .Devices.Add(MyFullBackupDeviceItem)
                ' Incremental = False makes this a full backup rather than a differential one.
                .Incremental = False
                ' Blocks until the backup finishes or the statement timeout set above is reached.
                .SqlBackup(GL_Server(TheSystem_No))
            End With

            ' The three wrapper methods above all pass an empty log path, so through them only the
            ' full backup is written.
            If TheTempLogBackUp_FPN <> String.Empty Then
                Dim MyLogBackupDeviceItem As New Microsoft.SqlServer.Management.Smo.BackupDeviceItem(TheTempLogBackUp_FPN, Microsoft.SqlServer.Management.Smo.DeviceType.File)
                Dim MybackupLog As New Microsoft.SqlServer.Management.Smo.Backup()
                With MybackupLog
                    .Action = Microsoft.SqlServer.Management.Smo.BackupActionType.Log
                    .BackupSetDescription = "Full Log backup of DBs"
                    .BackupSetName = GL_CatalogName(TheSystem_No) + " Log-Backup"
                    .Database = GL_CatalogName(TheSystem_No)
                    .Devices.Add(MyLogBackupDeviceItem)
                    .Incremental = False
                    .SqlBackup(GL_Server(TheSystem_No))
                End With
            End If

            TheActionTextBuilder.Append("Ende Sicherung Datanbank: ")
            TheActionTextBuilder.Append(GL_CatalogName(TheSystem_No))
            TheActionTextBuilder.Append("  ")
            TheActionTextBuilder.AppendLine(Now.ToString)

        Catch ex As Exception
            ' Logs a timestamped header, the stack trace, the failing method and the full
            ' exception text, then an end marker.
            TheErrorTextBuilder.AppendLine(Now.ToString + " - " + "Probleme  beim Sichern der Datenbank  : ")
            TheErrorTextBuilder.AppendLine(ex.StackTrace.ToString + vbNewLine + ex.TargetSite.ToString + vbNewLine + ex.ToString)
            TheErrorTextBuilder.AppendLine("End Sichern Datenbank  ")
        End Try

    End Sub

    ''' <summary>
    ''' Restores the slot's catalog from the file in VCOF_NET_DB_TempBackUp_PathNames as one T-SQL
    ''' batch. The batch switches to master, because a database cannot be restored while the session
    ''' is using it. It then forces single-user mode, restores over the existing database and
    ''' returns it to multi-user mode.
    ''' </summary>
    Public Sub RestoreDatabase(ByRef TheActionTextBuilder As System.Text.StringBuilder, ByRef TheErrorTextBuilder As System.Text.StringBuilder, ByVal TheSystem_No As Integer)
        Try
            TheActionTextBuilder.Append("Start Restore Datanbank: ")
            TheActionTextBuilder.Append(GL_CatalogName(TheSystem_No))
            TheActionTextBuilder.Append("  ")
            TheActionTextBuilder.AppendLine(Now.ToString)

            Dim MyStrB As New System.Text.StringBuilder(" USE Master;")
            ' WITH ROLLBACK IMMEDIATE disconnects other sessions and rolls back their open
            ' transactions, so the restore gets exclusive access.
            MyStrB.Append("ALTER DATABASE [$DatabaseName$] SET SINGLE_USER WITH ROLLBACK IMMEDIATE;")
            ' FILE = 1 takes the first backup set in the file, REPLACE allows overwriting the
            ' existing database, and STATS = 5 reports progress in 5 percent steps.
            MyStrB.Append("RESTORE DATABASE [$DatabaseName$] FROM  DISK = N'$BackUpFileName$' WITH  FILE = 1,  NOUNLOAD,  REPLACE,  STATS = 5;")
            MyStrB.Append("ALTER DATABASE [$DatabaseName$] SET MULTI_USER;")
            ' Fills the placeholders with escaped values: a ] in the catalog name is doubled for
            ' the bracketed identifier, and a quote in the path is doubled for the N'...' literal.
            ' For example, catalog A]B becomes [A]]B], and path C:\Bk\a'b.bak becomes
            ' N'C:\Bk\a''b.bak'.
            Dim MyResReplCom As String = MyStrB.ToString.Replace("$DatabaseName$", Replace(GL_CatalogName(TheSystem_No), "]", "]]")).Replace("$BackUpFileName$", Replace(VCOF_NET_DB_TempBackUp_PathNames(TheSystem_No), "'", "''"))

            ' Sends the batch through the slot's Database object; the returned results are not
            ' used.
            GL_Database(TheSystem_No).ExecuteWithResults(MyResReplCom)

            TheActionTextBuilder.Append("Ende Restore Datanbank: ")
            TheActionTextBuilder.Append(GL_CatalogName(TheSystem_No))
            TheActionTextBuilder.Append("  ")
            TheActionTextBuilder.AppendLine(Now.ToString)

        Catch ex As Exception
            ' Only the stack trace is recorded here, without the exception message.
            TheErrorTextBuilder.AppendLine(Now.ToString + " - " + "Probleme  beim Restore der Datenbank  : ")
            TheErrorTextBuilder.AppendLine(ex.StackTrace)
            TheErrorTextBuilder.AppendLine("End Sichern Datenbank  ")
        End Try
    End Sub

    ''' <summary>
    ''' Sets up SMO and ADO connections for slots 1 to 10, skipping slots whose
    ''' VCOF_NET_SteuerungenPathNames entry is empty or Nothing (VB compares Nothing as an empty
    ''' string). It reuses the server, IP and catalog already held in GL_ServerName, GL_IP and
    ''' GL_CatalogName, so those must be filled beforehand. Slot 1 is also the provider slot and
    ''' slot 2 the one CreateSMOConnectionFremd uses, so whichever call runs last decides those
    ''' slots.
    ''' </summary>
    Public Sub CreateClientDBValues(ByRef TheActionTextBuilder As System.Text.StringBuilder, ByRef TheErrorTextBuilder As System.Text.StringBuilder)
        Dim MyI As Integer = 0
        MyI = 1
        While MyI <= 10
            Try
                If VCOF_NET_SteuerungenPathNames(MyI) > String.Empty Then
                    CreateSMOConnectionClient(GL_ServerName(MyI), GL_IP(MyI), GL_CatalogName(MyI), MyI)
                    CreateConnectionClient(GL_ServerName(MyI), GL_CatalogName(MyI), MyI)
                End If
            Catch ex As Exception
                TheErrorTextBuilder.AppendLine(Now.ToString + " - " + "Probleme  CreateClientDBValues  : ")
                TheErrorTextBuilder.AppendLine(ex.StackTrace)
                TheErrorTextBuilder.AppendLine("End CreateClientDBValues System  " & MyI.ToString)
            End Try
            MyI += 1
        End While
    End Sub


#Region "Connect"
    ''' <summary>
    ''' ADO provider connection in slot 1, with the registry address from IP1_Provider as data
    ''' source and the user and password taken from cls_EMU_NetConnection.
    ''' </summary>
    Public Sub CreateConnectionProvider()
        Try
            Dim MyNETConn As New cls_EMU_NetConnection
            CreateConnection(IP1_Provider, CatalogName1_Provider, MyNETConn.P_CAOF_CurrentUserId1, MyNETConn.P_CAOF_CurrentUserPW1, 1)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Sub CreateConnectionClient(ByVal TheDataSource As String, ByVal TheDatabaseName As String, ByVal TheConnectNo As Integer)
        Try
            Dim MyNETConn As New cls_EMU_NetConnection
            CreateConnection(TheDataSource, TheDatabaseName, MyNETConn.P_CAOF_CurrentUserId1, MyNETConn.P_CAOF_CurrentUserPW1, TheConnectNo)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds a SQL Server login connection string (20 second connect timeout, encryption
    ''' requested) and passes it, with the slot number, to cls_Connection.TakeConnectionString; this
    ''' method does not open a connection itself.
    ''' </summary>
    Public Sub CreateConnection(ByVal TheDataSource As String, ByVal TheDatabaseName As String, ByVal TheUser As String, ByVal ThePW As String, ByVal TheConnectNo As Integer)
        Dim MyDBCon As cls_Connection
        Try
            Dim MyConnectionStringBuilder As New System.Data.SqlClient.SqlConnectionStringBuilder
            MyConnectionStringBuilder.Clear()
            MyConnectionStringBuilder.DataSource = TheDataSource
            MyConnectionStringBuilder.InitialCatalog = TheDatabaseName
            MyConnectionStringBuilder.ConnectTimeout = 20
            MyConnectionStringBuilder.IntegratedSecurity = False
            MyConnectionStringBuilder.Encrypt = True
            MyConnectionStringBuilder.TrustServerCertificate = True
            MyConnectionStringBuilder.UserID = TheUser
            MyConnectionStringBuilder.Password = ThePW
            MyDBCon = New cls_Connection
            MyDBCon.TakeConnectionString(MyConnectionStringBuilder.ConnectionString, TheConnectNo)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' SMO provider connection in slot 1; unlike CreateConnectionProvider it connects by the fixed
    ''' ServerName1_Provider, and IP1_Provider is only stored.
    ''' </summary>
    Public Sub CreateSMOConnectionProvider()
        Try
            Dim MyNetCon As New cls_EMU_NetConnection

            CreateSMOConnection(ServerName1_Provider, IP1_Provider, CatalogName1_Provider, MyNetCon.P_CAOF_CurrentUserId1, MyNetCon.P_CAOF_CurrentUserPW1, 1)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Connects a caller-given server and database into the fixed slot 2, using the same
    ''' credentials as the other connections.
    ''' </summary>
    Public Sub CreateSMOConnectionFremd(ByVal TheServername As String, ByVal TheIP As String, ByVal TheDatabaseName As String)
        Dim MyUser As String
        Dim MyPassword As String

        Try
            Dim MyNetCon As New cls_EMU_NetConnection
            MyUser = MyNetCon.P_CAOF_CurrentUserId1
            MyPassword = MyNetCon.P_CAOF_CurrentUserPW1

            CreateSMOConnection(TheServername, TheIP, TheDatabaseName, MyUser, MyPassword, 2)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub CreateSMOConnectionClient(ByVal TheServername As String, ByVal TheIP As String, ByVal TheDatabaseName As String, ByVal TheConnectNo As Integer)
        Try
            Dim MyNetCon As New cls_EMU_NetConnection

            CreateSMOConnection(TheServername, TheIP, TheDatabaseName, MyNetCon.P_CAOF_CurrentUserId1, MyNetCon.P_CAOF_CurrentUserPW1, TheConnectNo)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Records the names and IP for the slot, then builds the SMO ServerConnection from the server
    ''' name with a SQL login; TheIP is only stored in GL_IP and is not used to connect.
    ''' </summary>
    Public Sub CreateSMOConnection(ByVal TheServername As String, ByVal TheIP As String, ByVal TheDatabaseName As String, ByVal TheUser As String, ByVal ThePW As String, ByVal TheConnectNo As Integer)
        Try
            GL_ServerName(TheConnectNo) = TheServername
            GL_CatalogName(TheConnectNo) = TheDatabaseName
            GL_DatabaseName(TheConnectNo) = TheDatabaseName
            GL_IP(TheConnectNo) = TheIP
            GL_ServerConnection(TheConnectNo) = New ServerConnection(GL_ServerName(TheConnectNo), TheUser, ThePW)
            GL_Server(TheConnectNo) = New Server(GL_ServerConnection(TheConnectNo))
            ' Reading the version makes SMO contact the server, so a wrong name or login first
            ' fails here; by that point the name and IP entries for the slot already hold the new
            ' values.
            GL_Version(TheConnectNo) = GL_Server(TheConnectNo).Information.Version.ToString()

            ' The database is looked up by name in the server's collection, which yields Nothing
            ' when no such database exists, and DataBase for this slot is then Nothing as well.
            GL_Database(TheConnectNo) = GL_Server(TheConnectNo).Databases(TheDatabaseName)
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

End Class

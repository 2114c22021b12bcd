' Runs stored procedures and SQL text through connections from cls_Connection and returns the
' results as DataTables. The constructors store a procedure name, a connection definition and,
' optionally, a dictionary of parameter values. The shorter StoredProcRead overloads pass these on
' to the full overload. That overload asks StoredProcRead_Prepare for an adapter, then
' StoredProcRead_Read fills a table, with up to five attempts and a waiting dialog between them.
' Parameter metadata for each procedure is read once from the server and kept through modMain's
' global get and set. After that, only dictionary entries whose key names a declared parameter are
' bound. Text comparison makes that name match case-insensitive.
Option Compare Text

Public Class cls_DbGetByStoredProc

    Private m_DataTable As New DataTable
    Private m_StoredProc As String
    Private m_ConnectionString As String

    Private m_Dictionary As cls_DBDictionary
    Private m_RowID As Integer
    ''' <summary>
    ''' Only element 0 is used, as the 1-based connection slot read by
    ''' cls_Connection.GetSQLConnection.
    ''' </summary>
    Private m_ConnectionDef() As Integer

    Public Sub New()

    End Sub

    Public Sub New(ByVal TheStoredProcName As String)
        m_StoredProc = TheStoredProcName
    End Sub

    Public Sub New(ByVal TheStoredProcName As String, ByVal TheConnectionDef() As Integer)
        m_StoredProc = TheStoredProcName
        m_ConnectionDef = TheConnectionDef
    End Sub

    ''' <summary>
    ''' A single slot number is wrapped in a one-element array, so every overload ends up with the
    ''' same array form.
    ''' </summary>
    Public Sub New(ByVal TheStoredProcName As String, ByVal TheConnectionDef As Integer)
        m_StoredProc = TheStoredProcName
        m_ConnectionDef = {TheConnectionDef}
    End Sub


    Public Sub New(ByVal TheDictionary As cls_DBDictionary, TheStoredProcName As String, ByVal TheConnectionDef() As Integer)
        m_Dictionary = TheDictionary
        m_StoredProc = TheStoredProcName
        m_ConnectionDef = TheConnectionDef
    End Sub

    Public Sub New(ByVal TheDictionary As cls_DBDictionary, TheStoredProcName As String, ByVal TheConnectionDef As Integer)
        m_Dictionary = TheDictionary
        m_StoredProc = TheStoredProcName
        m_ConnectionDef = {TheConnectionDef}
    End Sub


    Public Sub New(ByVal TheRowID As Integer, ByVal TheStoredProcName As String, ByVal TheConnectionDef() As Integer)
        m_StoredProc = TheStoredProcName
        m_ConnectionDef = TheConnectionDef

        m_RowID = TheRowID
    End Sub

    Public Sub New(ByVal TheRowID As Integer, ByVal TheStoredProcName As String, ByVal TheConnectionDef As Integer)
        m_StoredProc = TheStoredProcName
        m_ConnectionDef = {TheConnectionDef}

        m_RowID = TheRowID
    End Sub

    Public Function StoredProcRead(ByRef TheDictionary As cls_DBDictionary, ByVal TheConnectionDef() As Integer) As DataTable
        Return StoredProcRead(TheDictionary, m_StoredProc, TheConnectionDef)
    End Function

    Public Function StoredProcRead(ByRef TheDictionary As cls_DBDictionary) As DataTable
        Return StoredProcRead(TheDictionary, m_StoredProc, m_ConnectionDef)
    End Function

    Public Function StoredProcRead() As DataTable
        Return StoredProcRead(m_Dictionary, m_StoredProc, m_ConnectionDef)
    End Function

    ''' <summary>
    ''' Gives the same result as the parameterless StoredProcRead, using the stored dictionary,
    ''' procedure name and connection definition.
    ''' </summary>
    Public Function StoredProcLoad() As DataTable
        Return StoredProcRead(m_Dictionary, m_StoredProc, m_ConnectionDef)
    End Function

    ''' <summary>
    ''' Each attempt opens a new connection, prepares a new adapter and fills the same table, then
    ''' closes the connection. The loop stops at the first successful fill. Five failures end with a
    ''' final dialog and Nothing.
    ''' </summary>
    Public Function StoredProcRead(ByRef TheDictionary As cls_DBDictionary, ByVal TheStoredProcName As String, ByVal TheConnectionDef() As Integer) As DataTable
        Dim xTableReadSucess As Boolean
        Dim xNewTable As New DataTable                   'generate the temp data table to recieve the data
        Dim xCountReadErrors As Integer = 0
        Try
            While xCountReadErrors < 5
                xCountReadErrors = xCountReadErrors + 1
                Dim xSQLConnection As SqlClient.SqlConnection
                xSQLConnection = (New cls_Connection).GetSQLConnection(TheConnectionDef)
                Dim xSqlDataAdapter As SqlClient.SqlDataAdapter = StoredProcRead_Prepare(TheDictionary, TheStoredProcName, TheConnectionDef, xSQLConnection)
                ' The adapter is Nothing when any step of preparation threw, for example when no
                ' parameter metadata could be derived. This counts as a failed attempt just like a
                ' failed fill.
                If xSqlDataAdapter Is Nothing Then
                    If Not (xSQLConnection Is Nothing) Then xSQLConnection.Close()
                Else
                    ' A fill on a Nothing connection throws inside StoredProcRead_Read and comes
                    ' back as -1, so a failed connection also reaches the retry path here.
                    xTableReadSucess = StoredProcRead_Read(xSqlDataAdapter, xNewTable) >= 0
                    If Not (xSQLConnection Is Nothing) Then xSQLConnection.Close()
                    If xTableReadSucess Then Exit While
                End If
                ' The dialog is shown after every failed attempt, the fifth included, so five
                ' failures show the retry dialog five times, with counts 1 to 5, before the final
                ' dialog.
                Dim MyfrmTemp As New frm_TextMitWait(5000, xCountReadErrors, "Die Verbindung1 zum Server wurde unterbrochen. Es wird versucht, sie wieder herzustellen.")
                MyfrmTemp.ShowDialog()
            End While
            If Not xTableReadSucess Then
                Dim MyfrmTemp As New frm_TextMitWait(5000, 5, "Die Verbindung1 zum Server wurde unterbrochen. Sie kann nicht wieder hergestellt werden. Das Programm muss beendet werden")
                MyfrmTemp.ShowDialog()
                Return Nothing
            Else
                Return xNewTable
            End If
        Catch ex As Exception
            If Environment.UserInteractive Then
                MsgBox("Probleme bei StoredProcRead ")
            End If
            Return Nothing
        End Try
    End Function


    Public Function StoredProcRead_Prepare(ByRef TheDictionary As cls_DBDictionary, ByVal TheStoredProcName As String, ByVal TheConnectionDef() As Integer, TheConnection As SqlClient.SqlConnection) As SqlClient.SqlDataAdapter
        Try
            Dim xSqlCommand As New System.Data.SqlClient.SqlCommand
            xSqlCommand.CommandText = TheStoredProcName
            xSqlCommand.Connection = TheConnection
            xSqlCommand.CommandType = System.Data.CommandType.StoredProcedure
            xSqlCommand.UpdatedRowSource = UpdateRowSource.OutputParameters
            xSqlCommand.CommandTimeout = 300 'seconds tp run
            ' The cache is keyed by procedure name. On a miss the parameters are derived from the
            ' server and stored, even when derivation returned Nothing. In that case the loop
            ' below throws on Count, and this method returns Nothing.
            Dim ParametersInStoredProcedure As System.Data.SqlClient.SqlParameterCollection = modMain.GlobalGetParamNamesAndTypes(TheStoredProcName)


            If ParametersInStoredProcedure Is Nothing Then
                ParametersInStoredProcedure = GetParamNamesAndTypes(TheStoredProcName, TheConnectionDef)
                modMain.GlobalSetParamNamesAndTypes(TheStoredProcName, ParametersInStoredProcedure)
            End If


            Dim colDictionaryEntry As DictionaryEntry
            Dim xI As Integer

            For Each colDictionaryEntry In TheDictionary
                ' Index 0 is skipped because DeriveParameters places the procedure's return-value
                ' parameter first.
                For xI = 1 To ParametersInStoredProcedure.Count - 1
                    ' A dictionary key gains an "@" prefix before it is compared, and under Option
                    ' Compare Text "id" matches "@ID". Keys without a matching parameter are
                    ' ignored. Parameters without a key are not added to the command.
                    If ("@" + colDictionaryEntry.Key) = ParametersInStoredProcedure(xI).ParameterName Then
                        xSqlCommand.Parameters.Add(ParametersInStoredProcedure(xI).ParameterName, CType(ParametersInStoredProcedure(xI).DbType, SqlDbType), ParametersInStoredProcedure(xI).Size).Value = colDictionaryEntry.Value
                        ' Setting DbType from the derived parameter makes the bound type follow
                        ' the server metadata, whatever SqlDbType the enum cast on the line above
                        ' produced. Size is also taken from the metadata.
                        xSqlCommand.Parameters.Item(ParametersInStoredProcedure(xI).ParameterName).DbType = ParametersInStoredProcedure(xI).DbType
                        Exit For
                    End If
                Next
            Next
            Dim newSqlDataAdapter As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(xSqlCommand)
            Dim cb As SqlClient.SqlCommandBuilder = New SqlClient.SqlCommandBuilder(newSqlDataAdapter)
            ' AddWithKey makes Fill add the result's primary key information to the table's
            ' schema.
            newSqlDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            Return newSqlDataAdapter
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 on success and -1 on any exception. Rows are added to the table passed in, not to
    ''' a new one.
    ''' </summary>
    Public Function StoredProcRead_Read(ByVal ThisSqlDataAdapter As SqlClient.SqlDataAdapter, ByRef TheDatatable As DataTable) As Integer
        Try
            ThisSqlDataAdapter.Fill(TheDatatable)
            Return 0
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' The loop only ends through Return. Attempts 1 to 5 each try once and show the retry dialog
    ''' on failure. On the sixth pass the count exceeds 5, so the final dialog is shown and Nothing
    ''' is returned. A Nothing connection makes Fill throw, and that counts as a failed attempt.
    ''' </summary>
    Public Function InsertUpdateText(ByVal TheText As String, ByVal TheConnectionDef As Integer) As DataTable
        Dim xSQLConnection As SqlClient.SqlConnection = Nothing
        Dim xCountAttempts As Integer
        While True
            xCountAttempts += 1
            If xCountAttempts > 5 Then
                Dim MyfrmTemp As New frm_TextMitWait(0, 10, "Die Verbindung1 zum Server wurde unterbrochen. Sie kann nicht wieder hergestellt werden. Das Programm muss beendet werden")
                MyfrmTemp.ShowDialog()
                Return Nothing
            Else
                Try
                    Dim xTheConnectionDef() As Integer = {TheConnectionDef}
                    Dim xNewTable As New DataTable                   'generate the temp data table to recieve the data
                    Dim xSqlCommand As New System.Data.SqlClient.SqlCommand
                    xSqlCommand.CommandText = TheText
                    xSQLConnection = (New cls_Connection).GetSQLConnection(xTheConnectionDef)
                    xSqlCommand.Connection = xSQLConnection
                    xSqlCommand.CommandType = System.Data.CommandType.Text
                    xSqlCommand.UpdatedRowSource = UpdateRowSource.OutputParameters
                    ' Unlike stored procedure reads, which allow 300 seconds, text commands time
                    ' out after 30 seconds.
                    xSqlCommand.CommandTimeout = 30 'seconds
                    Dim newSqlDataAdapter As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(xSqlCommand)
                    newSqlDataAdapter.Fill(xNewTable)
                    xSQLConnection.Close()
                    Return xNewTable
                Catch ex As Exception
                    If xSQLConnection IsNot Nothing Then xSQLConnection.Close()
                    Dim MyfrmTemp As New frm_TextMitWait(5000, xCountAttempts, "Die Verbindung1 zum Server wurde unterbrochen. Es wird versucht, sie wieder herzustellen.")
                    MyfrmTemp.ShowDialog()
                End Try
            End If
        End While
    End Function

    ''' <summary>
    ''' Opens a connection, lets the server fill in the procedure's parameters, then closes the
    ''' connection. Every failure path returns Nothing and shows a message box only in interactive
    ''' sessions.
    ''' </summary>
    Private Function GetParamNamesAndTypes(ByRef TheStoredProcName As String, ByVal TheConnectionDef() As Integer) As System.Data.SqlClient.SqlParameterCollection
        Try
            Dim MyCmd As SqlClient.SqlCommand = GetParamNamesAndTypes_Prepare(TheStoredProcName, TheConnectionDef)
            If MyCmd IsNot Nothing Then
                Dim retColl As SqlClient.SqlParameterCollection = GetParamNamesAndTypes_Read(MyCmd)
                ' StoredProcRead_Read handles its own exceptions, so the connection is closed here
                ' whether or not derivation succeeded.
                If MyCmd.Connection IsNot Nothing Then MyCmd.Connection.Close()
                If retColl IsNot Nothing Then Return retColl
                If Environment.UserInteractive Then
                    MsgBox("Probleme mit GetParamNamesAndTypes  ThisSqlParameterCollection nothing ")
                End If
                Return Nothing
            Else
                If Environment.UserInteractive Then
                    MsgBox("Probleme mit GetParamNamesAndTypes  ThisCmd Is Nothing  ")
                End If
                Return Nothing
            End If

        Catch ex As Exception
            If Environment.UserInteractive Then
                MsgBox("Probleme mit GetParamNamesAndTypes " & ex.ToString)
            End If
            Return Nothing

        End Try
    End Function



    Private Function GetParamNamesAndTypes_Prepare(ByRef TheStoredProcName As String, ByVal TheConnectionDef() As Integer) As SqlClient.SqlCommand
        'Retrieve the schema from the meta data

        'jetzt die Prozedur ausführen - Command Object
        Dim MyCmd As New SqlClient.SqlCommand
        Dim MyConnection As New cls_Connection
        Try
            MyCmd.CommandType = CommandType.StoredProcedure
            MyCmd.CommandText = TheStoredProcName
            ' GetSQLConnection returns Nothing after two failed opens. The command is still
            ' returned, and DeriveParameters then fails in StoredProcRead_Read.
            MyCmd.Connection = MyConnection.GetSQLConnection(TheConnectionDef)
            MyCmd.CommandTimeout = 30
            Return MyCmd
        Catch ex As Exception
            If Environment.UserInteractive Then
                MsgBox("Probleme mit GetParamNamesAndTypes_Prepare ")
            End If
            Return Nothing
        End Try
    End Function

    Private Function GetParamNamesAndTypes_Read(ByVal TheCmd As SqlClient.SqlCommand) As SqlClient.SqlParameterCollection
        Try
            ' DeriveParameters asks the server for the procedure's parameter list and replaces
            ' TheCmd.Parameters with it; this needs an open connection on the command.
            SqlClient.SqlCommandBuilder.DeriveParameters(TheCmd)
            Return TheCmd.Parameters
        Catch ex As Exception
            If Environment.UserInteractive Then
                MsgBox("Probleme mit GetParamNamesAndTypes_Read " & ex.ToString)
            End If
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Does in one step what GetParamNamesAndTypes_Prepare and GetParamNamesAndTypes_Read do
    ''' together, but any exception goes to the caller instead of being shown.
    ''' </summary>
    Private Function GetParamNamesAndTypes1(ByRef TheStoredProcName As String, ByVal TheConnectionDef() As Integer) As SqlClient.SqlParameterCollection
        'Retrieve the schema from the meta data

        'jetzt die Prozedur ausführen - Command Object
        Dim MyCmd As New SqlClient.SqlCommand
        Dim MyConnection As New cls_Connection
        Try
            Dim MySQLConn As SqlClient.SqlConnection = MyConnection.GetSQLConnection(TheConnectionDef)
            MyCmd.CommandType = CommandType.StoredProcedure
            MyCmd.CommandText = TheStoredProcName
            MyCmd.Connection = MySQLConn
            MyCmd.CommandTimeout = 30
            SqlClient.SqlCommandBuilder.DeriveParameters(MyCmd)
            MySQLConn.Close()
            Return MyCmd.Parameters
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Makes a single attempt with no retry and no dialogs. Parameter lookup and binding follow the
    ''' same rules as StoredProcRead_Prepare.
    ''' </summary>
    Public Function StoredProcRead1(ByRef TheDictionary As cls_DBDictionary, ByVal TheStoredProcName As String, ByVal TheConnectionDef() As Integer) As DataTable
        Dim xSQLConnection As SqlClient.SqlConnection = Nothing

        Try
            Dim xNewTable As New DataTable                   'generate the temp data table to recieve the data
            Dim xSqlCommand As New System.Data.SqlClient.SqlCommand
            xSqlCommand.CommandText = TheStoredProcName
            xSQLConnection = (New cls_Connection).GetSQLConnection(TheConnectionDef)
            xSqlCommand.Connection = xSQLConnection
            xSqlCommand.CommandType = System.Data.CommandType.StoredProcedure
            xSqlCommand.UpdatedRowSource = System.Data.UpdateRowSource.OutputParameters
            xSqlCommand.CommandTimeout = 300 'seconds tp run
            Dim ParametersInStoredProcedure As System.Data.SqlClient.SqlParameterCollection = modMain.GlobalGetParamNamesAndTypes(TheStoredProcName)


            If ParametersInStoredProcedure Is Nothing Then
                ParametersInStoredProcedure = GetParamNamesAndTypes(TheStoredProcName, TheConnectionDef)
                modMain.GlobalSetParamNamesAndTypes(TheStoredProcName, ParametersInStoredProcedure)
            End If


            Dim colDictionaryEntry As DictionaryEntry
            Dim xI As Integer

            For Each colDictionaryEntry In TheDictionary
                For xI = 1 To ParametersInStoredProcedure.Count - 1
                    If ("@" + colDictionaryEntry.Key) = ParametersInStoredProcedure(xI).ParameterName Then
                        xSqlCommand.Parameters.Add(ParametersInStoredProcedure(xI).ParameterName, CType(ParametersInStoredProcedure(xI).DbType, SqlDbType), ParametersInStoredProcedure(xI).Size).Value = colDictionaryEntry.Value
                        xSqlCommand.Parameters.Item(ParametersInStoredProcedure(xI).ParameterName).DbType = ParametersInStoredProcedure(xI).DbType
                        Exit For
                    End If
                Next
            Next
            Dim newSqlDataAdapter As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(xSqlCommand)
            Dim cb As SqlClient.SqlCommandBuilder = New SqlClient.SqlCommandBuilder(newSqlDataAdapter)
            newSqlDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            newSqlDataAdapter.Fill(xNewTable)
            xSQLConnection.Close()
            Return xNewTable
        Catch DbException As DBConcurrencyException
            Throw
        Finally
            If xSQLConnection IsNot Nothing Then xSQLConnection.Close()
        End Try
    End Function
End Class

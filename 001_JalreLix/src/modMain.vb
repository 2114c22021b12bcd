Imports System.Data.SqlClient

''' <summary>
''' The connection strings by 1-based reference (slot = reference - 1) and the parameter lists
''' of the stored procedures, read from the server once per procedure name.
''' </summary>
Public Module modMain

    Public g_ConnectionStrings(19) As String
    Public g_CacheConnectionStrings(19) As String

    Private m_ParamNamesAndTypes As New Dictionary(Of String, SqlParameterCollection)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Nothing when the procedure's parameters have not been read yet.
    ''' </summary>
    Public Function GlobalGetParamNamesAndTypes(ByVal TheStoredProcName As String) As SqlParameterCollection
        SyncLock m_ParamNamesAndTypes
            Dim TheParameters As SqlParameterCollection = Nothing
            m_ParamNamesAndTypes.TryGetValue(TheStoredProcName, TheParameters)
            Return TheParameters
        End SyncLock
    End Function

    ''' <summary>
    ''' A Nothing list (the read failed) is not kept, so the next call asks the server again.
    ''' </summary>
    Public Sub GlobalSetParamNamesAndTypes(ByVal TheStoredProcName As String, ByVal TheParameters As SqlParameterCollection)
        SyncLock m_ParamNamesAndTypes
            If TheParameters Is Nothing Then
                m_ParamNamesAndTypes.Remove(TheStoredProcName)
            Else
                m_ParamNamesAndTypes(TheStoredProcName) = TheParameters
            End If
        End SyncLock
    End Sub
End Module

''' <summary>
''' Exposes the string arrays VPOF_StoredProcsLikeCompares and VPOF_StoredProcsLikeComparesNegativ,
''' plus fixed locations for stored-procedure export files. These are a per-procedure template with
''' $NAME$ and $DATETIME$ placeholders, a combined file, a negative-list file and two remote
''' compcrypt copies. Get_NegativListe reads the negative-list file through cls_EMU_NetConnection.
''' </summary>
Public Class cls_EMU_StoredProc

    Public ReadOnly Property P_VPOF_StoredProcsLikeCompares() As String()
        Get
            Return VPOF_StoredProcsLikeCompares
        End Get
    End Property
    ''' <summary>
    ''' Returns VPOF_StoredProcsLikeComparesNegativ under this property name.
    ''' </summary>
    Public ReadOnly Property P_VPOF_StoredProcsLikeComparesNegativeOverride() As String()
        Get
            Return VPOF_StoredProcsLikeComparesNegativ
        End Get
    End Property

    Public ReadOnly Property P_CPOF_SingleStoredProc_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\StoredProcs\$NAME$_$DATETIME$.txt"
        End Get
    End Property
    Public ReadOnly Property P_CPOF_AllStoredProcs_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\StoredProcs\AllStoredProcs.txt"
        End Get
    End Property
    Public ReadOnly Property P_CPOF_AllStoredProcs_NegativListeFPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\StoredProcs\NegativListe\AllStoredProcsNegativListe.txt"
        End Get
    End Property
    Public ReadOnly Property P_CPON_AllStoredProcs_FPN() As String
        Get
            Return "ftp://files.example/Software/JuMaSXP/UpdateAll/RelatingDB/AllStoredProcs.compcrypt"
        End Get
    End Property
    Public ReadOnly Property P_CCON_AllStoredProcs_FPN() As String
        Get
            Return "http://update.example/RelatingDB/AllStoredProcs.compcrypt"
        End Get
    End Property

    ''' <summary>
    ''' A missing or empty list file gives one placeholder entry instead of an error; other read
    ''' failures are rethrown to the caller.
    ''' </summary>
    Public Function Get_NegativListe() As String()
        Try
            Dim myNetConnection As New cls_EMU_NetConnection
            Return myNetConnection.Get_NegativListe(Me.P_CPOF_AllStoredProcs_NegativListeFPN)
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class

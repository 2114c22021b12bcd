Imports IxteVex.mod_Main

Public Class cls_EMU_TCI
    ''' <summary>
    ''' Exposes the global VPOF_TableLikeCompares array; the next property does the same for
    ''' VPOF_TableLikeComparesNegativOverride, both held in mod_Main.
    ''' </summary>
    Public ReadOnly Property P_VPOF_TableLikeCompares() As String()
        Get
            Return (VPOF_TableLikeCompares)
        End Get
    End Property
    Public ReadOnly Property P_VPOF_TableLikeComparesNegativOverride() As String()
        Get
            Return (VPOF_TableLikeComparesNegativOverride)
        End Get
    End Property
    ''' <summary>
    ''' Path template for a single file; the $NAME$ and $DATETIME$ placeholders are not filled in
    ''' here and are left for the caller.
    ''' </summary>
    Public ReadOnly Property P_CPOF_SingleTCI_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\TCI\$NAME$_$DATETIME$.txt"
        End Get
    End Property
    ''' <summary>
    ''' The combined file, with its NegativListe file kept in a subfolder next to it.
    ''' </summary>
    Public ReadOnly Property P_CPOF_AllTCI_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\TCI\AllTCI.txt"
        End Get
    End Property
    Public ReadOnly Property P_CPOF_AllTCI_NegativListe_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\TCI\NegativListe\AllTCINegativListe.txt"
        End Get
    End Property
    ''' <summary>
    ''' Remote FTP location of the combined compcrypt file; the next property gives the HTTP
    ''' location.
    ''' </summary>
    Public ReadOnly Property P_CPON_AllTCI_FPN() As String
        Get
            Return "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingTable/TCI.compcrypt"
        End Get
    End Property
    Public ReadOnly Property P_CCON_AllTCI_FPN() As String
        Get
            Return "http://jumasupdate.vendor.example/RelatingTable/TCI.compcrypt"
        End Get
    End Property


    ''' <summary>
    ''' Passes the NegativListe path to cls_EMU_NetConnection.Get_NegativListe and returns its
    ''' array; any exception is rethrown unchanged.
    ''' </summary>
    Public Function Get_NegativListe() As String()
        Try
            Dim MyNetConnection As New cls_EMU_NetConnection
            Return (MyNetConnection.Get_NegativListe(Me.P_CPOF_AllTCI_NegativListe_FPN))
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class

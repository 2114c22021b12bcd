Imports IxteVex.mod_Main

Public Class cls_EMU_Trigger
    ''' <summary>
    ''' Path template for one trigger file; $NAME$ and $DATETIME$ are not filled in here.
    ''' </summary>
    Public ReadOnly Property P_CPOF_SingleTrigger_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Trigger\$NAME$_$DATETIME$.txt"
        End Get
    End Property
    ''' <summary>
    ''' Combined trigger file, with its NegativListe file kept in a subfolder beside it.
    ''' </summary>
    Public ReadOnly Property P_CPOF_AllTrigger_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Trigger\AllTrigger.txt"
        End Get
    End Property
    Public ReadOnly Property P_CPOF_AllTrigger_NegativListe_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Trigger\NegativListe\AllTriggerNegativListe.txt"
        End Get
    End Property
    ''' <summary>
    ''' Remote FTP location of the compcrypt copy; the next property gives the HTTP location.
    ''' </summary>
    Public ReadOnly Property P_CPON_AllTrigger_FPN() As String
        Get
            Return "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingTable/Trigger.compcrypt"
        End Get
    End Property
    Public ReadOnly Property P_CCON_AllTrigger_FPN() As String
        Get
            Return "http://jumasupdate.vendor.example/RelatingTable/Trigger.compcrypt"
        End Get
    End Property

    ''' <summary>
    ''' Delegates to cls_EMU_NetConnection with the NegativListe path and rethrows any exception as
    ''' it is.
    ''' </summary>
    Public Function Get_NegativListe() As String()
        Try
            Dim MyNetConnection As New cls_EMU_NetConnection
            Return (MyNetConnection.Get_NegativListe(Me.P_CPOF_AllTrigger_NegativListe_FPN))
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class

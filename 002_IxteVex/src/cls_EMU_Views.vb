''' <summary>
''' Supplies fixed locations for view files: a per-view path template with $NAME$ and $DATETIME$
''' placeholders, the combined file and its NegativListe file on a share, and remote FTP and HTTP
''' copies. Get_NegativListe passes the NegativListe path to cls_EMU_NetConnection and returns the
''' array it reads; unlike the sibling classes, this one reads no mod_Main globals.
''' </summary>
Public Class cls_EMU_Views
    Public ReadOnly Property P_CPOF_SingleView_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Views\$NAME$_$DATETIME$.txt"
        End Get
    End Property

    Public ReadOnly Property P_CPOF_AllViews_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Views\AllViews.txt"
        End Get
    End Property

    Public ReadOnly Property P_CPOF_AllViews_NegativListe_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Views\NegativListe\AllViewsNegativListe.txt"
        End Get
    End Property

    Public ReadOnly Property P_CPON_AllViews_FPN() As String
        Get
            Return "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingDB/AllViews.compcrypt"
        End Get
    End Property

    Public ReadOnly Property P_CCON_AllViews_FPN() As String
        Get
            Return "http://jumasupdate.vendor.example/RelatingDB/AllViews.compcrypt"
        End Get
    End Property

    ''' <summary>
    ''' Any exception from the read is rethrown unchanged.
    ''' </summary>
    Public Function Get_NegativListe() As String()
        Try
            Dim MyNetConnection As New cls_EMU_NetConnection
            Return (MyNetConnection.Get_NegativListe(Me.P_CPOF_AllViews_NegativListe_FPN))
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class

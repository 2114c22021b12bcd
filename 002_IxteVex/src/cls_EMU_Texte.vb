Imports IxteVex.mod_Main

Public Class cls_EMU_Texte
    ''' <summary>
    ''' Shared base folder; P_CPOF_StadaTexte_FP repeats the same literal instead of building on
    ''' this property, so both must be changed together.
    ''' </summary>
    Public ReadOnly Property P_CPOF_StadaTexte_Base_FP() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\DefaultSystem\"
        End Get
    End Property

    Public ReadOnly Property P_CPOF_StadaTexte_FP() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\DefaultSystem\" & "Standardtexte\"
        End Get
    End Property

    ''' <summary>
    ''' Relative file names taken from the global VPOF_AllStadaTexte_REl_FPN.
    ''' </summary>
    Public ReadOnly Property P_VPOF_AllStadaTexte_REl_FPN() As String()
        Get
            Return (VPOF_AllStadaTexte_REl_FPN)
        End Get
    End Property

    ''' <summary>
    ''' Combined file; the NegativListe file and StdTextListe below sit in the same StdTexte folder
    ''' and its NegativListe subfolder.
    ''' </summary>
    Public ReadOnly Property P_CPOF_AllTexte_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\StdTexte\" & "AllTexte.txt"
        End Get
    End Property


    Public ReadOnly Property P_CPOF_AllTexte_NegativListe_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\StdTexte\NegativListe\AllTexteNegativListe.txt"
        End Get
    End Property

    Public ReadOnly Property P_CPOF_StdTextListe_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\StdTexte\StdTextListe.txt"
        End Get
    End Property

    ''' <summary>
    ''' Remote FTP location of the combined compcrypt file; the next property gives the HTTP
    ''' location.
    ''' </summary>
    Public ReadOnly Property P_CPON_AllTexte_FPN() As String
        Get
            Return "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingDB/AllTexte.compcrypt"
        End Get
    End Property

    Public ReadOnly Property P_CCON_AllTexte_FPN() As String
        Get
            Return "http://jumasupdate.vendor.example/RelatingDB/AllTexte.compcrypt"
        End Get
    End Property

    ''' <summary>
    ''' Default property, so an instance can be indexed by system number to get that system's
    ''' directory from VCOF_NET_StadaTextsDirectories.
    ''' </summary>
    Default Public ReadOnly Property P_VCOF_NET_StadaTextsDirectories(ByVal TheSystem As Integer) As String
        Get
            Return VCOF_NET_StadaTextsDirectories(TheSystem)
        End Get
    End Property

    Public ReadOnly Property P_VCOF_NET_StadaTextsDirectoriesKanzleiBehandelt(ByVal TheSystem As Integer) As String
        Get
            Return VCOF_NET_StadaTextsDirectoriesKanzleiBehandelt(TheSystem)
        End Get
    End Property
    ''' <summary>
    ''' Fixed relative folder name, in contrast to the full per-system directories returned by the
    ''' property above.
    ''' </summary>
    Public ReadOnly Property P_CCOF_NET_StadaTextsDirectoriesKanzleiBehandeltRel() As String
        Get
            Return ("DurchKanzleiBehandelteTexte")
        End Get
    End Property
    ''' <summary>
    ''' Reads the list at P_CPOF_AllTexte_NegativListe_FPN through cls_EMU_NetConnection; any
    ''' exception passes through unchanged.
    ''' </summary>
    Public Function Get_NegativListe() As String()
        Try
            Dim MyNetConnection As New cls_EMU_NetConnection
            Return (MyNetConnection.Get_NegativListe(Me.P_CPOF_AllTexte_NegativListe_FPN))
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class

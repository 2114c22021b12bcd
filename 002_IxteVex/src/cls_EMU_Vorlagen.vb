Imports IxteVex.mod_Main

Public Class cls_EMU_Vorlagen
    ''' <summary>
    ''' Same base folder literal as in cls_EMU_Texte; P_CPOF_Vorlagen_FP repeats it rather than
    ''' building on this property, so a change must touch both.
    ''' </summary>
    Public ReadOnly Property P_CPOF_Vorlagen_Base_FP() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\DefaultSystem\"
        End Get
    End Property

    Public ReadOnly Property P_CPOF_Vorlagen_FP() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\DefaultSystem\" & "Vorlagen\"
        End Get
    End Property


    ''' <summary>
    ''' Relative file names taken from the global VPOF_AllVorlagen_REl_FPN.
    ''' </summary>
    Public ReadOnly Property P_VPOF_AllVorlagen_REl_FPN() As String()
        Get
            Return (VPOF_AllVorlagen_REl_FPN)
        End Get
    End Property

    ''' <summary>
    ''' Combined file; the NegativListe file and StdVorlagenListe below lie in the same StdVorlagen
    ''' folder and its NegativListe subfolder.
    ''' </summary>
    Public ReadOnly Property P_CPOF_AllVorlagen_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\StdVorlagen\" & "AllVorlagen.txt"
        End Get
    End Property


    Public ReadOnly Property P_CPOF_AllVorlagen_Negativ_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\StdVorlagen\NegativListe\AllVorlagenNegativListe.txt"
        End Get
    End Property

    Public ReadOnly Property P_CPOF_AllVorlagenListe_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\StdVorlagen\StdVorlagenListe.txt"
        End Get
    End Property

    ''' <summary>
    ''' Remote FTP location of the compcrypt copy; the next property gives the HTTP location.
    ''' </summary>
    Public ReadOnly Property P_CPON_AllVorlagen_FPN() As String
        Get
            Return "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingDB/AllVorlagen.compcrypt"
        End Get
    End Property

    Public ReadOnly Property P_CCON_AllVorlagen_FPN() As String
        Get
            Return "http://jumasupdate.vendor.example/RelatingDB/AllVorlagen.compcrypt"
        End Get
    End Property


    ''' <summary>
    ''' Default property: indexing an instance by system number returns that system's directory from
    ''' VCOF_NET_VorlagenDirectories.
    ''' </summary>
    Default Public ReadOnly Property Client_VorlagenDirectories(ByVal TheSystem As Integer) As String
        Get
            Return (VCOF_NET_VorlagenDirectories(TheSystem))
        End Get
    End Property

    ''' <summary>
    ''' Reads the list named by P_CPOF_AllVorlagen_Negativ_FPN through cls_EMU_NetConnection; any
    ''' exception is rethrown unchanged.
    ''' </summary>
    Public Function Get_NegativListe() As String()
        Try
            Dim MyNetConnection As New cls_EMU_NetConnection
            Return (MyNetConnection.Get_NegativListe(Me.P_CPOF_AllVorlagen_Negativ_FPN))
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class

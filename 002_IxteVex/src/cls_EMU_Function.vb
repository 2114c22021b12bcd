''' <summary>
''' Holds fixed locations for function export files: a per-function template with $NAME$ and
''' $DATETIME$ placeholders, a combined file, a negative-list file and two remote compcrypt copies.
''' Get_NegativListe passes the negative-list path to cls_EMU_NetConnection, which reads the file
''' and splits it into lines.
''' </summary>
Public Class cls_EMU_Function

    Public ReadOnly Property P_CPOF_SingleFunction_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Functions\$NAME$_$DATETIME$.txt"
        End Get
    End Property
    Public ReadOnly Property P_CPOF_AllFunctions_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Functions\AllFunctions.txt"
        End Get
    End Property
    Public ReadOnly Property P_CPOF_AllFunctions_NegativListe_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Functions\NegativListe\AllFunctionsNegativListe.txt"
        End Get
    End Property
    Public ReadOnly Property P_CPON_AllFunctions_FPN() As String
        Get
            Return "ftp://files.example/Software/JuMaSXP/UpdateAll/RelatingDB/AllFunctions.compcrypt"
        End Get
    End Property
    Public ReadOnly Property P_CCON_AllFunctions_FPN() As String
        Get
            Return "http://update.example/RelatingDB/AllFunctions.compcrypt"
        End Get
    End Property

    ''' <summary>
    ''' Gives one entry per nonblank line of the negative-list file, or one placeholder entry when
    ''' the file is missing or empty.
    ''' </summary>
    Public Function Get_NegativListe() As String()
        Dim myNetConnection As New cls_EMU_NetConnection
        Return myNetConnection.Get_NegativListe(Me.P_CPOF_AllFunctions_NegativListe_FPN)
    End Function

End Class

''' <summary>
''' Read-only properties return fixed locations for data files and keep no state. The single-item
''' path is a template with $NAME$ and $DATETIME$ placeholders for callers to fill in. The other
''' three name one combined file on a share and two remote compcrypt copies.
''' </summary>
Public Class cls_EMU_Data
    Public ReadOnly Property P_CPOF_SingleData_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Data\$NAME$_$DATETIME$.txt"
        End Get
    End Property
    Public ReadOnly Property P_CPOF_AllData_FPN() As String
        Get
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Data\AllData.txt"
        End Get
    End Property
    Public ReadOnly Property P_CPON_AllData_FPN() As String
        Get
            Return "ftp://files.example/Software/JuMaSXP/UpdateAll/RelatingTable/Data.compcrypt"
        End Get
    End Property
    Public ReadOnly Property P_CCON_AllData_FPN() As String
        Get
            Return "http://update.example/RelatingTable/Data.compcrypt"
        End Get
    End Property
End Class

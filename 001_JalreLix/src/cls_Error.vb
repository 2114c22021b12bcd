' Records where an exception occurred and shows it to the user in a message box.
Option Explicit On
Option Strict On


Public Class cls_Error

    Const Class_Name As String = "frm_Auftrag"

    Const c_SPN_Auftraege_1Auftrag14 = "SP_KA50_P1_Auftraege_1Auftrag14"

    Const c_SPPKW_Auftraege_1Auftrag14 = "ID"

    Const c_SPN_Auftraege_1AuftragNeu14 = "SP_KA50_P1_Auftraege_1AuftragNeu14"

    Const c_SPPKW_Auftraege_1AuftragNeu14 = "IDKunde"

    Const c_SPN_Auftraege_Forderungen_TA_1Auftrag14 = "SP_KA50_P1_Forderungen_TA_1Auftrag14"

    Const c_SPPKW_Auftraege_Forderungen_TA_1Auftrag14 = "IDAuftrag"

    Const c_SPRC_Auftraege_Forderungen_P_TA_1Auftrag14 = "PresentText"

    Const c_SPRC_Auftraege_Forderungen_V_TA_1Auftrag14 = "ID"

    Const c_SPN_Auftraege_Zahlungen_TA_1Auftrag14 = "SP_KA50_P1_Zahlungen_TA_1Auftrag14"

    Const c_SPPKW_Auftraege_Zahlungen_TA_1Auftrag14 = "IDAuftrag"

    Const c_SPRC_Auftraege_Zahlungen_P_TA_1Auftrag14 = "PresentText"

    Const c_SPRC_Auftraege_Zahlungen_V_TA_1Auftrag14 = "ID"

    Private m_CurrentIDKunde As Integer = 0
    Private m_CurrentIDAuftrag As Integer = 0
    Private m_InLoad As Boolean = False
    Private m_sender As Object
    Private m_FrameName As String
    Private m_FunctionSubName As String
    Private m_TheError As Exception
    Private m_ErrorMessage As String
    ''' <summary>
    ''' TheError must not be Nothing, because PresentFrameErrors reads its Message and StackTrace.
    ''' </summary>
    Public Sub New(ByVal TheFrameName As String, ByVal TheFunctionSubName As String, ByVal TheError As Exception)
        m_FrameName = TheFrameName
        m_FunctionSubName = TheFunctionSubName
        m_TheError = TheError
    End Sub

    Public Function PresentFrameErrors() As Integer
        ' Puts the frame name and sub/function name on the first line, the exception message and
        ' stack trace below. It then inserts a line break before every occurrence of "Zeile", so
        ' each such stack trace entry starts on its own line.
        m_ErrorMessage = Replace("Fehler in Frame: " & m_FrameName & " SubFunction: " & m_FunctionSubName & vbCrLf & m_TheError.Message & vbCrLf & m_TheError.StackTrace, "Zeile", vbCrLf & "Zeile")
        MsgBox(m_ErrorMessage)
        ' Always returns 0 once the message box is closed.
        Return 0

    End Function
End Class

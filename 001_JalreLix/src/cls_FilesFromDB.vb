' Finds a row of the Dateien table by file name, by customer, order and type, or by a given text
' ID, and writes that row's stored file content to disk. Each lookup gets a row ID through a
' stored procedure. FileFromDataBase then loads the row by that ID with the download stored
' procedure and writes the bytes out. Depending on its flags, it decrypts and decompresses them
' through temporary files in the application data path before copying the result to the
' destination folder. Which lookup works depends on the constructor used, because the constructor
' decides which ID fields are set.
Option Explicit On

Imports JalreLix.cls_Connection
Imports JalreLix.cls_DbGetByStoredProc

Public Class cls_FilesFromDB

    Const c_SPN_Dateien_LD_Down_1Datei14 = "SP_KA50_P1_Dateien_LD_Down_1Datei14"
    Const c_SPPKW_Dateien_LD_Down_1Datei14_ID = "ID" ' wird gebraucht fuer beide SPs
    Const c_SPRC_Dateien_LD_Down_1Datei14_KundenFID = "KA50_P1_Kunden_FID"
    Const c_SPRC_Dateien_LD_Down_1Datei14_AufträgeID = "KA50_P1_Auftraege_FID"
    Const c_SPRC_Dateien_LD_Down_1Datei14_TypDerDatei = "TypDerDatei"
    Const c_SPRC_Dateien_LD_Down_1Datei14_NameDerDatei = "NameDerDatei"
    Const c_SPRC_Dateien_LD_Down_1Datei14_TextDerDatei = "TextDerDatei"

    Const c_SPN_GET_IDByName14 = "SP_KA50_P1_Dateien_GET_IDByName14"
    Const c_SPPKW_GET_IDByName14_IdKunde = "IDKunde"
    Const c_SPPKW_GET_IDByName14_NameDatei = "DateiName"
    Const c_SPRC_GET_IDByName14_RowID = "ID" ' wird gebraucht fuer beide SPs

    Const c_SPN_GET_IDByKundeAuftragType14 = "SP_KA50_P1_Dateien_GET_IDByKundeAuftragType14"
    Const c_SPPKW_GET_IDByKundeAuftragType14_IDKunde = "IDKunde"
    Const c_SPPKW_GET_IDByKundeAuftragType14_IDAuftrag = "IDAuftrag"
    Const c_SPPKW_GET_IDByKundeAuftragType14_IDType = "IDType"
    Const c_SPRC_GET_IDByKundeAuftragType14_RowID = "ID" ' wird gebraucht fuer beide SPs

    ''' <summary>
    ''' Passed unchanged to every stored procedure call. The single-integer constructors wrap their
    ''' value in a one-element array.
    ''' </summary>
    Private m_ConnectionDef() As Integer
    Private m_CurrentIDKunde As Integer
    Private m_ApplicationDataPath As String
    Private m_Type As Integer
    Private m_CurrentIDAuftrag As Integer
    Private m_IDText As Integer
    Public Sub New(TheIDKunde As Integer, TheConnectionDef() As Integer, TheApplicationDataPath As String)
        m_CurrentIDKunde = TheIDKunde
        m_ConnectionDef = TheConnectionDef
        m_ApplicationDataPath = TheApplicationDataPath
    End Sub
    ''' <summary>
    ''' Only this constructor and its single-integer twin set the order and type that
    ''' Get_ID_ByKundeAuftragTypFromDateien sends. With any other constructor, both stay 0.
    ''' </summary>
    Public Sub New(TheIDKunde As Integer, TheConnectionDef() As Integer, TheApplicationDataPath As String, TheCurrentIDAuftrag As Integer, TheTyp As Integer)
        m_CurrentIDKunde = TheIDKunde
        m_ConnectionDef = TheConnectionDef
        m_ApplicationDataPath = TheApplicationDataPath
        m_Type = TheTyp
        m_CurrentIDAuftrag = TheCurrentIDAuftrag
    End Sub
    ''' <summary>
    ''' Only this constructor and its single-integer twin set m_IDText. Otherwise it stays 0, and
    ''' FileFromDBDateienByIDText returns an empty string.
    ''' </summary>
    Public Sub New(TheIDKunde As Integer, TheConnectionDef() As Integer, TheApplicationDataPath As String, TheTextID As Integer)
        m_CurrentIDKunde = TheIDKunde
        m_ConnectionDef = TheConnectionDef
        m_ApplicationDataPath = TheApplicationDataPath
        m_IDText = TheTextID
    End Sub
    Public Sub New(TheIDKunde As Integer, TheConnectionDef As Integer, TheApplicationDataPath As String)
        m_CurrentIDKunde = TheIDKunde
        m_ConnectionDef = {TheConnectionDef}
        m_ApplicationDataPath = TheApplicationDataPath
    End Sub
    Public Sub New(TheIDKunde As Integer, TheConnectionDef As Integer, TheApplicationDataPath As String, TheCurrentIDAuftrag As Integer, TheTyp As Integer)
        m_CurrentIDKunde = TheIDKunde
        m_ConnectionDef = {TheConnectionDef}
        m_ApplicationDataPath = TheApplicationDataPath
        m_Type = TheTyp
        m_CurrentIDAuftrag = TheCurrentIDAuftrag
    End Sub
    Public Sub New(TheIDKunde As Integer, TheConnectionDef As Integer, TheApplicationDataPath As String, TheTextID As Integer)
        m_CurrentIDKunde = TheIDKunde
        m_ConnectionDef = {TheConnectionDef}
        m_ApplicationDataPath = TheApplicationDataPath
        m_IDText = TheTextID
    End Sub
    ''' <summary>
    ''' Writes the file stored under TheFileName without decryption and passes its path to
    ''' Process.Start. When no ID is found, the lookup returns "", File.Exists is false, and a
    ''' notice appears only in an interactive session. Any exception is reported through cls_Error,
    ''' and the result is always 0.
    ''' </summary>
    Public Function ShowInfoPDFFromDB(TheFileName As String) As Integer
        Dim MyRet As String
        Try
            MyRet = FileFromDBDateienByName(TheFileName, True)

            If System.IO.File.Exists(MyRet) Then
                Process.Start("""" & MyRet & """")
            Else
                If Environment.UserInteractive Then
                    MsgBox("Diese Information existiert (noch) nicht.")
                End If
            End If
        Catch ex As Exception
            Dim ErrorClass As New cls_Error("cls_FilesFromDB", "ShowInfoPDFFromDB", ex)
            ErrorClass.PresentFrameErrors()
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Returns the written file's path, or "" when no ID above 0 is found. TheIsInfo False means
    ''' the content is decrypted, True means it is written as stored; neither case decompresses.
    ''' </summary>
    Public Function FileFromDBDateienByName(TheFilePathName As String, Optional TheIsInfo As Boolean = False) As String
        Dim MyID As Integer = Get_ID_ByNameFromDateien(TheFilePathName)

        If MyID > 0 Then
            If Not TheIsInfo Then
                Return FileFromDataBase(MyID, c_SPPKW_Dateien_LD_Down_1Datei14_ID, c_SPN_Dateien_LD_Down_1Datei14, m_ApplicationDataPath, True, False)
            Else
                Return FileFromDataBase(MyID, c_SPPKW_Dateien_LD_Down_1Datei14_ID, c_SPN_Dateien_LD_Down_1Datei14, m_ApplicationDataPath, False, False)
            End If
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Looks up the ID from the customer, order and type fields. Returns the path of the written,
    ''' decrypted file, or "" when no ID above 0 is found.
    ''' </summary>
    Public Function FileFromDBDateienByKundenTypeIdAuftrag()
        Dim MyID As Integer = Get_ID_ByKundeAuftragTypFromDateien()

        If MyID > 0 Then
            Return FileFromDataBase(MyID, c_SPPKW_Dateien_LD_Down_1Datei14_ID, c_SPN_Dateien_LD_Down_1Datei14, m_ApplicationDataPath, True, False)
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Uses m_IDText directly as the row ID, with no lookup; a value of 0 gives "".
    ''' </summary>
    Public Function FileFromDBDateienByIDText()
        Dim MyID As Integer = m_IDText

        If MyID > 0 Then
            Return FileFromDataBase(MyID, c_SPPKW_Dateien_LD_Down_1Datei14_ID, c_SPN_Dateien_LD_Down_1Datei14, m_ApplicationDataPath, True, False)
        Else
            Return ""
        End If
    End Function
    Public Function Get_ID_ByNameFromDateien(TheFileNamePathName As String) As Integer
        ' holt die ID der Datei mit dem Namen "TheFileName"
        Dim MyStrArr() As String
        Dim MyFileName As String
        Dim MyDictionary As cls_DBDictionary
        Dim MyDataTable As DataTable

        ' Only the part after the last backslash is sent. For example, "C:\Daten\info.pdf" gives
        ' "info.pdf", and a name without a backslash is used whole.
        MyStrArr = TheFileNamePathName.Split("\")
        MyFileName = MyStrArr(UBound(MyStrArr))

        MyDictionary = New cls_DBDictionary(2)
        MyDictionary.Add(c_SPPKW_GET_IDByName14_IdKunde, m_CurrentIDKunde)
        MyDictionary.Add(c_SPPKW_GET_IDByName14_NameDatei, MyFileName)
        Try
            MyDataTable = New cls_DbGetByStoredProc(MyDictionary, c_SPN_GET_IDByName14, m_ConnectionDef).StoredProcLoad()

            ' Only the first row is read. An empty result makes Rows(0) throw and a DBNull ID
            ' makes CInt fail, and both land in the Catch.
            Get_ID_ByNameFromDateien = CInt(MyDataTable.Rows(0)(c_SPRC_GET_IDByName14_RowID)) ' Dateiname ist eindeutig. Das heisst, es gibt nur eine Zeile die MyDataTable. 
            'Das ist bei der Notiz rowID ("ID") hier.
        Catch ex As Exception
            ' 0 means not found to the callers, which return "" for any ID not above 0.
            Get_ID_ByNameFromDateien = 0
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as the name lookup, with customer, order and type taken from the
    ''' fields. Any exception, including an empty result, gives 0.
    ''' </summary>
    Public Function Get_ID_ByKundeAuftragTypFromDateien() As Integer
        Dim MyDictionary As cls_DBDictionary
        Dim MyDataTable As DataTable

        MyDictionary = New cls_DBDictionary(3)
        MyDictionary.Add(c_SPPKW_GET_IDByKundeAuftragType14_IDKunde, m_CurrentIDKunde)
        MyDictionary.Add(c_SPPKW_GET_IDByKundeAuftragType14_IDAuftrag, m_CurrentIDAuftrag)
        MyDictionary.Add(c_SPPKW_GET_IDByKundeAuftragType14_IDType, m_Type)
        Try
            MyDataTable = New cls_DbGetByStoredProc(MyDictionary, c_SPN_GET_IDByKundeAuftragType14, m_ConnectionDef).StoredProcLoad()

            Get_ID_ByKundeAuftragTypFromDateien = CInt(MyDataTable.Rows(0)(c_SPRC_GET_IDByKundeAuftragType14_RowID)) ' KundeAuftragType ist eindeutig. Das heisst, es gibt nur eine Zeile die MyDataTable. 
            'Das ist bei der Notiz rowID ("ID") hier.
        Catch ex As Exception
            Get_ID_ByKundeAuftragTypFromDateien = 0
        End Try
    End Function


    ''' <summary>
    ''' Loads one row by passing TheRowID to TheStoredProc under the parameter name
    ''' TheIDKeyWordStoredProc, and returns the destination path of the written file. Temporary
    ''' files always go into m_ApplicationDataPath, and the result goes into TheDestPath.
    ''' </summary>
    Public Function FileFromDataBase(ByRef TheRowID As Integer, TheIDKeyWordStoredProc As String, TheStoredProc As String, TheDestPath As String, TheEnkrypt As Boolean, TheKomprimiert As Boolean) As String
        Dim MyDictionary As New cls_DBDictionary(TheIDKeyWordStoredProc, TheRowID)
        Dim MyDataTable As DataTable = New cls_DbGetByStoredProc(MyDictionary, TheStoredProc, m_ConnectionDef).StoredProcLoad()

        Dim KundenFID As Object = MyDataTable.Rows(0).Item(c_SPRC_Dateien_LD_Down_1Datei14_KundenFID)
        Dim AuftragsID As Object = MyDataTable.Rows(0).Item(c_SPRC_Dateien_LD_Down_1Datei14_AufträgeID)
        Dim Typ As Object = MyDataTable.Rows(0).Item(c_SPRC_Dateien_LD_Down_1Datei14_TypDerDatei)
        Dim FileName As Object = MyDataTable.Rows(0).Item(c_SPRC_Dateien_LD_Down_1Datei14_NameDerDatei)
        ' The temporary names are fixed: stored bytes go to A1.Comp.enkr, decrypted output to
        ' A1.Comp, and decompressed output to A1.All. Calls that share one application data path
        ' therefore reuse the same files.
        Dim CompFile As String = m_ApplicationDataPath & "\A1.Comp"
        Dim DestFile As String = TheDestPath + "\" + FileName
        Dim EnkryptedFile As String = CompFile & ".enkr"
        Dim CompFileAll As String = m_ApplicationDataPath & "\A1.All"
        Dim Encryption As New cls_Crypt
        Dim Komprimation As New cls_Compress
        Dim MyKey As String = ""

        If TheRowID = 0 Then
            Return ""
        End If
        ' With neither flag set, the bytes are written straight to the destination, replacing any
        ' existing file.
        If Not TheEnkrypt And Not TheKomprimiert Then
            If System.IO.File.Exists(DestFile) Then
                System.IO.File.Delete(DestFile)
            End If
            Dim MyByteArray As Byte() = CType(MyDataTable.Rows(0).Item(c_SPRC_Dateien_LD_Down_1Datei14_TextDerDatei), Byte())
            Dim fs As New System.IO.FileStream(DestFile, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            ' UBound + 1 equals the array length, so the whole array is written. An empty array
            ' has UBound -1 and writes nothing.
            fs.Write(MyByteArray, 0, UBound(MyByteArray) + 1)
            fs.Close()
            Return DestFile
        Else
            ' Removes temporary files left by earlier calls before the new bytes are written.
            If System.IO.File.Exists(CompFile) Then
                System.IO.File.Delete(CompFile)
            End If
            If System.IO.File.Exists(EnkryptedFile) Then
                System.IO.File.Delete(EnkryptedFile)
            End If

            Dim MyByteArray As Byte() = CType(MyDataTable.Rows(0).Item(c_SPRC_Dateien_LD_Down_1Datei14_TextDerDatei), Byte())
            Dim fs As New System.IO.FileStream(EnkryptedFile, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            fs.Write(MyByteArray, 0, UBound(MyByteArray) + 1)
            fs.Close()

            If TheEnkrypt Then
                ' The key joins the customer FID, order ID and type as text, followed by a fixed
                ' suffix. For example, 12, 345 and 2 give "123452" plus the suffix, so decryption
                ' depends on these three row values.
                MyKey = KundenFID.ToString & AuftragsID.ToString & Typ.ToString & "<KEY_SUFFIX_PLACEHOLDER>".ToString
                Encryption.Decode(EnkryptedFile, CompFile, MyKey, cls_Crypt.ALGO.RIJNDAEL, 4096)
            Else
                ' Without decryption, the written .enkr file feeds the next step directly.
                ' Likewise, CompFileAll falls back to CompFile when there is no decompression, so
                ' the final copy always takes the last file produced.
                CompFile = EnkryptedFile
            End If

            If TheKomprimiert Then
                Komprimation.DeCompress(CompFile, CompFileAll)
            Else
                CompFileAll = CompFile
            End If

            If System.IO.File.Exists(TheDestPath + "\" + FileName) Then
                System.IO.File.Delete(TheDestPath + "\" + FileName)
            End If

            ' Example with encryption only: the bytes go to A1.Comp.enkr, are decoded into
            ' A1.Comp, and A1.Comp is copied over TheDestPath\FileName.
            System.IO.File.Copy(CompFileAll, TheDestPath + "\" + FileName, True)
            Return TheDestPath + "\" + FileName
        End If
    End Function

End Class

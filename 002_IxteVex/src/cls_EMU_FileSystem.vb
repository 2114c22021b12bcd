' Handles file-system chores: deleting files, creating folders, writing text files whose names
' come from placeholder templates, and converting between mapped-drive and UNC forms of a path.
' The three SaveToCurrent_REN_ variants replace the name and/or date-time keys taken from a new
' cls_EMU_System, then hand off to SaveToCurrent, so encoding and overwrite behaviour live in one
' place. GetUNCPath and GetLocalPath are reverse lookups: the first asks Windows for a network
' drive's remote name, and the second searches the current user's persisted drive mappings in the
' registry.
Imports System.IO
Imports System.Text
Public Class cls_EMU_FileSystem
    ''' <summary>
    ''' Deletes only when the file is present, so a missing file does nothing; any other failure
    ''' goes back to the caller.
    ''' </summary>
    Public Sub TryDeleteFile(ByVal TheFileName As String)
        Try
            If My.Computer.FileSystem.FileExists(TheFileName) = True Then
                My.Computer.FileSystem.DeleteFile(TheFileName)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Sub CreateDirsToFile(ByVal TheFileName As String)
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(TheFileName))
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Sub SaveToCurrent_REN_DateName(ByVal TheContent As String,
                     ByVal TheOffline_PathName As String, ByVal TheName As String)
        Try
            Dim myEmu_System As New cls_EMU_System
            ' The timestamp has 12 digits, two each for year, month, day, hour, minute and second
            ' in local time, so two saves in the same second get the same name and the later one
            ' replaces the earlier.
            Dim myName As String = TheOffline_PathName.Replace(myEmu_System.P_CAOF_DATETIME_Replace_Key, Now().ToString("yyMMddHHmmss"))
            ' The name key is replaced after the timestamp, so if TheName itself contains the
            ' date-time key, that text is inserted literally.
            myName = myName.Replace(myEmu_System.P_CAOF_Name_Replace_Key, TheName)
            SaveToCurrent(TheContent, myName)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Sub SaveToCurrent_REN_Date(ByVal TheContent As String,
                     ByVal TheOffline_PathName As String)
        Try
            Dim myEmu_System As New cls_EMU_System
            Dim myName As String = TheOffline_PathName.Replace(myEmu_System.P_CAOF_DATETIME_Replace_Key, Now().ToString("yyMMddHHmmss"))
            SaveToCurrent(TheContent, myName)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Sub SaveToCurrent_REN_Name(ByVal TheContent As String,
                     ByVal TheOffline_PathName As String, ByVal TheName As String)
        Try
            Dim myEmu_System As New cls_EMU_System
            Dim myName As String = TheOffline_PathName.Replace(myEmu_System.P_CAOF_Name_Replace_Key, TheName)
            SaveToCurrent(TheContent, myName)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Sub SaveToCurrent(ByVal TheContent As String,
                     ByVal TheOfflinePathName As String)
        Try
            ' Append is False, so an existing file is replaced; readers such as Get_NegativListe
            ' read with Encoding.Default too, so non-ASCII text round-trips.
            My.Computer.FileSystem.WriteAllText(TheOfflinePathName, TheContent, False, System.Text.Encoding.Default)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Function GetUNCPath(ByVal TheFilePathName As String) As String
        Try
            Dim myDrives() As DriveInfo = DriveInfo.GetDrives
            Dim myDriveInfo As DriveInfo
            Dim myDriveType As Integer
            Dim returncode As Integer
            Dim UNC_Path_sLen As Integer
            Dim driveLetter As String
            ' Buffer for WNetGetConnection, which writes the remote name followed by a terminating
            ' null character.
            Dim UNC_Path_s As String = Space(130)

            Dim myStringBuilder As New StringBuilder

            ' If TheFilePathName begins with "\\" then
            '	it already is a UNC path and our job is done.
            '	This check speeds up the operation in case we run on the server itself.

            If TheFilePathName.StartsWith("\\") = True Then
                GetUNCPath = TheFilePathName
                Exit Function
            End If

            ' Takes e.g. "Z:\" from "Z:\Docs\a.txt", the same form as DriveInfo.Name; a path
            ' shorter than three characters throws here, and the catch returns the input.
            driveLetter = TheFilePathName.Substring(0, 3)

            For Each myDriveInfo In myDrives
                If myDriveInfo.Name = driveLetter Then
                    myDriveType = CInt(myDriveInfo.DriveType)
                    Exit For
                End If
            Next

            ' If TheFilePathName is on a network drive then
            'Return the UNC path of the drive.
            If myDriveType = DriveType.Network Then
                UNC_Path_sLen = UNC_Path_s.Length
                ' Passes only "Z:"; a return code of 0 means the mapping was found and the buffer
                ' holds its remote name.
                returncode = WNetGetConnection(TheFilePathName.Substring(0, 2), UNC_Path_s, UNC_Path_sLen)

                If returncode = 0 Then

                    UNC_Path_s = UNC_Path_s.Trim
                    Dim i As Integer
                    ' Copies up to the first null, dropping whatever the buffer held after the
                    ' terminator.
                    For i = 0 To UNC_Path_s.Length - 1
                        Dim myChar As Char = UNC_Path_s.Chars(i)
                        Dim myAsc As Integer = Asc(myChar)
                        If myAsc > 0 Then
                            myStringBuilder.Append(myChar)
                        Else
                            Exit For
                        End If
                    Next

                    ' Appends everything after "Z:", e.g. \\srv\share plus \Docs\a.txt gives
                    ' \\srv\share\Docs\a.txt.
                    myStringBuilder.Append(TheFilePathName.Substring(2))

                    GetUNCPath = myStringBuilder.ToString
                Else
                    Return TheFilePathName
                End If
            Else
                Return TheFilePathName
            End If

            Return GetUNCPath
        Catch ex As Exception
            GetUNCPath = TheFilePathName
        End Try
    End Function
    Public Function GetLocalPath(ByVal TheUNC_FPN As String) As String
        If TheUNC_FPN.Substring(0, 2) <> "\\" Then
            Return TheUNC_FPN
        End If

        ' For \\srv\share\a\b the split gives "", "", "srv", "share", "a", "b", so elements 2 and
        ' 3 form the share root that drive mappings are stored under.
        Dim myArray() As String = TheUNC_FPN.Split("\"c)
        Dim myUNC_Base As String = "\\" & myArray(2) & "\" & myArray(3)
        Dim myAct_Local As String = ""
        Dim myDriveLetter As String = ""

        Dim myKey As Microsoft.Win32.RegistryKey
        myKey = Microsoft.Win32.Registry.CurrentUser
        ' HKCU\Network holds one subkey per persistently mapped drive letter, each with a
        ' RemotePath value; without it there is nothing to match.
        myKey = myKey.OpenSubKey("Network")
        If myKey Is Nothing Then
            Return TheUNC_FPN
        End If
        Dim myKey_drive As Microsoft.Win32.RegistryKey
        For Each myDriveLetter In myKey.GetSubKeyNames()
            myKey_drive = myKey.OpenSubKey(myDriveLetter)
            ' Upper-casing makes \\SRV\Share match \\srv\share; only a mapping of the exact share
            ' root qualifies, and the first match wins.
            If myKey_drive.GetValue("RemotePath").ToString.ToUpper = myUNC_Base.ToUpper Then
                myAct_Local = myDriveLetter & ":" & Path.DirectorySeparatorChar
                myKey_drive.Close()
                Exit For
            End If
            myKey_drive.Close()
        Next
        myKey.Close()

        If myAct_Local = "" Then
            Return TheUNC_FPN
        Else
            ' Re-appends the segments after the share, so drive Z turns \\srv\share\a\b into
            ' Z:\a\b.
            For i As Integer = 4 To myArray.GetUpperBound(0)
                myAct_Local = Path.Combine(myAct_Local, myArray(i))
            Next
            Return myAct_Local

        End If
    End Function

End Class

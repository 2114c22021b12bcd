Imports IxteVex
Imports Microsoft.Win32

''' <summary>The text, list, INI and path rules that IxteVex's jobs rest on.</summary>
Public Class IxteVexRuleTests

    <Fact>
    Public Sub EMSplitKeepsEmptyPartsAndMultiCharacterSeparators()
        Dim TheParts() As String = Nothing
        ' Every separator ends a part, so the doubled and the trailing semicolons give empty
        ' parts, four parts in all.
        Call New cls_EMU_System().EMSplit("a;;b;", TheParts, ";")
        Assert.Equal({"a", "", "b", ""}, TheParts)
        ' The whole six-character separator is matched as one unit, not as its single characters.
        Call New cls_EMU_System().EMSplit("x _$#_ 1.1.2024", TheParts, " _$#_ ")
        Assert.Equal({"x", "1.1.2024"}, TheParts)
        ' Without a separator, the whole text is the single part.
        Call New cls_EMU_System().EMSplit("ohne", TheParts, ";")
        Assert.Equal({"ohne"}, TheParts)
    End Sub

    <Fact>
    Public Sub ReadPrivateProfileStringFindsSectionAndKeyRegardlessOfCase()
        Dim TheIni = Path.Combine(Path.GetTempPath(), "alretix-" & Guid.NewGuid.ToString("N") & ".ini")
        Dim TheSystem As New cls_EMU_System
        ' Spaces around key and value, an empty value and a second section exercise the lookup.
        File.WriteAllText(TheIni, "[Eins]" & vbCrLf & " Schluessel = Wert " & vbCrLf & "leer=" & vbCrLf & "[Zwei]" & vbCrLf & "k=2" & vbCrLf)
        ' Section and key match regardless of case, and the value comes back trimmed.
        Assert.Equal("Wert", TheSystem.ReadPrivateProfileString("eins", "SCHLUESSEL", TheIni))
        Assert.Equal("2", TheSystem.ReadPrivateProfileString("Zwei", "k", TheIni))
        ' A key from another section, an empty value and a missing file all give an empty string.
        Assert.Equal("", TheSystem.ReadPrivateProfileString("Eins", "k", TheIni))
        Assert.Equal("", TheSystem.ReadPrivateProfileString("Eins", "leer", TheIni))
        Assert.Equal("", TheSystem.ReadPrivateProfileString("Eins", "k", TheIni & ".fehlt"))
    End Sub

    <Fact>
    Public Sub TheTerminalServerFlagReplacesTheWorkstationsValueInPlace()
        Dim TheIni = Path.Combine(Path.GetTempPath(), "alretix-" & Guid.NewGuid.ToString("N") & ".ini")
        Dim TheSystem As New cls_EMU_System
        ' Writes a new INI holding this workstation's section, named after its MAC address.
        TheSystem.WritePCInfosIsTerminalServer(TheIni)
        Dim TheLines = File.ReadAllLines(TheIni)
        Assert.Equal("[Arbeitsplatz" & TheSystem.GetLocalMacAddress() & "]", TheLines(0))
        Assert.Equal({"USER=" & Environment.UserName, "PC=" & Environment.MachineName, "IstTerminalServerGekoppelt=J"}, TheLines.Skip(1).Take(3))
        ' The flag appears once, because writing it replaces the value instead of adding a line.
        Assert.Equal(1, TheLines.Count(Function(l) l.StartsWith("IstTerminalServerGekoppelt")))
    End Sub

    <Fact>
    Public Sub NegativListeGivesOneLinePerEntryAndAPlaceholderForNone()
        Dim TheList = Path.Combine(Path.GetTempPath(), "alretix-" & Guid.NewGuid.ToString("N") & ".txt")
        Dim TheNet As New cls_EMU_NetConnection
        ' A missing file gives NIX and an empty file gives Nix; the two placeholders differ in
        ' case.
        Assert.Equal({"NIX"}, TheNet.Get_NegativListe(TheList))
        File.WriteAllText(TheList, "")
        Assert.Equal({"Nix"}, TheNet.Get_NegativListe(TheList))
        ' Blank lines are dropped, and both CRLF and LF end an entry.
        File.WriteAllText(TheList, "a.dll" & vbCrLf & vbCrLf & "b.dll" & vbLf & "c.dll")
        Assert.Equal({"a.dll", "b.dll", "c.dll"}, TheNet.Get_NegativListe(TheList))
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub WhenTheUploadUnderTheCustomerNumberFailsTheReportGoesTo999997(ByVal TheWithSftp As Boolean)
        ' The SFTP client is shared across tests, so it is dropped first and this test connects
        ' anew.
        cls_EMU_WebConnection.KillSftpClient()
        Using TheServers As New StandInServers(TheWithSftp)
            Dim TheBase = Directory.CreateDirectory(Path.Combine(TheServers.Root, "Kunde", "Berichte")).Parent.FullName
            SaveSetting("JUMASXP", "AlreTixUpdate", "SpecialUpdateSicherungPfad", TheBase)
            File.WriteAllText(Path.Combine(TheBase, "Berichte", "AlreTixKundenUpdateAll.ini"), "[Global]" & vbCrLf & "SaveForEmail=0" & vbCrLf)
            ' Only the 999997 folder exists on the server, so the upload under the customer number
            ' 999999 fails; the report is expected under 999997, and no 999999 folder may be
            ' created.
            Directory.CreateDirectory(Path.Combine(TheServers.Server, "RelatingClients", "999997"))
            Dim TheRun As New MainFormRun
            TheRun.Run(Sub() Call New cls_EMU_System().WriteAllSystemInfos_WriteToWeb(), 120)
            Assert.True(File.Exists(Path.Combine(TheServers.Server, "RelatingClients", "999997", "Info.compcrypt")))
            Assert.False(Directory.Exists(Path.Combine(TheServers.Server, "RelatingClients", "999999")))
        End Using
    End Sub

    <Fact>
    Public Sub IsCurrentComparesTheVersionsByTheirNumbers()
        Dim TheBase = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "alretix-" & Guid.NewGuid.ToString("N"), "Berichte")).Parent.FullName
        SaveSetting("JUMASXP", "AlreTixUpdate", "SpecialUpdateSicherungPfad", TheBase)
        Dim TheNet As New cls_EMU_NetConnection
        Directory.CreateDirectory(Path.GetDirectoryName(TheNet.P_VCOF_NET_AppExeStandardTextPrepareExe))
        ' xunit.core.dll carries the file version 2.9.3.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "xunit.core.dll"), TheNet.P_VCOF_NET_AppExeStandardTextPrepareExe)
        ' The comparison is numeric: 2.10.0 is newer than 2.9.3 although it would sort first as
        ' text, while equal versions and an empty record count as current.
        For Each TheCase In {New With {.Recorded = "2.10.0", .Current = False}, New With {.Recorded = "2.9.3", .Current = True}, New With {.Recorded = "", .Current = True}}
            ' The recorded version goes into the services INI under [Service].
            File.WriteAllText(TheNet.P_VCOF_NET_Services_FPN, "[Service]" & vbCrLf & "LastVersionStandardTextPrepare=" & TheCase.Recorded & vbCrLf)
            Assert.Equal(TheCase.Current, New cls_EMU_Install().IsCurrent_StandardTextPrepare())
        Next
    End Sub

    <Fact>
    Public Sub GetLocalPathUsesTheDriveMappingOfTheUser()
        ' Clears any leftover mappings so that only drive Z exists; the Finally removes it again.
        Registry.CurrentUser.DeleteSubKeyTree("Network", False)
        Using TheDrive = Registry.CurrentUser.CreateSubKey("Network\Z")
            TheDrive.SetValue("RemotePath", "\\SERVER\Daten")
        End Using
        Dim TheFiles As New cls_EMU_FileSystem
        Try
            ' A path under the mapped share, matched without regard to case, is rewritten to the
            ' drive letter.
            Assert.Equal(Path.Combine(Path.Combine("Z:", "Kunden"), "a.txt"), TheFiles.GetLocalPath("\\server\daten\Kunden\a.txt"), ignoreCase:=True)
            ' Paths on other shares, and paths that are not UNC, come back unchanged.
            Assert.Equal("\\andere\freigabe\a.txt", TheFiles.GetLocalPath("\\andere\freigabe\a.txt"))
            Assert.Equal("/lokal/a.txt", TheFiles.GetLocalPath("/lokal/a.txt"))
            ' The share root itself maps to the drive's root, with a trailing separator.
            Assert.Equal("Z:" & Path.DirectorySeparatorChar, TheFiles.GetLocalPath("\\server\daten"), ignoreCase:=True)
        Finally
            Registry.CurrentUser.DeleteSubKeyTree("Network", False)
        End Try
    End Sub
End Class

Imports System.Xml.Linq
Imports IxteVex

''' <summary>
''' The provider report: ProviderCopyDataFromWeb fetches each customer's reports from the server
''' stand-ins and writes their state into a copy of the template workbook (Excel stand-in). The
''' share \\192.168.1.10\develop is the local folder /192.168.1.10/develop ("Develop" links to it,
''' as the share ignores case); nothing connects to that address.
''' </summary>
Public Class ProviderReportTests
    Implements IClassFixture(Of StandInServers)

    Private Const c_Service As String = "/192.168.1.10/develop/Develop_AlreTix/Update/Current/Service"
    Private ReadOnly m_Servers As StandInServers
    Private ReadOnly m_Now As Date = Date.Now

    Public Sub New(ByVal TheServers As StandInServers)
        m_Servers = TheServers
        Global.StartAlreTix.Tests.Workstation.ClearSettings()
        If Directory.Exists("/192.168.1.10") Then Directory.Delete("/192.168.1.10", True)
        Directory.CreateDirectory(Path.Combine(c_Service, "ServiceBacks", "Service_bearbeitet"))
        Process.Start("ln", "-s develop /192.168.1.10/Develop").WaitForExit()
        File.WriteAllText(Path.Combine(c_Service, "ServiceBacks", "Muster_ServiceBackLast.xlsx"), "Vorlage")
        File.SetLastWriteTime(Path.Combine(c_Service, "ServiceBacks", "Muster_ServiceBackLast.xlsx"), m_Now.AddDays(-30))
        File.WriteAllText(Path.Combine(c_Service, "Service.ini"), "[Service]" & vbCrLf & "LastUpdate=" & D(-48) & vbCrLf & "LastUpdateAp=" & D(-48) & vbCrLf)
    End Sub

    ''' <summary>The time TheHours from now, as the reports write it.</summary>
    Private Function D(ByVal TheHours As Double) As String
        Return m_Now.AddHours(TheHours).ToString("dd.MM.yyyy HH:mm:ss")
    End Function

    ''' <summary>A customer's folder on the share and its three reports on the server, as the customer uploads them.</summary>
    Private Sub WriteCustomer(ByVal TheNumber As String, ByVal TheInfo As String, ByVal TheErrors As String)
        Directory.CreateDirectory(Path.Combine(c_Service, TheNumber & "_Kanzlei"))
        Directory.CreateDirectory(Path.Combine(m_Servers.Server, "RelatingClients", TheNumber))
        Dim TheWeb As New cls_EMU_WebConnection(False)
        For Each TheReport In {New With {.Name = "Info", .Text = TheInfo}, New With {.Name = "LastActionUpdate", .Text = "Update und Sicherung ohne Auffälligkeiten durchgeführt"}, New With {.Name = "LastErrorUpdate", .Text = TheErrors}}
            Dim TheFile = Path.Combine(m_Servers.Root, TheNumber & TheReport.Name & ".txt")
            File.WriteAllText(TheFile, TheReport.Text)
            TheWeb.Save_ClientFile_CompCrypt_ToWeb(TheFile, "ftp://www.vendor.example/RelatingClients/" & TheNumber & "/" & TheReport.Name & ".compcrypt")
        Next
    End Sub

    Private Function System(ByVal TheNo As Integer, ByVal TheLastPositiv As Double, ByVal TheNacht As Double) As String
        Return "[System" & TheNo & "]" & vbCrLf & "Kundennummer=K" & TheNo & vbCrLf & "PfadDefinition=x" & vbCrLf & "LastTryUpdate=" & D(-1) & vbCrLf &
               "LastPositivUpdate=" & D(TheLastPositiv) & vbCrLf & "LastPositivSicherungNacht=" & D(TheNacht) & vbCrLf & "LastPositivSicherungMittag=" & D(-1) & vbCrLf
    End Function

    Private Function Workstation(ByVal TheMac As String, ByVal TheLastPositiv As Double) As String
        Return "[Arbeitsplatz" & TheMac & "]" & vbCrLf & "USER=anna" & vbCrLf & "PC=PC-" & TheMac & vbCrLf & "LastTryUpdate=" & D(-0.5) & vbCrLf & "LastPositivUpdate=" & D(TheLastPositiv) & vbCrLf
    End Function

    <Fact>
    Public Sub TheWorkbookShowsEachSystemWithItsLateMarks()
        Dim TheGlobal = "[Global]" & vbCrLf & "UpdateTyp=0" & vbCrLf & "SaveTyp=0" & vbCrLf & "[ArbeitsplatzDummy]" & vbCrLf & "USER=" & vbCrLf
        WriteCustomer("10001", TheGlobal & System(1, -1, 0) & Workstation("001122334455", -0.5), "")
        WriteCustomer("10002", TheGlobal & System(1, -1, 0) & System(2, -72, -72) & Workstation("66778899AABB", -120), "")
        ' 10003's action report is missing on the server.
        WriteCustomer("10003", TheGlobal & System(1, -1, 0), "")
        File.Delete(Path.Combine(m_Servers.Server, "RelatingClients", "10003", "LastActionUpdate.compcrypt"))
        Dim TheOld = Path.Combine(c_Service, "10001_Kanzlei", "alt.txt")
        File.WriteAllText(TheOld, "alt")
        File.SetLastWriteTime(TheOld, m_Now.AddDays(-11))

        Call New cls_EMU_WebConnection(True).ProviderCopyDataFromWeb(Nothing)

        Dim TheBook = Directory.GetFiles(Path.Combine(c_Service, "ServiceBacks", "Service_bearbeitet"), "*_ServiceBackLast.xlsx").Single
        Dim ss As XNamespace = "urn:schemas-microsoft-com:office:spreadsheet"
        Dim TheXml = XDocument.Load(TheBook)
        Dim TheColours = TheXml.Descendants(ss + "Style").ToDictionary(Function(s) s.Attribute(ss + "ID").Value, Function(s) s.Element(ss + "Interior").Attribute(ss + "Color").Value)
        Dim TheCells = TheXml.Descendants(ss + "Cell").ToDictionary(
            Function(c) c.Parent.Attribute(ss + "Index").Value & "/" & c.Attribute(ss + "Index").Value,
            Function(c) New With {.Text = c.Value, .Colour = If(c.Attribute(ss + "StyleID") Is Nothing, "", TheColours(c.Attribute(ss + "StyleID").Value))})
        Dim Cell = Function(r As Integer, k As Integer) TheCells(r & "/" & k)
        Const Red = "#FF0000", Yellow = "#FFFF00", Green = "#00B050"

        ' 10001: up to date; its workstation too.
        Assert.Equal({"10001_Kanzlei", "1", "K1", "X", "N"}, {Cell(5, 1).Text, Cell(5, 3).Text, Cell(5, 4).Text, Cell(5, 5).Text, Cell(5, 6).Text})
        Assert.Equal(Green, Cell(5, 1).Colour)
        Assert.Equal({"", "", ""}, {Cell(5, 9).Colour, Cell(5, 11).Colour, Cell(5, 16).Colour})
        Assert.Equal({"PC-001122334455", "anna"}, {Cell(5, 13).Text, Cell(5, 14).Text})
        ' 10002 system 1: updated, but its workstation failed: that cell red, the customer yellow.
        Assert.Equal({"10002_Kanzlei", "1", Red, Yellow}, {Cell(6, 1).Text, Cell(6, 3).Text, Cell(6, 16).Colour, Cell(6, 1).Colour})
        ' 10002 system 2: late update and late night backup: both red, the customer red.
        Assert.Equal({"2", Red, Red, Red}, {Cell(7, 3).Text, Cell(7, 9).Colour, Cell(7, 11).Colour, Cell(7, 1).Colour})
        ' 10003: no action report, so no "X" of the customer before it.
        Dim TheRow = Enumerable.Range(5, 4).Single(Function(r) Cell(r, 1).Text = "10003_Kanzlei")
        Assert.Equal("N", Cell(TheRow, 5).Text)
        Assert.Equal(4, TheCells.Keys.Select(Function(k) k.Split("/"c)(0)).Where(Function(r) CInt(r) >= 5).Distinct.Count)

        Assert.False(File.Exists(TheOld))
        Assert.True(File.Exists(Path.Combine(c_Service, "ServiceBacks", "Muster_ServiceBackLast.xlsx")))
    End Sub
End Class

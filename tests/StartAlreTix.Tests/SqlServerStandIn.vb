Imports System.Data.SqlClient

''' <summary>
''' The SQL Server stand-in (stubs/sql-server) on ServerHost01:1433 with a new database: the
''' customers' table and the files' table, and the procedures the jobs call as PostgreSQL
''' functions. Dispose stops it.
''' </summary>
Public Class SqlServerStandIn
    Implements IDisposable

    Public Const Database As String = "AlreTixTest"
    Public ReadOnly ConnectionString As String = "Data Source=ServerHost01;Initial Catalog=" & Database & ";User ID=SuperVisorProvider;Password=Test"
    Private ReadOnly m_Server As Process = StandInServers.Start("sql-server", "1433")

    Private Const c_Schema As String = "
create table Kanzlei (ID serial primary key, Kundennummer varchar(20));
create table Dateien (ID serial primary key, KA50_P1_Kunden_FID int, KA50_P1_Auftraege_FID int, TypDerDatei int,
  NameDerDatei varchar(260), TextDerDatei bytea);
create function SP_KA11_P1_Kanzlei_LD(ID int) returns table (""ID"" int, ""Kundennummer"" varchar) language sql as $$
  select k.ID, k.Kundennummer from Kanzlei k where SP_KA11_P1_Kanzlei_LD.ID is null or k.ID = SP_KA11_P1_Kanzlei_LD.ID order by k.ID $$;
create function SP_KA50_P1_Dateien_GET_IDByName14(IDKunde int, DateiName varchar) returns table (""ID"" int) language sql as $$
  select ID from Dateien where KA50_P1_Kunden_FID = IDKunde and NameDerDatei = DateiName $$;
create function SP_KA50_P1_Dateien_GET_IDByKundeAuftragType14(IDKunde int, IDAuftrag int, IDType int) returns table (""ID"" int)
  language sql as $$
  select ID from Dateien where KA50_P1_Kunden_FID = IDKunde and KA50_P1_Auftraege_FID = IDAuftrag and TypDerDatei = IDType $$;
create function SP_KA50_P1_Dateien_LD_Down_1Datei14(ID int) returns table (""KA50_P1_Kunden_FID"" int, ""KA50_P1_Auftraege_FID"" int,
  ""TypDerDatei"" int, ""NameDerDatei"" varchar, ""TextDerDatei"" bytea) language sql as $$
  select KA50_P1_Kunden_FID, KA50_P1_Auftraege_FID, TypDerDatei, NameDerDatei, TextDerDatei from Dateien d
  where d.ID = SP_KA50_P1_Dateien_LD_Down_1Datei14.ID $$;
insert into Kanzlei (Kundennummer) values ('4711'), ('4712');"

    Public Sub New()
        Using TheConnection As New SqlConnection("Data Source=ServerHost01;Initial Catalog=master;User ID=sa;Password=Test")
            TheConnection.Open()
            Call New SqlCommand("drop database if exists " & Database, TheConnection).ExecuteNonQuery()
            Call New SqlCommand("create database " & Database, TheConnection).ExecuteNonQuery()
        End Using
        Using TheConnection As New SqlConnection(ConnectionString)
            TheConnection.Open()
            Call New SqlCommand(c_Schema, TheConnection).ExecuteNonQuery()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SqlConnection.ClearAllPools()
        m_Server.Kill()
        m_Server.WaitForExit()
    End Sub
End Class

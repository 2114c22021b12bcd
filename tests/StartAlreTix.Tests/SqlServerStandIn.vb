Imports System.Data.SqlClient

''' <summary>
''' The SQL Server stand-in (stubs/sql-server) on ServerHost01:1433 with a new database: the
''' customers', files' and orders' tables, and the procedures the jobs call as PostgreSQL
''' functions (the save of one field: status 1 for no value, the value back in capitals, none for
''' a choice). Dispose stops it.
''' </summary>
Public Class SqlServerStandIn
    Implements IDisposable

    ''' <summary>
    ''' The constructor drops and recreates this database, so each instance starts without earlier
    ''' rows.
    ''' </summary>
    Public Const Database As String = "AlreTixTest"
    Public ReadOnly ConnectionString As String = "Data Source=ServerHost01;Initial Catalog=" & Database & ";User ID=SuperVisorProvider;Password=Test"
    ''' <summary>
    ''' The field initializer starts the server process on port 1433 before the constructor body
    ''' connects to it.
    ''' </summary>
    Private ReadOnly m_Server As Process = StandInServers.Start("sql-server", "1433")

    ''' <summary>
    ''' Written in PostgreSQL syntax and sent as one batch. Result columns are quoted to keep their
    ''' case for the readers. The two Kanzlei rows get IDs 1 and 2, and SP_KA11_P1_Kanzlei_LD with a
    ''' null ID returns both. SP_KA50_P1_SAVE14 with a null Value returns 1 and "leer: " plus the
    ''' column. Otherwise it updates the row and returns 0, with "abc" coming back as "ABC", or null
    ''' for 'Wahl'. SP_Auftrag_SAVE14 always returns 7. SP_Auftraege_Liste(3) gives rows 1 to 3 of
    ''' order 1, for example "Kanzlei Berg2".
    ''' </summary>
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
insert into Kanzlei (Kundennummer) values ('4711'), ('4712');
create table Auftrag (ID serial primary key, Kunde varchar(40), Betrag numeric(10,2), Notiz varchar(200), Status varchar(20),
  Bezahlt boolean, Datum timestamp);
insert into Auftrag (Kunde, Betrag, Status, Bezahlt) select 'Kanzlei Berg', 1234.5, 'offen', false from generate_series(1, 3);
create function SP_Auftrag_LD(ID int) returns table (""Kunde"" varchar, ""Betrag"" numeric, ""Notiz"" varchar, ""Status"" varchar)
  language sql as $$ select Kunde, Betrag, Notiz, Status from Auftrag a where a.ID = SP_Auftrag_LD.ID $$;
create function SP_KA50_P1_SAVE14(FrameName varchar, SubFuncName varchar, IDOfAnyTable int, TableName varchar, ColName varchar,
  TypeName varchar, IsFinal int, Value varchar) returns table (""Status"" int, ""Meldung"" varchar, ""Wert"" varchar, ""Farbe"" varchar)
  language plpgsql as $$ begin
  if Value is null then return query select 1, ('leer: ' || ColName)::varchar, null::varchar, 'RED'::varchar; return; end if;
  execute format('update %s set %s = %L where ID = %s', TableName, ColName, Value, IDOfAnyTable);
  return query select 0, ''::varchar, case when TypeName = 'Wahl' then null else upper(Value)::varchar end, 'BLACK'::varchar; end $$;
create function SP_Auftrag_SAVE14(ID int, ColName varchar, TypeName varchar, Value varchar) returns table (""Status"" int)
  language plpgsql as $$ begin
  execute format('update Auftrag set %s = %L where ID = %s', ColName, Value, SP_Auftrag_SAVE14.ID); return query select 7; end $$;
create function SP_Auftraege_Liste(Anzahl int) returns table (""Nr"" int, ""STR_Kunde"" varchar, ""CUR_Betrag"" numeric, ""INT_Anzahl"" int,
  ""PRZ_Anteil"" numeric, ""DAT_Datum"" timestamp) language sql as $$
  select n, Kunde || n, Betrag, n, 12.5, '2026-03-01'::timestamp from Auftrag, generate_series(1, Anzahl) n where ID = 1 order by n $$;"

    Public Sub New()
        ' Connects to master, because a database cannot be dropped while a connection is using it.
        Using TheConnection As New SqlConnection("Data Source=ServerHost01;Initial Catalog=master;User ID=sa;Password=Test")
            TheConnection.Open()
            ' Dropping first lets create succeed even when an earlier run left the database
            ' behind.
            Call New SqlCommand("drop database if exists " & Database, TheConnection).ExecuteNonQuery()
            Call New SqlCommand("create database " & Database, TheConnection).ExecuteNonQuery()
        End Using
        ' A second connection opens the new database, so the schema is created there and not in
        ' master.
        Using TheConnection As New SqlConnection(ConnectionString)
            TheConnection.Open()
            Call New SqlCommand(c_Schema, TheConnection).ExecuteNonQuery()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Pools are cleared before the kill, so no pooled connection to the dead server is handed
        ' out to the next instance.
        SqlConnection.ClearAllPools()
        m_Server.Kill()
        ' Waiting for the exit frees port 1433 before another instance starts its own server.
        m_Server.WaitForExit()
    End Sub
End Class

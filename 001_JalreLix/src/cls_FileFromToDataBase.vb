' Reads a file's bytes and inserts them as a new row into a given table and column, over a given
' connection string.
Imports System.Data.SqlClient
Imports System.IO

Public Class cls_FileFromToDataBase

    Private m_FilePathName As String
    Private m_ConnectionString As String
    Private m_Table As String
    Private m_Column As String
    Public Sub New(TheFilePathName As String, TheTable As String, TheColumn As String, TheConnectionstring As String)
        m_FilePathName = TheFilePathName
        m_ConnectionString = TheConnectionstring
        m_Table = TheTable
        m_Column = TheColumn
    End Sub

    Public Sub FileToDataBase()
        Dim MySqlConnection = New SqlConnection(m_ConnectionString)
        ' Table and column names cannot be passed as parameters, so they go through
        ' QuoteIdentifier. The file bytes go in as the @pdf parameter.
        Dim Command As SqlCommand = New SqlCommand("Insert into " & QuoteIdentifier(m_Table) & " ( " & QuoteIdentifier(m_Column) & " ) Values(@pdf)", MySqlConnection)
        Dim pdf As Byte() = File.ReadAllBytes(m_FilePathName)

        Command.Parameters.Add("@pdf", SqlDbType.Binary).Value = pdf

        MySqlConnection.Open()
        ' Open sits outside the Try, so Finally runs only after the connection has opened. It then
        ' closes the connection even when the insert throws.
        Try
            Command.ExecuteNonQuery()
        Finally
            MySqlConnection.Close()
        End Try
    End Sub

    Private Shared Function QuoteIdentifier(TheName As String) As String
        ' setzt jeden Teil eines (ggf. mehrteiligen) Namens in eckige Klammern
        Dim MyParts() As String = If(TheName, "").Split("."c)
        For i As Integer = 0 To UBound(MyParts)
            ' Each dot-separated part is trimmed, stripped of leading [ and trailing ], has inner
            ' ] doubled, and is wrapped in brackets. For example, "dbo.Dateien" gives
            ' "[dbo].[Dateien]", and Nothing gives "[]".
            MyParts(i) = "[" & MyParts(i).Trim().TrimStart("["c).TrimEnd("]"c).Replace("]", "]]") & "]"
        Next
        Return String.Join(".", MyParts)
    End Function

End Class

' Runs a SQL text query and returns the result as a DataTable, retrying on failure. The
' constructors store the query text and a connection definition, and the shorter TextSelectRead
' overloads pass these, or a given definition, on to the three-argument overload. Each attempt
' builds a new command and connection, and a waiting dialog is shown between failed attempts.
Imports System.Data.SqlClient

Public Class cls_DbGetTextSelect

    Private m_DataTable As New DataTable
    Private m_SelectText As String
    Private m_ConnectionString As String
    Private m_Dictionary As cls_DBDictionary
    Private m_RowID As Integer
    ''' <summary>
    ''' Holds four elements, indices 0 to 3. The one-integer constructor fills only index 0 and
    ''' leaves the others 0, while the array constructor replaces this array with the caller's.
    ''' </summary>
    Private m_ConnectionDef(3) As Integer

    Public Sub New()
        ' Leerer Konstruktor
        ' Nicht richtig
    End Sub

    Public Sub New(TheSelectText As String)
        'Konstruktor1
        m_SelectText = TheSelectText
    End Sub

    Public Sub New(TheSelectText As String, TheConnectionDef() As Integer)
        'Konstruktor2
        m_SelectText = TheSelectText
        m_ConnectionDef = TheConnectionDef
    End Sub

    Public Sub New(TheSelectText As String, TheConnectionDef As Integer)
        'Konstruktor3
        m_SelectText = TheSelectText
        m_ConnectionDef(0) = TheConnectionDef
    End Sub

    Public Function TextSelectRead(TheConnectionDef() As Integer) As DataTable
        Return TextSelectRead(m_SelectText, TheConnectionDef)
    End Function
    Public Function TextSelectRead() As DataTable
        Return TextSelectRead(m_SelectText, m_ConnectionDef)
    End Function
    Public Function TextSelectRead(TheSelectText As String, TheConnectionDef() As Integer) As DataTable
        Dim MyConnection As SqlConnection
        Dim MyDataAdapter As SqlDataAdapter
        Dim MyBuilder As SqlCommandBuilder
        Dim MyFrmTextMitWait As frm_TextMitWait
        ' Incremented at the start of each try, so after the fifth failure it is 5. The loop then
        ' ends, the final message appears and Nothing is returned.
        Dim Versuch As Integer = 0

        ' Any exception, such as a lost connection, leads to another attempt.
        While Versuch < 5
            Try
                Versuch += 1
                Dim MyDataTable As New DataTable
                Dim MyCommand As New SqlCommand
                MyCommand.CommandText = TheSelectText
                Dim MyManagementConnection As New cls_Connection
                MyConnection = MyManagementConnection.GetSQLConnection(TheConnectionDef)
                MyCommand.Connection = MyConnection
                MyCommand.CommandType = CommandType.Text
                MyCommand.CommandTimeout = 300


                MyDataAdapter = New SqlDataAdapter(MyCommand)
                MyBuilder = New SqlCommandBuilder(MyDataAdapter)
                ' AddWithKey makes Fill also copy primary key information into the table schema.
                MyDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
                MyDataAdapter.Fill(MyDataTable)
                ' Fill opens a closed connection itself and closes it again, but leaves an already
                ' open one open. This Close makes sure the connection ends closed in both cases.
                MyConnection.Close()
                Return MyDataTable
            Catch DbExp As Exception
                ' MyConnection is declared outside the loop. If a later attempt fails before
                ' reassigning it, it still refers to the previous attempt's connection, and
                ' closing an already closed SqlConnection has no effect.
                If MyConnection IsNot Nothing Then MyConnection.Close()
                MyFrmTextMitWait = New frm_TextMitWait(5000, Versuch, "Die Verbindung1 zum Server wurde unterbrochen. Es wird versucht, sie wieder herzustellen.")
                MyFrmTextMitWait.ShowDialog()
            End Try
        End While
        MyFrmTextMitWait = New frm_TextMitWait(5000, 5, "Die Verbindung1 zum Server wurde unterbrochen. Sie kann nicht wieder hergestellt werden. Das Programm muss beendet werden")
        MyFrmTextMitWait.ShowDialog()
        Return Nothing
    End Function
End Class

' Stand-in for Microsoft.Office.Interop.Excel (Excel is a host program that can't be had here).
' Only the members that IxteVex's provider report uses. It keeps the cell values and colours it
' is given; Save writes them into the workbook file as SpreadsheetML (Excel 2003 XML), a text
' file that a reader can check without Excel.
Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlHAlign
        xlHAlignLeft = -4131
    End Enum

    Public Enum XlVAlign
        xlVAlignCenter = -4108
    End Enum

    Public Enum XlReadingOrder
        xlContext = -5002
    End Enum

    Public Enum XlUnderlineStyle
        xlUnderlineStyleNone = -4142
    End Enum

    Public Enum XlThemeColor
        xlThemeColorLight1 = 2
    End Enum

    Public Enum XlThemeFont
        xlThemeFontNone = 0
    End Enum

    Public Class Application
        Public ReadOnly Property Workbooks As New Workbooks

        ''' <summary>
        ''' Empty in this stub, so no Excel process is ended; Excel's Quit closes the application.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        ''' <summary>
        ''' Reads nothing from Filename and gives a workbook with no sheets, unlike Excel, which
        ''' opens the existing file and fails if it is missing.
        ''' </summary>
        Public Function Open(ByVal Filename As String) As Workbook
            Return New Workbook(Filename)
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly m_FileName As String
        Private ReadOnly m_Sheets As New Dictionary(Of String, Worksheet)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ByVal TheFileName As String)
            m_FileName = TheFileName
        End Sub

        Public ReadOnly Property Worksheets(ByVal TheName As String) As Worksheet
            Get
                ' An unknown sheet name adds a new empty sheet here, where Excel throws.
                If Not m_Sheets.ContainsKey(TheName) Then
                    m_Sheets(TheName) = New Worksheet(Me, TheName)
                End If
                Return m_Sheets(TheName)
            End Get
        End Property

        Public Property ActiveSheet As Object

        ''' <summary>
        ''' Every value is written as a string, and Interior.Color is the only format that reaches
        ''' the file, whereas Excel keeps numbers as numbers and also saves fonts, alignment and
        ''' merged cells.
        ''' </summary>
        Public Sub Save()
            Dim ss As XNamespace = "urn:schemas-microsoft-com:office:spreadsheet"
            Dim TheStyles As New XElement(ss + "Styles")
            Dim TheColours As New List(Of Integer)
            Dim TheBook As New XElement(ss + "Workbook", New XAttribute(XNamespace.Xmlns + "ss", ss.NamespaceName), TheStyles)
            For Each TheSheet In m_Sheets.Values
                Dim TheTable As New XElement(ss + "Table")
                For Each TheRow In TheSheet.Cells.Values.GroupBy(Function(c) c.Row).OrderBy(Function(g) g.Key)
                    Dim TheRowElement As New XElement(ss + "Row", New XAttribute(ss + "Index", TheRow.Key))
                    For Each TheCell In TheRow.OrderBy(Function(c) c.Column)
                        Dim TheCellElement As New XElement(ss + "Cell", New XAttribute(ss + "Index", TheCell.Column),
                                                           New XElement(ss + "Data", New XAttribute(ss + "Type", "String"), Convert.ToString(TheCell.Value)))
                        If TheCell.Interior.Color IsNot Nothing Then
                            Dim TheColour As Integer = CInt(TheCell.Interior.Color)
                            If Not TheColours.Contains(TheColour) Then
                                TheColours.Add(TheColour)
                                ' Excel colours are BGR numbers; the XML wants #RRGGBB.
                                TheStyles.Add(New XElement(ss + "Style", New XAttribute(ss + "ID", "c" & TheColour),
                                    New XElement(ss + "Interior", New XAttribute(ss + "Color", String.Format("#{0:X2}{1:X2}{2:X2}", TheColour And 255, (TheColour >> 8) And 255, (TheColour >> 16) And 255)), New XAttribute(ss + "Pattern", "Solid"))))
                            End If
                            TheCellElement.Add(New XAttribute(ss + "StyleID", "c" & TheColour))
                        End If
                        TheRowElement.Add(TheCellElement)
                    Next
                    TheTable.Add(TheRowElement)
                Next
                TheBook.Add(New XElement(ss + "Worksheet", New XAttribute(ss + "Name", TheSheet.Name), TheTable))
            Next
            TheBook.Save(m_FileName)
        End Sub

        ''' <summary>
        ''' Closes nothing and ignores SaveChanges, so changes reach the file only through Save.
        ''' </summary>
        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
        End Sub
    End Class

    Public Class Worksheet
        Private ReadOnly m_Book As Workbook
        Public ReadOnly Property Name As String
        Public ReadOnly Property Cells As New Range

        Public Sub New(ByVal TheBook As Workbook, ByVal TheName As String)
            m_Book = TheBook
            Name = TheName
        End Sub

        Public Sub [Select]()
            m_Book.ActiveSheet = Me
        End Sub

        ''' <summary>
        ''' Gives every cell of the sheet, whatever TheColumns names, where Excel gives only those
        ''' columns.
        ''' </summary>
        Public Function Columns(ByVal TheColumns As String) As Range
            Return Cells
        End Function
    End Class

    ''' <summary>
    ''' The sheet's cells (Item(row, column) gives one cell) or one cell with its value and format.
    ''' </summary>
    Public Class Range
        Inherits Dictionary(Of Long, Range)

        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
        Public Property Value As Object
        Public ReadOnly Property Interior As New Interior
        Public ReadOnly Property Font As New Font
        Public Property HorizontalAlignment As Object
        Public Property VerticalAlignment As Object
        Public Property WrapText As Object
        Public Property Orientation As Object
        Public Property AddIndent As Object
        Public Property IndentLevel As Object
        Public Property ShrinkToFit As Object
        Public Property ReadingOrder As Object
        Public Property MergeCells As Object

        Public Sub New()
        End Sub

        Private Sub New(ByVal TheRow As Integer, ByVal TheColumn As Integer)
            Row = TheRow
            Column = TheColumn
        End Sub

        Default Public Overloads Property Item(ByVal TheRow As Integer, ByVal TheColumn As Integer) As Object
            Get
                Dim TheKey As Long = CLng(TheRow) * 100000 + TheColumn
                If Not ContainsKey(TheKey) Then
                    Add(TheKey, New Range(TheRow, TheColumn))
                End If
                Return MyBase.Item(TheKey)
            End Get
            Set(value As Object)
                Dim TheCell As Range = CType(Item(TheRow, TheColumn), Range)
                If TypeOf value Is Range Then
                    TheCell.Value = CType(value, Range).Value
                Else
                    TheCell.Value = value
                End If
            End Set
        End Property

        Public Sub [Select]()
        End Sub

        Public Sub AutoFit()
        End Sub
    End Class

    Public Class Interior
        Public Property Color As Object
    End Class

    Public Class Font
        Public Property Name As Object
        Public Property FontStyle As Object
        Public Property Size As Object
        Public Property Strikethrough As Object
        Public Property Superscript As Object
        Public Property Subscript As Object
        Public Property OutlineFont As Object
        Public Property Shadow As Object
        Public Property Underline As Object
        Public Property ThemeColor As Object
        Public Property TintAndShade As Object
        Public Property ThemeFont As Object
    End Class
End Namespace

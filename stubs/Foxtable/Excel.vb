' Stand-in for the host platform (not the real host): Excel export, written as real .xls files
' through NPOI's HSSF.
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

Namespace Foxtable

    ''' <summary>Exports what a table shows: its visible columns in order, captions as the header, and its rows.</summary>
    Public Class Exporter
        Public Format, SourceTableName, FilePath As String

        ''' <summary>
        ''' Format is never read here, so every export becomes an .xls workbook through Book.Save,
        ''' unlike the real host's Exporter, where Format chooses the kind of file written.
        ''' </summary>
        Public Sub Export()
            Dim t = Tables(SourceTableName)
            Dim cols = t.Cols.Where(Function(c) c.Visible).ToList()
            Dim rows = t.Rows
            Dim book As New XLS.Book
            Dim sheet = book.Sheets(0)
            For c = 0 To cols.Count - 1
                sheet(0, c).Value = cols(c).Caption
                For r = 0 To rows.Count - 1
                    sheet(r + 1, c).Value = rows(r)(cols(c).Name)
                Next
            Next
            book.Save(FilePath)
        End Sub
    End Class

End Namespace

Namespace Foxtable.XLS

    Public Class Style
        Public Format As String
    End Class

    Public Class Cell
        Public Value As Object
    End Class

    Public Class Column
        Public Style As Style
    End Class

    ''' <summary>Cells and columns made when first named; nothing is written before Book.Save.</summary>
    Public Class Sheet
        Friend ReadOnly Cells As New Dictionary(Of (Integer, Integer), Cell)
        Friend ReadOnly Columns As New Dictionary(Of Integer, Column)

        Default Public ReadOnly Property Item(ByVal row As Integer, ByVal col As Integer) As Cell
            Get
                If Not Cells.ContainsKey((row, col)) Then Cells((row, col)) = New Cell
                Return Cells((row, col))
            End Get
        End Property

        Public ReadOnly Property Cols(ByVal index As Integer) As Column
            Get
                If Not Columns.ContainsKey(index) Then Columns(index) = New Column
                Return Columns(index)
            End Get
        End Property
    End Class

    Public Class Book
        Private ReadOnly _sheets As New List(Of Sheet)

        Public ReadOnly Property Sheets(ByVal index As Integer) As Sheet
            Get
                While _sheets.Count <= index
                    _sheets.Add(New Sheet)
                End While
                Return _sheets(index)
            End Get
        End Property

        Public Function NewStyle() As Style
            Return New Style
        End Function

        ''' <summary>Writes the .xls: a column's Style formats its cells; a date with none shows as a date.</summary>
        Public Sub Save(ByVal path As String)
            Dim wb As New HSSFWorkbook
            Dim styles As New Dictionary(Of String, ICellStyle)
            For i = 0 To _sheets.Count - 1
                Dim s = wb.CreateSheet("Sheet" & (i + 1))
                For Each kv In _sheets(i).Cells
                    Dim v = kv.Value.Value
                    If v Is Nothing OrElse IsDBNull(v) Then Continue For
                    Dim cell = If(s.GetRow(kv.Key.Item1), s.CreateRow(kv.Key.Item1)).CreateCell(kv.Key.Item2)
                    Dim col As Column = Nothing
                    Dim format = If(_sheets(i).Columns.TryGetValue(kv.Key.Item2, col) AndAlso col.Style IsNot Nothing, col.Style.Format, Nothing)
                    If TypeOf v Is Date Then
                        cell.SetCellValue(CDate(v))
                        If format = "" Then format = If(CDate(v).TimeOfDay.Ticks = 0, "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss")
                    ElseIf TypeOf v Is Boolean Then
                        cell.SetCellValue(CBool(v))
                    ElseIf TypeOf v Is String OrElse Not TypeOf v Is IConvertible Then
                        cell.SetCellValue(v.ToString())
                    Else
                        cell.SetCellValue(Convert.ToDouble(v))
                    End If
                    If format = "" Then Continue For
                    If Not styles.ContainsKey(format) Then
                        styles(format) = wb.CreateCellStyle()
                        styles(format).DataFormat = wb.CreateDataFormat().GetFormat(format)
                    End If
                    cell.CellStyle = styles(format)
                Next
            Next
            Using f = File.Create(path)
                wb.Write(f)
            End Using
        End Sub
    End Class

End Namespace

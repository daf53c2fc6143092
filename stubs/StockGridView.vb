' Stand-in for TorneRel.Libraries.StockGridView, the maker's grid that draws itself on a
' PictureBox, which can't be had. It keeps the cells (text, colours, alignment, format string,
' bold, underline) and the columns, paints them on the PictureBox, maps the mouse to cells and
' scrolls with the wheel. Sorting, resizing and swapping columns are kept as settings only.
'
' Rows are numbered from 1: row 1 is the header, AddItem appends rows below it. Columns are
' numbered 1 to Cols in the order AddColumn added them.

Namespace TorneRel.Libraries.StockGridView

    ''' <summary>
    ''' Keeps the grid as a list of rows of cells, with cells created on demand by GetCell the first
    ''' time a column of a row is touched, and paints them on the attached PictureBox's Paint event:
    ''' first the header, then rows from the first shown row (intTopRow) until one would start below
    ''' the box. The mouse wheel moves that first shown row by one, within 2 to Rows. HitTest maps
    ''' pixels back to a (column, row) pair using the same row height, hidden-column skipping and
    ''' first shown row as the painting, so OnMouseDown and the MouseOver and MouseLeave events
    ''' match what is drawn. FlashActive marks cells to paint in FlashColor until the 300 ms timer
    ''' clears them all. Cell setters do not repaint; only the wheel, SetDefaultScrollBar and
    ''' flashing invalidate the PictureBox.
    ''' </summary>
    Public Module modStockControl
        ''' <summary>
        ''' Grid columns of the portfolio: MatchValue is the price, Volume the quantity and
        ''' SellValue the sell change.
        ''' </summary>
        Public Enum eColumn
            Symbol = 1
            MatchValue = 2
            Volume = 3
            SellPrice = 6
            SellValue = 7
            Lower = 10
            Upper = 11
        End Enum
    End Module

    Public Class clsColumn
        Public Property Name As String
        Public Property Width As Integer
        Public Property Visible As Boolean = True
        Public Property CanSort As Boolean = True
    End Class

    Public Class StockGridList

        Public Enum TextAlign
            MiddleCenter
            LeftMiddle
            RightMiddle
            Left
            Right
        End Enum

        Private Class Cell
            Public Text As String = ""
            Public ForeColor As Color = Color.Empty
            Public BackColor As Color = Color.Empty
            Public Align As TextAlign = TextAlign.LeftMiddle
            Public FormatString As String = ""
            Public Bold As Boolean
            Public Underline As Boolean
        End Class

        Public Event MouseOver(ByVal Row As Long, ByVal Col As Long, ByVal x As Single, ByVal y As Single)
        Public Event MouseLeave(ByVal Row As Long, ByVal Col As Long)

        Private ReadOnly oRows As New List(Of List(Of Cell))
        Private ReadOnly oColumns As New List(Of clsColumn)
        Private ReadOnly oEditColumns As New Dictionary(Of String, String)
        Private WithEvents oPictureBox As PictureBox
        Private WithEvents oFlashTimer As New Timer With {.Interval = 300}
        Private ReadOnly oFlashing As New List(Of Point)
        Private intTopRow As Integer = 2
        Private intOverRow As Integer
        Private intOverCol As Integer

        Public Property BackColor As Color = Color.Empty
        Public Property FontName As String = "Tahoma"
        Public Property FontSize As Single = 8.25!
        Public Property FlashColor As Color = Color.Yellow
        Public Property Border As Boolean
        Public Property BorderColor As Color = Color.Gray
        Public Property ColumnBorderColor As Color = Color.Gray
        Public Property ColumnBorder3D As Border3DStyle = Border3DStyle.RaisedOuter
        Public Property ColumnHeaderVisible As Boolean = True
        Public Property PolygonColor As Color
        Public Property SortColor As Color
        Public Property CurrentColumnSort As clsColumn
        Public Property CanSortByColumn As Boolean
        Public Property CanResizeColumn As Boolean
        Public Property CanSwapColumn As Boolean
        Public Property CanSelectionRow As Boolean
        Public Property AutoScrollBar As Boolean
        Public Property StepFirstRow As Integer = 2
        Public Property StepFirstCol As Integer = 1
        Public Property RowSel As Integer
        Public Property ColSel As Integer

        Public Sub New()
            oRows.Add(New List(Of Cell))
        End Sub

        ''' <summary>
        ''' The grid paints itself on this PictureBox and follows its mouse.
        ''' </summary>
        Public Property PictureBox As PictureBox
            Get
                Return oPictureBox
            End Get
            Set(ByVal value As PictureBox)
                oPictureBox = value
            End Set
        End Property

        Public ReadOnly Property Rows As Integer
            Get
                Return oRows.Count
            End Get
        End Property

        Public ReadOnly Property Cols As Integer
            Get
                Return oColumns.Count
            End Get
        End Property

        Public ReadOnly Property RowHeight As Integer
            Get
                Using oFont As Font = GetFont(False, False)
                    Return CInt(Math.Ceiling(oFont.GetHeight())) + 6
                End Using
            End Get
        End Property

        Public Sub AddColumn(ByVal Name As String, ByVal Width As Integer)
            oColumns.Add(New clsColumn With {.Name = Name, .Width = Width})
        End Sub

        Public Sub InitialEditColumn(ByVal Name As String, ByVal Width As String)
            oEditColumns(Name) = Width
        End Sub

        Public Function GetColumnByName(ByVal Name As String) As clsColumn
            Return oColumns.Find(Function(c) c.Name = Name)
        End Function

        Public Property ColumnWidth(ByVal Col As Integer) As Integer
            Get
                Return GetColumn(Col).Width
            End Get
            Set(ByVal value As Integer)
                GetColumn(Col).Width = value
            End Set
        End Property

        ''' <summary>
        ''' Appends a row; Text fills its cells from column 1, separated by tabs.
        ''' </summary>
        Public Sub AddItem(ByVal Text As String)
            oRows.Add(New List(Of Cell))
            Dim arrText() As String = Text.Split(ControlChars.Tab)
            For c As Integer = 1 To Math.Min(arrText.Length, Cols)
                GetCell(Rows, c).Text = arrText(c - 1)
            Next
        End Sub

        ''' <summary>
        ''' Keeps only the header row.
        ''' </summary>
        Public Sub RemoveAllItem()
            oRows.RemoveRange(1, oRows.Count - 1)
            intTopRow = 2
        End Sub

        Public Property TextMatrix(ByVal Row As Integer, ByVal Col As Integer) As String
            Get
                Return GetCell(Row, Col).Text
            End Get
            Set(ByVal value As String)
                GetCell(Row, Col).Text = If(value, "")
            End Set
        End Property

        Public Property ForeColorMatrix(ByVal Row As Integer, ByVal Col As Integer) As Color
            Get
                Return GetCell(Row, Col).ForeColor
            End Get
            Set(ByVal value As Color)
                GetCell(Row, Col).ForeColor = value
            End Set
        End Property

        Public Property BackColorMatrix(ByVal Row As Integer, ByVal Col As Integer) As Color
            Get
                Return GetCell(Row, Col).BackColor
            End Get
            Set(ByVal value As Color)
                GetCell(Row, Col).BackColor = value
            End Set
        End Property

        Public Property TextAlignMatrix(ByVal Row As Integer, ByVal Col As Integer) As TextAlign
            Get
                Return GetCell(Row, Col).Align
            End Get
            Set(ByVal value As TextAlign)
                GetCell(Row, Col).Align = value
            End Set
        End Property

        Public Property FormatStringMatrix(ByVal Row As Integer, ByVal Col As Integer) As String
            Get
                Return GetCell(Row, Col).FormatString
            End Get
            Set(ByVal value As String)
                GetCell(Row, Col).FormatString = If(value, "")
            End Set
        End Property

        Public Property FontBoldMatrix(ByVal Row As Integer, ByVal Col As Integer) As Boolean
            Get
                Return GetCell(Row, Col).Bold
            End Get
            Set(ByVal value As Boolean)
                GetCell(Row, Col).Bold = value
            End Set
        End Property

        Public Property TextUnderlineMatrix(ByVal Row As Integer, ByVal Col As Integer) As Boolean
            Get
                Return GetCell(Row, Col).Underline
            End Get
            Set(ByVal value As Boolean)
                GetCell(Row, Col).Underline = value
            End Set
        End Property

        ''' <summary>
        ''' Hidden columns take no room.
        ''' </summary>
        Public Function GetCellLeft(ByVal Row As Integer, ByVal Col As Integer) As Integer
            Dim intLeft As Integer = 0
            For c As Integer = 1 To Col - 1
                If GetColumn(c).Visible Then intLeft += GetColumn(c).Width
            Next
            Return intLeft
        End Function

        ''' <summary>
        ''' The header stays on top; data rows start below it from the first shown row.
        ''' </summary>
        Public Function GetCellTop(ByVal Row As Integer, ByVal Col As Integer) As Integer
            If Row <= 1 Then Return 0
            Return (Row - intTopRow + 1) * RowHeight
        End Function

        ''' <summary>
        ''' True when (x, y) falls on a cell, which then becomes RowSel and ColSel.
        ''' </summary>
        Public Function OnMouseDown(ByVal x As Integer, ByVal y As Integer) As Boolean
            Dim pt As Point = HitTest(x, y)
            If pt.IsEmpty Then Return False
            RowSel = pt.Y
            ColSel = pt.X
            Return True
        End Function

        Public Sub OnMouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
            intTopRow = Math.Max(2, Math.Min(Rows, intTopRow - Math.Sign(e.Delta)))
            Repaint()
        End Sub

        ''' <summary>
        ''' Scrolls back to the first data row.
        ''' </summary>
        Public Sub SetDefaultScrollBar()
            intTopRow = 2
            Repaint()
        End Sub

        ''' <summary>
        ''' Shows FlashColor on the cell briefly.
        ''' </summary>
        Public Sub FlashActive(ByVal Row As Integer, ByVal Col As Integer)
            oFlashing.Add(New Point(Col, Row))
            Repaint()
            oFlashTimer.Stop()
            oFlashTimer.Start()
        End Sub

        Private Function IsFlashing(ByVal Row As Integer, ByVal Col As Integer) As Boolean
            Return oFlashing.Contains(New Point(Col, Row))
        End Function

        Private Sub oFlashTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles oFlashTimer.Tick
            oFlashTimer.Stop()
            oFlashing.Clear()
            Repaint()
        End Sub

        Public Sub DrawCell(ByVal Row As Integer, ByVal Col As Integer, ByVal g As Graphics)
            If g Is Nothing OrElse Not GetColumn(Col).Visible Then Exit Sub
            If Row > 1 AndAlso Row < intTopRow Then Exit Sub
            Dim oCell As Cell = GetCell(Row, Col)
            Dim rect As New Rectangle(GetCellLeft(Row, Col), GetCellTop(Row, Col), GetColumn(Col).Width, RowHeight)

            Dim oBack As Color = If(IsFlashing(Row, Col), FlashColor, If(oCell.BackColor.IsEmpty, BackColor, oCell.BackColor))
            If Not oBack.IsEmpty Then
                Using oBrush As New SolidBrush(oBack)
                    g.FillRectangle(oBrush, rect)
                End Using
            End If
            If Row = 1 AndAlso ColumnHeaderVisible Then
                ControlPaint.DrawBorder3D(g, rect, ColumnBorder3D)
            ElseIf Border Then
                Using oPen As New Pen(ColumnBorderColor)
                    g.DrawRectangle(oPen, rect.X, rect.Y, rect.Width - 1, rect.Height - 1)
                End Using
            End If

            Dim strText As String = oCell.Text
            If oCell.FormatString <> "" AndAlso IsNumeric(strText) Then strText = CDbl(strText).ToString(oCell.FormatString)
            Dim oFore As Color = If(oCell.ForeColor.IsEmpty, SystemColors.WindowText, oCell.ForeColor)
            Using oFont As Font = GetFont(oCell.Bold, oCell.Underline), oBrush As New SolidBrush(oFore), oFormat As New StringFormat
                oFormat.LineAlignment = StringAlignment.Center
                Select Case oCell.Align
                    Case TextAlign.MiddleCenter
                        oFormat.Alignment = StringAlignment.Center
                    Case TextAlign.RightMiddle, TextAlign.Right
                        oFormat.Alignment = StringAlignment.Far
                    Case Else
                        oFormat.Alignment = StringAlignment.Near
                End Select
                g.DrawString(strText, oFont, oBrush, rect, oFormat)
            End Using
        End Sub

        Private Sub oPictureBox_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles oPictureBox.Paint
            If ColumnHeaderVisible Then DrawRow(1, e.Graphics)
            Dim r As Integer = intTopRow
            While r <= Rows AndAlso GetCellTop(r, 1) < oPictureBox.Height
                DrawRow(r, e.Graphics)
                r += 1
            End While
            If Border Then
                Using oPen As New Pen(BorderColor)
                    e.Graphics.DrawRectangle(oPen, 0, 0, oPictureBox.Width - 1, oPictureBox.Height - 1)
                End Using
            End If
        End Sub

        Private Sub DrawRow(ByVal Row As Integer, ByVal g As Graphics)
            For c As Integer = 1 To Cols
                DrawCell(Row, c, g)
            Next
        End Sub

        ''' <summary>
        ''' MouseLeave for the cell the pointer left, then MouseOver for the one it entered.
        ''' </summary>
        Private Sub oPictureBox_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles oPictureBox.MouseMove
            Dim pt As Point = HitTest(e.X, e.Y)
            If pt.Y = intOverRow AndAlso pt.X = intOverCol Then Exit Sub
            LeaveCell()
            If pt.IsEmpty Then Exit Sub
            intOverRow = pt.Y
            intOverCol = pt.X
            RaiseEvent MouseOver(pt.Y, pt.X, e.X, e.Y)
        End Sub

        Private Sub oPictureBox_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles oPictureBox.MouseLeave
            LeaveCell()
        End Sub

        Private Sub LeaveCell()
            If intOverRow = 0 Then Exit Sub
            Dim intRow As Integer = intOverRow, intCol As Integer = intOverCol
            intOverRow = 0
            intOverCol = 0
            RaiseEvent MouseLeave(intRow, intCol)
        End Sub

        ''' <summary>
        ''' The cell under (x, y) as (column, row), or an empty point off the cells.
        ''' </summary>
        Private Function HitTest(ByVal x As Integer, ByVal y As Integer) As Point
            Dim intRow As Integer
            If y < 0 OrElse x < 0 Then Return Point.Empty
            If y < RowHeight Then
                intRow = 1
            Else
                intRow = intTopRow + y \ RowHeight - 1
            End If
            If intRow > Rows Then Return Point.Empty
            Dim intLeft As Integer = 0
            For c As Integer = 1 To Cols
                If oColumns(c - 1).Visible Then
                    If x < intLeft + oColumns(c - 1).Width Then Return New Point(c, intRow)
                    intLeft += oColumns(c - 1).Width
                End If
            Next
            Return Point.Empty
        End Function

        Private Sub Repaint()
            If oPictureBox IsNot Nothing Then oPictureBox.Invalidate()
        End Sub

        Private Function GetFont(ByVal Bold As Boolean, ByVal Underline As Boolean) As Font
            Dim eStyle As FontStyle = FontStyle.Regular
            If Bold Then eStyle = eStyle Or FontStyle.Bold
            If Underline Then eStyle = eStyle Or FontStyle.Underline
            Return New Font(FontName, If(FontSize > 0, FontSize, 8.25!), eStyle)
        End Function

        Private Function GetColumn(ByVal Col As Integer) As clsColumn
            If Col < 1 OrElse Col > Cols Then Throw New ArgumentOutOfRangeException("Col", Col, "No such column.")
            Return oColumns(Col - 1)
        End Function

        Private Function GetCell(ByVal Row As Integer, ByVal Col As Integer) As Cell
            If Row < 1 OrElse Row > Rows Then Throw New ArgumentOutOfRangeException("Row", Row, "No such row.")
            GetColumn(Col)
            Dim oRow As List(Of Cell) = oRows(Row - 1)
            While oRow.Count < Col
                oRow.Add(New Cell)
            End While
            Return oRow(Col - 1)
        End Function
    End Class
End Namespace

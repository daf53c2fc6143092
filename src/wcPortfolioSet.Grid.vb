' Lays out and refreshes a portfolio grid that oGridlist draws onto PictureBox1. DrawHeadTable
' adds the columns and fills header row 1, then SetFormatHeadTable styles that row. AddRows
' appends data rows starting at grid row 2, which is why a list index is always the grid row minus
' 2. SetColumnType switches between the Last and SellPrice views and rewrites each symbol's price,
' change and profit/loss cells and the toolbar totals from oListOfSymbols. GetDC must run before
' SetMinColumnWidth, because gDC is used there to measure text. Most methods report exceptions
' through SendErrorMsg instead of throwing them.
Imports TorneRel.Libraries.StockGridView

Partial Public Class wcPortfolioSet
    Inherits UserControl

    ''' <summary>
    ''' Shows the columns for the current eColumnType. When bLoaded is set, it also rewrites the
    ''' PortChg, PL and PerPL cells of every row and the two P/L totals for that view. Before
    ''' loading, only the column visibility changes.
    ''' </summary>
    Private Sub SetColumnType()
        Try
            Dim oColor As Color

            ' byLine is a Byte, so CByte of a row number above 255 throws OverflowException. That
            ' exception is caught below and reported through SendErrorMsg.
            Dim byLine As Byte = 2
            Select Case eColumnType
                Case ColType.Last
                    Dim col As TorneRel.Libraries.StockGridView.clsColumn
                    Dim colSell As TorneRel.Libraries.StockGridView.clsColumn
                    Dim dblPL As Double
                    Dim dblPerPL As Double
                    '-------Last-----------
                    col = oGridlist.GetColumnByName("Last")
                    If col IsNot Nothing Then
                        col.Visible = True
                    End If
                    colSell = oGridlist.GetColumnByName("SellPrice")
                    If colSell IsNot Nothing Then
                        colSell.Visible = False
                    End If


                    If bLoaded Then
                        For Each oSymbol As clsSymbol In oListOfSymbols.Symbols

                            ' Rows with an empty symbol are skipped, which leaves their cells
                            ' untouched.
                            If oSymbol.Symbol <> "" Then
                                byLine = CByte(oSymbol.Row)

                                ' The four value cells are blanked before they are rewritten, so a
                                ' value left from the Sell view does not remain if a later
                                ' assignment fails.
                                oGridlist.TextMatrix(byLine, idx.Last) = ""
                                oGridlist.TextMatrix(byLine, idx.PortChg) = ""
                                oGridlist.TextMatrix(byLine, idx.PL) = ""
                                oGridlist.TextMatrix(byLine, idx.PerPL) = ""

                                ' The colour is chosen in a fixed order. No-change is used when
                                ' there is no last price, or when there is neither a previous
                                ' price nor an Ipo price to compare with. Next come ceiling and
                                ' floor, and only then the sign of Change. For example, Last 10.5
                                ' with Ceiling 10.5 gets the ceiling colour even though Change is
                                ' positive.
                                If oSymbol.Last = 0 OrElse (oSymbol.Prev = 0 AndAlso oSymbol.Ipo = 0) Then
                                    oColor = oNoChgColor
                                Else
                                    If oSymbol.Ceiling = oSymbol.Last Then
                                        oColor = oCeilingColor
                                    ElseIf oSymbol.Floor = oSymbol.Last Then
                                        oColor = oFloorColor
                                    Else
                                        oColor = GetCompareColor(0, oSymbol.Change)
                                    End If
                                End If

                                ' The symbol text takes the same colour as its Last price.
                                oGridlist.ForeColorMatrix(byLine, idx.Symbol) = oColor
                                oGridlist.ForeColorMatrix(byLine, idx.Last) = oColor

                                oColor = GetCompareColor(0, oSymbol.PortChg)
                                oGridlist.ForeColorMatrix(byLine, idx.PortChg) = oColor
                                oGridlist.TextMatrix(byLine, idx.Last) = oSymbol.Last
                                oGridlist.TextMatrix(byLine, idx.PortChg) = oSymbol.PortChg

                                ' ProfitLoss is converted with CDbl, so a non-numeric value throws
                                ' and stops the loop partway through the rows.
                                oColor = GetCompareColor(0, CDbl(oSymbol.ProfitLoss))
                                oGridlist.ForeColorMatrix(byLine, idx.PL) = oColor

                                oGridlist.TextMatrix(byLine, idx.PL) = oSymbol.ProfitLoss
                                oColor = GetCompareColor(0, CDbl(oSymbol.ProfitLossPercent))
                                oGridlist.ForeColorMatrix(byLine, idx.PerPL) = oColor
                                ' Only the percentage is formatted here, to two decimals; for
                                ' example, 3.456 becomes "3.46".
                                oGridlist.TextMatrix(byLine, idx.PerPL) = Format(CDbl(oSymbol.ProfitLossPercent), "#,##0.00")

                            End If
                            byLine = CByte(byLine + 1)

                        Next

                        ' Each Cal method must run before its Total property is read, or the
                        ' property keeps the value from the previous calculation.
                        oListOfSymbols.CalToTalPLLast()
                        dblPL = CDbl(oListOfSymbols.TotalPLLast)

                        oListOfSymbols.CalToTalperPLLast()
                        dblPerPL = CDbl(oListOfSymbols.TotaPerPLLast)

                        tstxtTotalPL.Text = Format(dblPL, "#,##0.00")
                        tstxtTotalPPL.Text = Format(dblPerPL, "#,##0.00")
                    End If


                ' In the Sell view, the Last column is hidden and the PortChg, PL and PerPL cells
                ' show the sell-based values.
                Case ColType.Sell
                    Dim col As TorneRel.Libraries.StockGridView.clsColumn
                    Dim colSell As TorneRel.Libraries.StockGridView.clsColumn
                    Dim strSellPrice As String
                    Dim dblSellPL As Double
                    Dim dblSellPerPL As Double
                    Dim dblTotalPL As Double
                    Dim dblTotalPerPL As Double
                    '-------Last-----------
                    col = oGridlist.GetColumnByName("Last")
                    If col IsNot Nothing Then
                        col.Visible = False
                    End If
                    colSell = oGridlist.GetColumnByName("SellPrice")
                    If colSell IsNot Nothing Then
                        colSell.Visible = True
                    End If

                    If bLoaded Then
                        For Each oSymbol As clsSymbol In oListOfSymbols.Symbols

                            If oSymbol.Symbol <> "" Then
                                byLine = CByte(oSymbol.Row)
                                oGridlist.TextMatrix(byLine, idx.Last) = ""
                                oGridlist.TextMatrix(byLine, idx.PortChg) = ""
                                oGridlist.TextMatrix(byLine, idx.PL) = ""
                                oGridlist.TextMatrix(byLine, idx.PerPL) = ""
                                ' The PortChg column is reused to hold SellChg in this view.
                                oGridlist.ForeColorMatrix(byLine, idx.PortChg) = GetCompareColor(0, oSymbol.SellChg)
                                oGridlist.TextMatrix(byLine, idx.PortChg) = oSymbol.SellChg


                                strSellPrice = oSymbol.SellPrice
                                ' The sell price is always drawn in the normal colour and is never
                                ' compared against anything.
                                oGridlist.ForeColorMatrix(byLine, idx.SellPrice) = oNormalColor
                                If CDbl(strSellPrice) <> 0 Then
                                    oGridlist.TextMatrix(byLine, idx.SellPrice) = strSellPrice
                                Else
                                    oGridlist.TextMatrix(byLine, idx.SellPrice) = oSymbol.SellPrice
                                End If

                                dblSellPL = CDbl(oSymbol.SellPL)
                                dblSellPerPL = CDbl(oSymbol.SellPerPL)

                                oColor = GetCompareColor(0, dblSellPL)

                                ' oSymbol.Row is the same row that byLine was set to above.
                                oGridlist.ForeColorMatrix(oSymbol.Row, idx.PL) = oColor
                                oGridlist.TextMatrix(oSymbol.Row, idx.PL) = dblSellPL
                                oColor = GetCompareColor(0, dblSellPerPL)
                                oGridlist.ForeColorMatrix(oSymbol.Row, idx.PerPL) = oColor
                                oGridlist.TextMatrix(oSymbol.Row, idx.PerPL) = Format(dblSellPerPL, "#,##0.00")
                            End If

                            byLine = CByte(byLine + 1)
                        Next

                        ' The sell totals are recalculated after all rows are written, and they
                        ' replace the Last-view totals in the same toolbar boxes.
                        oListOfSymbols.CalToTalPLSell()
                        dblTotalPL = CDbl(oListOfSymbols.TotalPLSell)
                        tstxtTotalPL.Text = Format(dblTotalPL, "#,##0.00")
                        oListOfSymbols.CalToTalperPLSell()
                        dblTotalPerPL = CDbl(oListOfSymbols.TotalPerPLSell)
                        tstxtTotalPPL.Text = Format(dblTotalPerPL, "#,##0.00")
                    End If

            End Select

            ' Repainting the PictureBox makes the new cell values and colours appear.
            If bLoaded Then
                PictureBox1.Refresh()
            End If

        Catch ex As Exception
            ' Errors are not rethrown; the host receives the method name and the message.
            RaiseEvent SendErrorMsg("Sub SetColumnType ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' When bAutoComplete is True, the symbol editor is an editable drop-down that suggests
    ''' matches. Otherwise it becomes a simple box with autocomplete turned off.
    ''' </summary>
    Private Sub initialAutoComplete()
        Try
            If bAutoComplete = True Then

                ComboBox_AutoComplete.DropDownStyle = ComboBoxStyle.DropDown
                ComboBox_AutoComplete.AutoCompleteMode = AutoCompleteMode.Suggest
            Else
                ComboBox_AutoComplete.DropDownStyle = ComboBoxStyle.Simple
                ComboBox_AutoComplete.AutoCompleteMode = AutoCompleteMode.None
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub initialAutoComplete ", ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Measures the 12 entries of arrTextCol (indices 0 to 11) in the current font and stores each
    ''' rounded width as that column's minimum. For example, 57.6 px is stored as 58. Math.Round
    ''' rounds halves to even, so 56.5 becomes 56.
    ''' </summary>
    Private Sub SetMinColumnWidth()
        Try
            Dim sizeTxt As SizeF
            ' The font is built from strFontName and intFontSize, so this must run after those are
            ' set.
            Dim oFont As New Font(strFontName, intFontSize)

            For i As Integer = 0 To 11
                sizeTxt = gDC.MeasureString(arrTextCol(i), oFont)
                arrMinWidthColumn(i) = Math.Round(sizeTxt.Width)
            Next
            oFont.Dispose()
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetMinColumnWidth ", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' A single Font instance is shared by every editor box. The grid itself receives only the
    ''' size.
    ''' </summary>
    Private Sub SetFontSize()
        Try
            Dim oFont1 As New Font(strFontName, intFontSize)
            oGridlist.FontSize = intFontSize
            ComboBox_AutoComplete.Font = oFont1
            tbPrice.Font = oFont1
            tbQty.Font = oFont1
            tbSellPrice.Font = oFont1
            tbSellQty.Font = oFont1
            tbLower.Font = oFont1
            tbUpper.Font = oFont1
            PerProfitLossTextBox.Font = oFont1
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetFontSize ", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Empties the symbol in grid row intCurRow. It replaces the list entry with a new clsSymbol,
    ''' removes the symbol's two price alerts and blanks the row's cells. It then recomputes the
    ''' totals and notifies the host. StartGetWs and LoadComplete bracket the whole operation.
    ''' </summary>
    Private Sub ClearDataInRow()
        Try
            RaiseEvent StartGetWs("", "SET")
            Dim intIndex As Double
            Dim oSymbol As clsSymbol
            Dim strSymbol As Object

            ' Data rows begin at grid row 2, so grid row 5 maps to list index 3.
            intIndex = intCurRow - 2
            oSymbol = New clsSymbol
            ' The new blank symbol keeps the row number, so later loops still place it on the same
            ' grid row.
            oSymbol.Row = intCurRow
            ' The old symbol name is captured before the entry is replaced, because the alert
            ' removal below needs it.
            strSymbol = oListOfSymbols.Symbols(CInt(intIndex)).Symbol
            oListOfSymbols.Symbols(CInt(intIndex)) = oSymbol

            ' Alerts are removed only when the grid row actually shows a symbol. Both the upper
            ' (">=") and lower ("<=") alerts tagged "Port: " are removed.
            If oGridlist.TextMatrix(intCurRow, idx.Symbol) <> "" Then
                RaiseEvent RemoveAlert(strSymbol, CStr(oSymbol.Price), ">=", "", "Port: ")
                RaiseEvent RemoveAlert(strSymbol, CStr(oSymbol.Price), "<=", "", "Port: ")
                For y As Double = 1 To oGridlist.Cols
                    ' Only non-empty cells go through RefreshTextMatrix, which avoids redrawing
                    ' cells that are already blank.
                    If oGridlist.TextMatrix(intCurRow, y) <> "" Then
                        RefreshTextMatrix(CByte(intCurRow), CByte(y), "")
                    End If
                Next

            End If

            Dim dblTotalCost As Double
            Dim dblTotalPL As Double
            Dim dblTotalPerPL As Double
            Dim dblTotalPLSell As Double
            Dim dblTotalPerPLSell As Double

            ' Every total is recalculated because the row's cost and P/L no longer count. Only the
            ' pair that matches the current view is displayed below.
            oListOfSymbols.CalTotalCost()
            dblTotalCost = CDbl(oListOfSymbols.TotalCost)

            oListOfSymbols.CalToTalPLLast()
            dblTotalPL = CDbl(oListOfSymbols.TotalPLLast)
            oListOfSymbols.CalToTalperPLLast()
            dblTotalPerPL = CDbl(oListOfSymbols.TotaPerPLLast)

            oListOfSymbols.CalToTalPLSell()
            dblTotalPLSell = CDbl(oListOfSymbols.TotalPLSell)
            oListOfSymbols.CalToTalperPLSell()
            dblTotalPerPLSell = CDbl(oListOfSymbols.TotalPerPLSell)



            tstxtTotalCost.Text = Format(dblTotalCost, "#,##0.00")

            ' The host is told that list index intCurRow - 2 is now empty, through blank field
            ' values plus the current Vat and CostMargin.
            RaiseEvent ItemChange(0, intCurRow - 2, "", "", "", "", "", "", "", Vat, CostMargin)

            Select Case eColumnType
                Case ColType.Last
                    tstxtTotalPL.Text = Format(dblTotalPL, "#,##0.00")
                    tstxtTotalPPL.Text = Format(dblTotalPerPL, "#,##0.00")
                Case ColType.Sell
                    tstxtTotalPL.Text = Format(dblTotalPLSell, "#,##0.00")
                    tstxtTotalPPL.Text = Format(dblTotalPerPLSell, "#,##0.00")
            End Select
            FlagMouseWheel = False
            RaiseEvent LoadComplete("", "SET")
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub ClearDataInRow ", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Applies strFontName to the grid and builds one Font from the name and the current size,
    ''' which it shares among all editor boxes.
    ''' </summary>
    Private Sub SetFontName()
        Try
            Dim oFont As New Font(strFontName, intFontSize)
            oGridlist.FontName = strFontName
            ComboBox_AutoComplete.Font = oFont
            tbPrice.Font = oFont
            tbQty.Font = oFont
            tbSellPrice.Font = oFont
            tbSellQty.Font = oFont
            tbLower.Font = oFont
            tbUpper.Font = oFont
            PerProfitLossTextBox.Font = oFont
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetFontName ", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The whole grid and PictureBox take oBgColor. Per cell, only the Last column of data rows 2
    ''' through Rows - 1 is recoloured.
    ''' </summary>
    Private Sub SetBgColor()
        Try
            oGridlist.BackColor = oBgColor
            PictureBox1.BackColor = oBgColor
            ' The Byte loop variable limits this to grids of at most 255 rows; a larger value
            ' throws OverflowException, which is reported below.
            For i As Byte = 2 To oGridlist.Rows - 1
                oGridlist.BackColorMatrix(i, idx.Last) = oBgColor
            Next
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetBgColor ", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Keeps a Graphics object for the PictureBox in gDC, which SetMinColumnWidth uses to measure
    ''' text.
    ''' </summary>
    Private Sub GetDC()
        Try
            gDC = Graphics.FromHwnd(PictureBox1.Handle)

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub GetDC ", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Configures the grid to draw on PictureBox1 and adds columns 1 through 11 from arrColName and
    ''' arrColWidth. It then writes the header names into row 1.
    ''' </summary>
    Private Sub DrawHeadTable()
        Try
            With oGridlist
                .PictureBox = PictureBox1
                .CanSelectionRow = False

                .AutoScrollBar = True
                .StepFirstRow = 2
                .StepFirstCol = 1
                .PolygonColor = oFontHeaderColor

                .ColumnBorder3D = Border3DStyle.RaisedOuter

                .CanSwapColumn = False
                .CanResizeColumn = True

                .CanSortByColumn = True
                .ColumnHeaderVisible = True

                .SortColor = oSortHeaderBgColor
                ' Each width is a percentage of the PictureBox width. For example, 12 percent of
                ' 800 px gives 96 px. Columns take their positions from the order they are added,
                ' so they are added in index order.
                .AddColumn(arrColName(1), CInt(Math.Round((arrColWidth(1) * PictureBox1.Width / 100))))
                ' InitialEditColumn receives the same pixel width as AddColumn, but as a string.
                .InitialEditColumn(arrColName(1), CStr(Math.Round((arrColWidth(1) * PictureBox1.Width / 100))))
                .AddColumn(arrColName(2), CInt(Math.Round((arrColWidth(2) * PictureBox1.Width / 100))))
                .InitialEditColumn(arrColName(2), CStr(Math.Round((arrColWidth(2) * PictureBox1.Width / 100))))
                .AddColumn(arrColName(3), CInt(Math.Round((arrColWidth(3) * PictureBox1.Width / 100))))
                .InitialEditColumn(arrColName(3), CStr(Math.Round((arrColWidth(3) * PictureBox1.Width / 100))))
                .AddColumn(arrColName(4), CInt(Math.Round((arrColWidth(4) * PictureBox1.Width / 100))))
                .InitialEditColumn(arrColName(4), CStr(Math.Round((arrColWidth(4) * PictureBox1.Width / 100))))
                .AddColumn(arrColName(5), CInt(Math.Round((arrColWidth(5) * PictureBox1.Width / 100))))
                .InitialEditColumn(arrColName(5), CStr(Math.Round((arrColWidth(5) * PictureBox1.Width / 100))))
                .AddColumn(arrColName(6), CInt(Math.Round((arrColWidth(6) * PictureBox1.Width / 100))))
                .InitialEditColumn(arrColName(6), CStr(Math.Round((arrColWidth(6) * PictureBox1.Width / 100))))
                .AddColumn(arrColName(7), CInt(Math.Round((arrColWidth(7) * PictureBox1.Width / 100))))
                .InitialEditColumn(arrColName(7), CStr(Math.Round((arrColWidth(7) * PictureBox1.Width / 100))))
                .AddColumn(arrColName(8), CInt(Math.Round((arrColWidth(8) * PictureBox1.Width / 100))))
                .InitialEditColumn(arrColName(8), CStr(Math.Round((arrColWidth(8) * PictureBox1.Width / 100))))
                .AddColumn(arrColName(9), CInt(Math.Round((arrColWidth(9) * PictureBox1.Width / 100))))
                .InitialEditColumn(arrColName(9), CStr(Math.Round((arrColWidth(9) * PictureBox1.Width / 100))))
                .AddColumn(arrColName(10), CInt(Math.Round((arrColWidth(10) * PictureBox1.Width / 100))))
                .InitialEditColumn(arrColName(10), CStr(Math.Round((arrColWidth(10) * PictureBox1.Width / 100))))

                .AddColumn(arrColName(11), CInt(Math.Round((arrColWidth(11) * PictureBox1.Width / 100))))
                .InitialEditColumn(arrColName(11), CStr(Math.Round((arrColWidth(11) * PictureBox1.Width / 100))))
                ' These calls do not check for Nothing, so a missing "Lower" or "Upper" column
                ' throws. That skips the header text, which the Finally block then styles anyway.
                .GetColumnByName("Lower").CanSort = False
                .GetColumnByName("Upper").CanSort = False

                ' Each header cell is set independently, so the order in which columns 6 and 7 are
                ' written makes no difference.
                .TextMatrix(1, 1) = arrColName(1)
                .TextMatrix(1, 2) = arrColName(2)
                .TextMatrix(1, 3) = arrColName(3)
                .TextMatrix(1, 4) = arrColName(4)
                .TextMatrix(1, 5) = arrColName(5)
                .TextMatrix(1, 7) = arrColName(7)
                .TextMatrix(1, 6) = arrColName(6)

                .TextMatrix(1, 8) = arrColName(8)
                .TextMatrix(1, 9) = arrColName(9)
                .TextMatrix(1, 10) = arrColName(10)
                .TextMatrix(1, 11) = arrColName(11)

            End With

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub DrawHeadTable ", ex.Message)

        Finally
            ' The header row is styled even when column setup fails partway through.
            SetFormatHeadTable()
        End Try

    End Sub
    ''' <summary>
    ''' Centres, colours and bolds every header cell in row 1, from column 1 through Cols. It has no
    ''' handler of its own, so an exception here escapes from DrawHeadTable's Finally block.
    ''' </summary>
    Private Sub SetFormatHeadTable()
        With oGridlist
            For i As Integer = 1 To .Cols
                .TextAlignMatrix(1, i) = StockGridList.TextAlign.MiddleCenter
                .BackColorMatrix(1, i) = oHeaderBgColor
                .ForeColorMatrix(1, i) = oFontHeaderColor
                .FontBoldMatrix(1, i) = True
            Next
        End With
    End Sub
    ''' <summary>
    ''' Uses oGridColor for both the outer border and the lines between columns.
    ''' </summary>
    Private Sub SetGridColor()
        With oGridlist
            .Border = True
            .BorderColor = oGridColor
            .ColumnBorderColor = oGridColor

        End With
    End Sub
    ''' <summary>
    ''' Appends m_Rows data rows. Because row 1 is the header, the first appended row is grid row 2
    ''' (dblIndex 1 plus 1).
    ''' </summary>
    Private Sub AddRows()
        Try
            Dim intRow As Integer
            Dim dblIndex As Double

            For dblIndex = 1 To m_Rows
                With oGridlist
                    .AddItem("")
                    intRow = CInt(dblIndex + 1)
                    ' The symbol column is left-aligned text; every numeric column is
                    ' right-aligned.
                    .TextAlignMatrix(intRow, 1) = StockGridList.TextAlign.LeftMiddle
                    .TextAlignMatrix(intRow, 2) = StockGridList.TextAlign.RightMiddle
                    .TextAlignMatrix(intRow, 3) = StockGridList.TextAlign.RightMiddle
                    .TextAlignMatrix(intRow, 4) = StockGridList.TextAlign.RightMiddle
                    .TextAlignMatrix(intRow, 5) = StockGridList.TextAlign.RightMiddle
                    .TextAlignMatrix(intRow, 6) = StockGridList.TextAlign.RightMiddle
                    .TextAlignMatrix(intRow, 7) = StockGridList.TextAlign.RightMiddle
                    .TextAlignMatrix(intRow, 8) = StockGridList.TextAlign.RightMiddle
                    .TextAlignMatrix(intRow, 9) = StockGridList.TextAlign.RightMiddle
                    .TextAlignMatrix(intRow, 10) = StockGridList.TextAlign.RightMiddle
                    .TextAlignMatrix(intRow, 11) = StockGridList.TextAlign.RightMiddle

                    .FormatStringMatrix(intRow, 1) = ""
                    .FormatStringMatrix(intRow, 2) = "#,##0.00"
                    ' Column 3 shows whole numbers, so 1500 displays as "1,500". The other numeric
                    ' columns show two decimals.
                    .FormatStringMatrix(intRow, 3) = "#,##0"
                    .FormatStringMatrix(intRow, 4) = "#,##0.00"
                    .FormatStringMatrix(intRow, 5) = "#,##0.00"
                    .FormatStringMatrix(intRow, 7) = "#,##0.00"
                    .FormatStringMatrix(intRow, 6) = "#,##0.00"
                    .FormatStringMatrix(intRow, 8) = "#,##0.00"
                    .FormatStringMatrix(intRow, 9) = "#,##0.00"
                    .FormatStringMatrix(intRow, 10) = "#,##0.00"
                    .FormatStringMatrix(intRow, 11) = "#,##0.00"

                    ' The toolbar boxes are reset on every iteration, which gives the same result
                    ' as setting them once. Vat shows two decimals and CostMargin four; for
                    ' example, 0.0015 shows as "0.0015".
                    VatToolStripTextBox.Text = Format(dblVat, "#,##0.00")
                    CostMarginToolStripTextBox.Text = Format(dblCM, "#,##0.0000")

                    tstxtTotalCost.Text = "0.00"
                    tstxtTotalPL.Text = "0.00"
                    tstxtTotalPPL.Text = "0.00"

                End With
            Next

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub AddRows ", ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Esc only hides the editing controls through VisibleControl.
    ''' </summary>
    Sub OnEsc()
        VisibleControl()
    End Sub
    ''' <summary>
    ''' Moves the symbol editor down one row, but only while FlagGetWs is set. From the header row,
    ''' or from a row at or beyond Rows, it wraps to row 2; for example, intCurRow 4 becomes 5, and
    ''' intCurRow equal to Rows becomes 2.
    ''' </summary>
    Sub OnSpacebar()
        Try

            If FlagGetWs = False Then Exit Sub
            VisibleControl()
            If intCurRow >= oGridlist.Rows OrElse intCurRow <= 1 Then
                intCurRow = 2
            Else
                intCurRow = intCurRow + 1
            End If
            Dim strSymbol As String
            strSymbol = ""
            strSymbol = oGridlist.TextMatrix(intCurRow, idx.Symbol)

            ' An empty cell leaves the editor blank; otherwise the symbol is shown in upper case.
            If strSymbol = "" Then
                ComboBox_AutoComplete.Text = ""
            Else
                ComboBox_AutoComplete.Text = strSymbol.ToUpper()
            End If

            Dim dblLeft As Double
            Dim dblTop As Double

            ' The combo box is placed over the symbol cell and sized to that cell, so it looks
            ' like in-place editing.
            dblLeft = oGridlist.GetCellLeft(intCurRow, idx.Symbol)
            dblTop = oGridlist.GetCellTop(intCurRow, idx.Symbol)

            ComboBox_AutoComplete.Left = CInt(dblLeft)
            ComboBox_AutoComplete.Top = CInt(dblTop)
            ComboBox_AutoComplete.Width = oGridlist.ColumnWidth(idx.Symbol)
            ComboBox_AutoComplete.Height = oGridlist.RowHeight
            ComboBox_AutoComplete.Visible = True
            ComboBox_AutoComplete.Focus()


        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub OnSpacebar ", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the up, down or no-change colour by comparing InputValue against CompareValue. If an
    ''' exception is caught, the function ends without a Return and so yields the default Color
    ''' value.
    ''' </summary>
    Private Function GetCompareColor(ByVal CompareValue As Double, ByVal InputValue As Double) As Color
        Try
            ' Both values are rounded to two decimals through Format before they are compared. So
            ' 0.004 becomes "0.00", which gives the no-change colour, while -0.006 becomes
            ' "-0.01", which gives the down colour.
            CompareValue = CDbl(Format(CompareValue, "#,##0.00"))
            InputValue = CDbl(Format(InputValue, "#,##0.00"))
            If InputValue > CompareValue Then
                Return oUpColor
            ElseIf InputValue < CompareValue Then
                Return oDownColor
            Else
                Return oNoChgColor
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Function GetCompareColor ", ex.Message)
        End Try


    End Function

End Class

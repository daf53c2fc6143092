' Keeps a portfolio grid in step with a saved portfolio string and with a live price feed.
' LoadControl builds the grid once. When a saved list exists, SetNewFormat rebuilds the symbol
' list, rows and rates from it, and RunSymbolList then fills each symbol's price, quantity and
' alert limits before sending a web service request. After that, DataIn handles each "LE" feed
' message: it updates the matching symbols, recomputes their figures with cost margin and VAT,
' repaints cells whose colour differs and refreshes the totals. FlagGetWs gates DataIn and
' RunSymbolList; SetNewFormat clears it while rebuilding and sets it again in its Finally, and
' RunSymbolList clears it after sending its request.
Imports TorneRel.Libraries.BroadcastMsg
Imports TorneRel.Libraries.StockGridView

Partial Public Class wcPortfolioSet
    Inherits UserControl

    ''' <summary>
    ''' Returns at once on empty text, and on any text that arrives while FlagGetWs is False, as it
    ''' is during a SetNewFormat rebuild. oMsg parses the text, and only messages of type "LE" go
    ''' further.
    ''' </summary>
    Public Sub DataIn(ByVal Text As String)
        Try
            If Text = "" Then Exit Sub
            If Not FlagGetWs Then Exit Sub
            oMsg.DataInMsg(Text)
            If oMsg.MsgType = "LE" Then
                Dim sSymbol As String
                Dim dblLast As Double
                Dim dblOldLast As Double
                Dim dblTotal As Double
                Dim dblRow As Double
                Dim i As Double
                Dim oSymbol As clsSymbol
                sSymbol = oMsg.GetValue(Message.SET_LE.SYMBOL)
                ' A symbol not held in the portfolio ends the call here, so feed traffic for other
                ' symbols costs only the parse and this lookup.
                If oListOfSymbols.CheckSymbolInList(sSymbol) = False Then Exit Sub

                dblLast = ChkVal(oMsg.GetValue(Message.SET_LE.LAST))
                ' Scans the first m_Rows entries and updates every entry whose symbol matches, so
                ' a symbol entered on two rows is updated on both.
                For i = 0 To m_Rows - 1
                    oSymbol = oListOfSymbols.Symbols(i)
                    If oSymbol.Symbol = sSymbol Then
                        With oSymbol
                            ' The previous last price is kept so the Last cell flashes only when
                            ' the price really moved.
                            dblOldLast = .Last
                            .Last = dblLast
                            .Change = ChkVal(oMsg.GetValue(Message.SET_LE.CHANGE))
                            ' Ceiling, IPO and floor are read by position from the end of the
                            ' message (third, seventh and second from last) rather than by named
                            ' field. With 20 fields, for example, the ceiling is field 17, the IPO
                            ' is field 13 and the floor is field 18.
                            .Ceiling = ChkVal(oMsg.GetValue(oMsg.GetFieldCount - 3))
                            .Ipo = ChkVal(oMsg.GetValue(oMsg.GetFieldCount - 7))
                            .Floor = ChkVal(oMsg.GetValue(oMsg.GetFieldCount - 2))
                            .Prev = ChkVal(oMsg.GetValue(Message.SET_LE.PRV))

                            dblRow = .Row
                            ' With no previous price but an IPO price, change is measured from the
                            ' IPO price: Last 12.5 and Ipo 10 give Change 2.5.
                            If .Prev = 0 AndAlso .Ipo <> 0 Then
                                .Change = .Last - .Ipo
                            End If
                        End With
                        oListOfSymbols.Symbols(i) = oSymbol
                        ' The three calculations take the cost margin and VAT and derive the
                        ' figures for the last and sell views. They run after Last, Change and
                        ' Prev are set, so they use the new values.
                        oListOfSymbols.Symbols(i).CalCulateLast(dblCM, dblVat)
                        oListOfSymbols.Symbols(i).CalCulateSell(dblCM, dblVat)
                        oListOfSymbols.Symbols(i).CalCulateNewPrice(dblCM, dblVat)
                        oListOfSymbols.Symbols(i) = oSymbol
                        With oSymbol
                            ' Flashing needs all three: a moved price, flashing switched on, and
                            ' the grid showing the Last view.
                            If dblOldLast <> .Last AndAlso bFlash = True AndAlso eColumnType = ColType.Last Then
                                oGridlist.FlashActive(dblRow, idx.Last)
                            End If
                            RefreshFontColor(dblRow, idx.Cost, oValueColor)
                            RefreshTextMatrix(dblRow, idx.Cost, CStr(.Cost))
                            Dim oColorTemp As Color
                            ' The no-change colour wins when Last is zero or there is no reference
                            ' price at all. Next come the ceiling and floor colours, and only then
                            ' the up or down colour from Change. Last 10, Ceiling 13, Floor 7 and
                            ' Change -0.5 give the compare colour for a fall.
                            If .Last = 0 OrElse (.Prev = 0 AndAlso .Ipo = 0) Then
                                oColorTemp = oNoChgColor
                            ElseIf .Last = .Ceiling Then
                                oColorTemp = oCeilingColor
                            ElseIf .Last = .Floor Then
                                oColorTemp = oFloorColor
                            Else
                                oColorTemp = GetCompareColor(0, .Change)
                            End If
                            ' eColumnType decides which figures fill the shared PortChg, PL and
                            ' PerPL columns: market-price figures in the Last view, sell-price
                            ' figures in the Sell view.
                            Select Case eColumnType
                                Case ColType.Last
                                    RefreshFontColor(dblRow, idx.Symbol, oColorTemp)
                                    RefreshFontColor(dblRow, idx.Last, oColorTemp)
                                    oColorTemp = GetCompareColor(0, .PortChg)
                                    RefreshFontColor(dblRow, idx.PortChg, oColorTemp)
                                    RefreshTextMatrix(dblRow, idx.Last, CStr(.Last))
                                    RefreshTextMatrix(dblRow, idx.PortChg, CStr(.PortChg))

                                    oColorTemp = GetCompareColor(0, CDbl(.ProfitLoss))
                                    RefreshFontColor(dblRow, idx.PL, oColorTemp)
                                    RefreshTextMatrix(dblRow, idx.PL, CStr(.ProfitLoss))

                                    oColorTemp = GetCompareColor(0, CDbl(.ProfitLossPercent))
                                    RefreshFontColor(dblRow, idx.PerPL, oColorTemp)
                                    RefreshTextMatrix(dblRow, idx.PerPL, Format(CDbl(.ProfitLossPercent), "#,##0.00"))

                                Case ColType.Sell
                                    RefreshFontColor(dblRow, idx.Symbol, oColorTemp)
                                    RefreshFontColor(dblRow, idx.SellPrice, oNormalColor)
                                    RefreshTextMatrix(dblRow, idx.SellPrice, CStr(.SellPrice))
                                    RefreshFontColor(dblRow, idx.PortChg, GetCompareColor(0, .SellChg))
                                    RefreshTextMatrix(dblRow, idx.PortChg, CStr(.SellChg))

                                    oColorTemp = GetCompareColor(0, CDbl(.SellPL))
                                    RefreshFontColor(dblRow, idx.PL, oColorTemp)
                                    RefreshTextMatrix(dblRow, idx.PL, CStr(.SellPL))
                                    oColorTemp = GetCompareColor(0, CDbl(.SellPerPL))
                                    RefreshFontColor(dblRow, idx.PerPL, oColorTemp)
                                    RefreshTextMatrix(dblRow, idx.PerPL, Format(CDbl(.SellPerPL), "#,##0.00"))
                            End Select
                        End With

                    End If
                Next
                ' Totals are computed once after the loop. Each Cal method has to run before its
                ' total property is read.
                Select Case eColumnType
                    Case ColType.Last
                        oListOfSymbols.CalToTalPLLast()
                        dblTotal = CDbl(oListOfSymbols.TotalPLLast)
                        tstxtTotalPL.Text = Format(dblTotal, "#,##0.00")
                        oListOfSymbols.CalToTalperPLLast()
                        dblTotal = CDbl(oListOfSymbols.TotaPerPLLast)
                        tstxtTotalPPL.Text = Format(dblTotal, "#,##0.00")
                        oListOfSymbols.CalTotalCost()
                        dblTotal = CDbl(oListOfSymbols.TotalCost)
                        tstxtTotalCost.Text = Format(dblTotal, "#,##0.00")
                    Case ColType.Sell
                        oListOfSymbols.CalToTalPLSell()
                        dblTotal = CDbl(oListOfSymbols.TotalPLSell)
                        tstxtTotalPL.Text = Format(dblTotal, "#,##0.00")
                        oListOfSymbols.CalToTalperPLSell()
                        dblTotal = CDbl(oListOfSymbols.TotalPerPLSell)
                        tstxtTotalPPL.Text = Format(dblTotal, "#,##0.00")
                        oListOfSymbols.CalTotalCost()
                        dblTotal = CDbl(oListOfSymbols.TotalCost)
                        tstxtTotalCost.Text = Format(dblTotal, "#,##0.00")
                End Select
            End If
        Catch ex As Exception
            ' Errors are reported through SendErrorMsg rather than thrown, so one bad message does
            ' not stop later ones.
            RaiseEvent SendErrorMsg("Sub DataIn ", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Expects txt as "&lt;symbols&gt;#&lt;records&gt;". Records are split on "|" and fields on ";"
    ''' in this order: row, symbol, price, quantity, sell price, sell quantity, lower alert, upper
    ''' alert. Records are matched to Symbols by index, and any missing record or field raises an
    ''' error that is reported through the Catch.
    ''' </summary>
    Private Sub RunSymbolList(ByVal txt As String)
        Try
            Dim arrFields() As String
            Dim arrParts() As String
            Dim arrRecords() As String
            Dim sSymbol As String
            Dim i As Byte
            Dim oSymbol As clsSymbol
            If FlagGetWs = False Then Exit Sub
            arrParts = Split(txt, "#")
            sSymbol = arrParts(0)
            arrRecords = Split(arrParts(1), "|")
            ' The counter is a Byte, so the loop only covers list sizes that fit in a byte; any
            ' other count makes CByte throw into the Catch.
            For i = 0 To CByte(oListOfSymbols.Symbols.Count() - 1)
                oSymbol = oListOfSymbols.Symbols(i)
                With oSymbol
                    arrFields = Split(arrRecords(i), ";")
                    .Row = arrFields(0)
                    .Symbol = arrFields(1)
                    .Price = ChkVal(arrFields(2))
                    .Qty = ChkVal(arrFields(3))
                    .SellPrice = ChkVal(arrFields(4))
                    .SellQty = ChkVal(arrFields(5))
                    .Lower = arrFields(6)
                    ' A non-empty limit raises AlertSetting. Its first argument is the row minus
                    ' 2, because symbol rows start at grid row 2, so row 2 becomes alert index 0.
                    ' Lower limits use "<=" and upper limits use ">=".
                    If arrFields(6) <> "" Then
                        RaiseEvent AlertSetting(CByte(.Row - 2), .Row, .Symbol, .Price, "<=", .Lower, "Port: ")
                    End If
                    .Upper = arrFields(7)
                    If arrFields(7) <> "" Then
                        RaiseEvent AlertSetting(CByte(.Row - 2), .Row, .Symbol, .Price, ">=", .Upper, "Port: ")
                    End If
                End With
                oListOfSymbols.Symbols(i) = oSymbol
            Next
            ' Request "034" goes out asynchronously with the auth key and the symbol part of txt.
            ' FlagGetWs is then cleared and StartGetWs is raised with "SET".
            load_ws.ReturnValueAsync(m_KeyAuth, "034", sSymbol)
            FlagGetWs = False
            RaiseEvent StartGetWs("", "SET")
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub RunSymbolList ", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Hides every in-place editor and the autocomplete box, so none is left over the grid after
    ''' loading.
    ''' </summary>
    Private Sub VisibleControl()
        Try
            ComboBox_AutoComplete.Visible = False
            tbLower.Visible = False
            tbUpper.Visible = False
            tbPrice.Visible = False
            tbSellPrice.Visible = False
            tbQty.Visible = False
            tbSellQty.Visible = False
            PerProfitLossTextBox.Visible = False
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub VisibleControl ", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when strSymbolList lacks either "#" or "|", meaning it is not in
    ''' saved-portfolio form. "PTT" gives True, while "A;B#r1|r2#7;0.15" gives False.
    ''' </summary>
    Private Function IsDragSymbol() As Boolean
        If InStr(strSymbolList, "#") < 1 OrElse InStr(strSymbolList, "|") < 1 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Clears FlagGetWs first so DataIn and RunSymbolList ignore input during the rebuild. Part 0
    ''' of strSymbolList lists the symbols separated by ";" and sets the row count, and part 2 holds
    ''' "vat;costmargin". "A;B;C#...#7;0.157" gives 3 rows, Vat "7" and CostMargin "0.157".
    ''' </summary>
    Private Sub SetNewFormat()
        Try
            Dim arrSymbols() As String
            Dim arrParts() As String
            Dim strSymbols As String
            Dim dblRowCount As Double
            Dim iCounter As Byte
            Dim j As Integer
            Dim arrRates() As String
            FlagGetWs = False
            If strSymbolList <> "" Then
                ' A failure while resetting scroll, sort or current row is ignored, so the rebuild
                ' still goes ahead.
                Try
                    oGridlist.SetDefaultScrollBar()
                    oGridlist.CurrentColumnSort = Nothing
                    intCurRow = oGridlist.Rows
                Catch ex As Exception

                End Try

                arrParts = Nothing
                arrParts = Split(strSymbolList, "#")
                strSymbols = arrParts(0)
                arrSymbols = Split(strSymbols, ";")
                dblRowCount = arrSymbols.Length
                ' The symbol list is replaced with a new object, and the grid is emptied and its
                ' header redrawn before one blank row per symbol is added.
                oListOfSymbols.Symbols = Nothing
                oListOfSymbols = New clsListOfSymbols
                Rows = dblRowCount
                oGridlist.RemoveAllItem()
                SetFormatHeadTable()
                For iCounter = 1 To CInt(dblRowCount)
                    oGridlist.AddItem("")
                Next iCounter
                arrRates = Split(arrParts(2), ";")
                Vat = arrRates(0)
                CostMargin = arrRates(1)
            End If
            ' Applies alignment and number formats to every row from 2 to the last. Column 1 is
            ' left-aligned text, column 3 uses whole numbers and the other columns use two
            ' decimals. This step also runs when strSymbolList is empty.
            For j = 2 To oGridlist.Rows
                oGridlist.TextAlignMatrix(j, 1) = StockGridList.TextAlign.Left
                oGridlist.TextAlignMatrix(j, 2) = StockGridList.TextAlign.Right
                oGridlist.TextAlignMatrix(j, 3) = StockGridList.TextAlign.Right
                oGridlist.TextAlignMatrix(j, 4) = StockGridList.TextAlign.Right
                oGridlist.TextAlignMatrix(j, 5) = StockGridList.TextAlign.Right
                oGridlist.TextAlignMatrix(j, 6) = StockGridList.TextAlign.Right
                oGridlist.TextAlignMatrix(j, 7) = StockGridList.TextAlign.Right
                oGridlist.TextAlignMatrix(j, 8) = StockGridList.TextAlign.Right
                oGridlist.TextAlignMatrix(j, 9) = StockGridList.TextAlign.Right
                oGridlist.TextAlignMatrix(j, 10) = StockGridList.TextAlign.Right
                oGridlist.TextAlignMatrix(j, 11) = StockGridList.TextAlign.Right
                oGridlist.FormatStringMatrix(j, 1) = ""
                oGridlist.FormatStringMatrix(j, 2) = "#,##0.00"
                oGridlist.FormatStringMatrix(j, 3) = "#,##0"
                oGridlist.FormatStringMatrix(j, 4) = "#,##0.00"
                oGridlist.FormatStringMatrix(j, 5) = "#,##0.00"
                oGridlist.FormatStringMatrix(j, 7) = "#,##0.00"
                oGridlist.FormatStringMatrix(j, 6) = "#,##0.00"
                oGridlist.FormatStringMatrix(j, 8) = "#,##0.00"
                oGridlist.FormatStringMatrix(j, 9) = "#,##0.00"
                oGridlist.FormatStringMatrix(j, 10) = "#,##0.00"
                oGridlist.FormatStringMatrix(j, 11) = "#,##0.00"
            Next
            ' VAT is shown with two decimals and the cost margin with four. Totals show zero until
            ' DataIn computes them again.
            VatToolStripTextBox.Text = Format(dblVat, "#,##0.00")
            CostMarginToolStripTextBox.Text = Format(dblCM, "#,##0.0000")
            tstxtTotalCost.Text = "0.00"
            tstxtTotalPL.Text = "0.00"
            tstxtTotalPPL.Text = "0.00"
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetNewFormat ", ex.Message)
        Finally
            ' The Finally sets FlagGetWs to True even after a failure, so the feed is accepted
            ' again either way.
            FlagGetWs = True
            'Fix PictureBox not synchronize with gridlist 
            PictureBox1.Refresh()
        End Try

    End Sub

    ''' <summary>
    ''' Row 1 is the header row, and each of its columns is coloured.
    ''' </summary>
    Private Sub SetHeaderBgColor()
        Dim j As Integer
        For j = 1 To oGridlist.Cols
            RefreshBgColor(1, j, oHeaderBgColor)
        Next j
    End Sub
    ''' <summary>
    ''' Gives every header cell in row 1 the header font colour. RefreshFontColor repaints a cell
    ''' only when its colour differs.
    ''' </summary>
    Private Sub SetFontHeaderColor()
        Dim j As Integer
        For j = 1 To oGridlist.Cols
            RefreshFontColor(1, CByte(j), oFontHeaderColor)
        Next j
    End Sub
    ''' <summary>
    ''' Has an empty body; LoadControl still calls it in its setup sequence.
    ''' </summary>
    Private Sub SetSubHeaderBgColor()
    End Sub
    ''' <summary>
    ''' Does nothing until LoadControl has set bLoaded. Rows holding a symbol get their symbol and
    ''' every cell's text blanked. Every entry is then replaced with a fresh clsSymbol, and
    ''' ItemChange is raised for each index with that entry's empty values and the current VAT and
    ''' cost margin.
    ''' </summary>
    Public Sub ClearGridList()
        Try
            If Not bLoaded Then Exit Sub
            For Each item In oListOfSymbols.Symbols
                If item.Symbol <> "" Then
                    item.Symbol = ""
                    Dim dblCol As Double
                    For dblCol = 1 To oGridlist.Cols
                        oGridlist.TextMatrix(item.Row, dblCol) = ""
                    Next
                End If
            Next
            ' Errors from hiding the autocomplete box or resetting scroll and sort are ignored, so
            ' clearing carries on.
            Try
                ComboBox_AutoComplete.Visible = False
                oGridlist.SetDefaultScrollBar()
                oGridlist.CurrentColumnSort = Nothing
                intCurRow = oGridlist.Rows
            Catch ex As Exception

            End Try
            VatToolStripTextBox.Text = Format(dblVat, "#,##0.00")
            CostMarginToolStripTextBox.Text = Format(dblCM, "#,##0.0000")
            tstxtTotalCost.Text = "0.00"
            tstxtTotalPL.Text = "0.00"
            tstxtTotalPPL.Text = "0.00"
            PictureBox1.Refresh()
            Rows = m_Rows
            Dim i As Integer
            Dim intRow As Integer

            intRow = 2
            ' Rows are numbered from 2 to match the grid, so index 0 goes to row 2 and index 1
            ' goes to row 3.
            For i = 0 To oListOfSymbols.Symbols.Count() - 1
                Dim oSymbol As New clsSymbol
                oSymbol.Row = intRow
                oListOfSymbols.Symbols(i) = oSymbol
                intRow = intRow + 1
                RaiseEvent ItemChange(0, i, oSymbol.Symbol, oSymbol.Price, oSymbol.Qty, oSymbol.SellPrice, _
                                      oSymbol.SellQty, oSymbol.Lower, oSymbol.Upper, dblVat, dblCM)
            Next
            If bLoaded Then
                PictureBox1.Refresh()
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub ClearGridList ", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Repaints only when the colour actually changes, which keeps the work per price tick to the
    ''' cells that differ. GetDC runs before DrawCell because drawing uses gDC.
    ''' </summary>
    Private Sub RefreshFontColor(ByVal Row As Byte, ByVal Col As Byte, ByVal Color As Color)
        If oGridlist.ForeColorMatrix(Row, Col) <> Color Then
            GetDC()
            oGridlist.ForeColorMatrix(Row, Col) = Color
            oGridlist.DrawCell(Row, Col, gDC)
        End If
    End Sub
    ''' <summary>
    ''' Background counterpart of RefreshFontColor, with the same compare-then-draw step on gDC.
    ''' </summary>
    Public Sub RefreshBgtColor(ByVal Row As Byte, ByVal Col As Byte, ByVal Color As Color)
        If oGridlist.BackColorMatrix(Row, Col) <> Color Then
            GetDC()
            oGridlist.BackColorMatrix(Row, Col) = Color
            oGridlist.DrawCell(Row, Col, gDC)
        End If
    End Sub
    ''' <summary>
    ''' Setup runs only while bLoaded is False, and the Finally sets bLoaded even after a failure,
    ''' so a second call skips setup. GetDC comes first because later drawing uses gDC. SetNewFormat
    ''' must run before RunSymbolList because it rebuilds the list and reopens FlagGetWs, and
    ''' RunSymbolList exits while that flag is False.
    ''' </summary>
    Public Sub LoadControl()
        Try
            If bLoaded = False Then
                GetDC()
                DrawHeadTable()
                AddRows()
                SetColumnType()
                SetFontName()
                SetFontSize()
                SetBgColor()
                SetGridColor()
                SetSubHeaderBgColor()
                SetArrText()
                SetMinColumnWidth()
                ResizePictureBox()
                initialAutoComplete()
                InitialHtmlBody()
                If strSymbolList <> "" Then
                    SetNewFormat()
                    RunSymbolList(strSymbolList)
                End If
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub Page Load ", ex.Message)
        Finally
            bLoaded = True
            VisibleControl()
            PictureBox1.Refresh()
        End Try
    End Sub

#Region "Get Data From Html"
    ''' <summary>
    ''' Handlers are attached with AddHandler in InitialHtmlBody, not through a Handles clause.
    ''' </summary>
    Private WithEvents bgInitialHtmlBody As System.ComponentModel.BackgroundWorker

    Private Sub wcPortfolioSet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    Private Sub bgInitialHtmlBody_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Try

            ' Runs on the worker thread, so its errors are reported from there.
            InitialHtmlBodyProcess()
        Catch ex As Exception

            RaiseEvent SendErrorMsg("Sub bgInitialHtmlBody_DoWork ", ex.Message)
        End Try

    End Sub
    Private Sub bgInitialHtmlBody_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

        Try
            Dim bw As System.ComponentModel.BackgroundWorker
            bw = DirectCast(sender, System.ComponentModel.BackgroundWorker)
            ' Each worker is disposed once it finishes, since InitialHtmlBody creates a new one
            ' every time.
            bw.Dispose()
        Catch ex As Exception

            RaiseEvent SendErrorMsg("Sub bgInitialHtmlBody_RunWorkerCompleted ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' SetHtmlBody and the creation of frmDescription run on the calling thread.
    ''' InitialHtmlBodyProcess then runs on a background worker, so LoadControl carries on without
    ''' waiting for it.
    ''' </summary>
    Private Sub InitialHtmlBody()

        Try
            SetHtmlBody()
            frmDescription = New frmDescription
            bgInitialHtmlBody = New System.ComponentModel.BackgroundWorker
            AddHandler bgInitialHtmlBody.DoWork, AddressOf bgInitialHtmlBody_DoWork
            AddHandler bgInitialHtmlBody.RunWorkerCompleted, AddressOf bgInitialHtmlBody_RunWorkerCompleted
            bgInitialHtmlBody.RunWorkerAsync()
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub InitialHtmlBody ", ex.Message)
        End Try


    End Sub

#End Region
End Class

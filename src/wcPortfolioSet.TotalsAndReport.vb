' Keeps one portfolio grid row, its symbol object and the toolbar totals in step, and builds a
' tab-separated text report of the whole list. A buy-side edit goes through CalCulateTotal and a
' sell-side edit through CalCulateTotalSell. Each one recalculates the row's symbol with dblCM and
' dblVat, asks oListOfSymbols to recompute list totals, repaints cells through RefreshFontColor
' and RefreshTextMatrix, and raises ItemChange. Grid row intCurRow maps to symbol index intCurRow
' - 2, and ColumnType/eColumnType choose between Last and Sell figures. GetReport pads every cell
' through PackString so headings, rows and footer line up column by column.
Imports TorneRel.Libraries.StockGridView

Partial Public Class wcPortfolioSet
    Inherits UserControl

#Region "CalTotal - Sell"

    ''' <summary>
    ''' Recalculates the sell result for the symbol at the current grid row and then the two
    ''' sell-side list totals. The figures come only from the stored symbol and dblCM/dblVat, not
    ''' from the SellQty or SellPrice arguments.
    ''' </summary>
    Private Sub CalCulateTotalSell(ByVal SellQty As Decimal, ByVal SellPrice As Decimal)
        Try
            Dim oSymbol As clsSymbol
            ' Grid rows are offset by two from the symbol list: intCurRow 5 reads symbol 3.
            Dim intIndex As Double = intCurRow - 2

            oSymbol = oListOfSymbols.Symbols(intIndex)

            Dim PLSell, PerPLSell As Decimal

            oListOfSymbols.Symbols(intIndex) = oSymbol

            ' This must run before the cells and totals below are read, because they show the
            ' SellPL and SellPerPL it produces.
            oListOfSymbols.Symbols(intIndex).CalCulateSell(dblCM, dblVat)

            ' The row index in the event is taken from the symbol's own Row, offset by two like
            ' intCurRow.
            RaiseEvent ItemChange(0, oSymbol.Row - 2, _
                                    oSymbol.Symbol, _
                                    oSymbol.Price, _
                                    oSymbol.Qty, _
                                    oSymbol.SellPrice, _
                                    oSymbol.SellQty, _
                                    oSymbol.Lower, _
                                    oSymbol.Upper, Vat, CostMargin)

            ' The cell color comes from comparing the value with 0 through GetCompareColor, so
            ' profit and loss cells take different colors.
            Dim oColor As Color = GetCompareColor(0, oSymbol.SellPL)

            RefreshFontColor(oSymbol.Row, idx.PL, oColor)
            ' SellPL goes into the cell as its default string, while %P/L on the next cell is
            ' formatted to two decimals.
            RefreshTextMatrix(oSymbol.Row, idx.PL, oSymbol.SellPL)

            oColor = GetCompareColor(0, oSymbol.SellPerPL)

            RefreshFontColor(oSymbol.Row, idx.PerPL, oColor)
            RefreshTextMatrix(oSymbol.Row, idx.PerPL, Format(CDbl(oSymbol.SellPerPL), "#,##0.00"))

            ' List totals are recomputed after the row's CalCulateSell so that they include the
            ' new row result; reading TotalPLSell without the Cal call first could return a stale
            ' sum.
            oListOfSymbols.CalToTalPLSell()
            PLSell = oListOfSymbols.TotalPLSell

            oListOfSymbols.CalToTalperPLSell()
            PerPLSell = oListOfSymbols.TotalPerPLSell

            tstxtTotalPL.Text = Format(PLSell, "#,##0.00")
            tstxtTotalPPL.Text = Format(PerPLSell, "#,##0.00")

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub CalCulateTotalSell", ex.Message)
        End Try
    End Sub

#End Region

#Region "Function - Pad Pack"

    ''' <summary>
    ''' Left-pads text with AddedVal so that it fills a nominal width of 12 characters, not counting
    ''' '.' or ','. For example, "1,234.50" strips to "123450" (6 characters), so 6 copies of
    ''' AddedVal are prepended; with the two-space pad used by GetReport, that is 12 spaces. Text of
    ''' 12 or more counted characters comes back trimmed and unpadded. It returns "" if anything
    ''' throws.
    ''' </summary>
    Private Function PackString(ByVal strOriginal As String, ByVal AddedVal As String) As String
        Try
            Dim MaxLength As Double = 12
            Dim OldLen As Double
            Dim strPack As String

            ' strPack is copied before the Nothing check. For Nothing input it stays Nothing, Len
            ' returns 0, and the text gets the full 12 pads.
            strPack = strOriginal
            If strOriginal Is Nothing Then strOriginal = ""

            If strOriginal = "" Then
                OldLen = Len(strPack)
            Else
                ' Removing separators means "1,234.50" and "123450" get the same padding, so
                ' formatted numbers are measured by digit count.
                strPack = strPack.Replace(".", "")
                strPack = strPack.Trim
                strPack = strPack.Replace(",", "")
                strPack = strPack.Trim
                OldLen = Len(strPack)
            End If

            Dim resultstr As String
            ' The result is built on the trimmed original, keeping its '.' and ',' characters.
            resultstr = strOriginal.Trim



            For k As Double = 1 To MaxLength - OldLen
                If k = MaxLength + 1 And OldLen < MaxLength Then
                    Exit For
                Else
                    resultstr = AddedVal & resultstr
                End If
            Next
            PackString = resultstr
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Function PackString ", ex.Message)
            Return ""
        End Try

    End Function

#End Region


#Region "Get Report "

    ''' <summary>
    ''' Builds a plain-text report. It has a dashed rule, a title with profile, mode, date and time,
    ''' a heading line, one line per symbol, another rule and a totals footer. Cells are padded with
    ''' PackString and separated by tabs. If anything throws, it raises SendErrorMsg and returns "".
    ''' </summary>
    Public Function GetReport(Optional ByVal strProfileName As String = "") As String
        Try
            VisibleControl()

            Dim PackText As String = "  "

            Dim strData As String
            Dim newstr As String = ""
            Dim strDay, strMonth, strYear As String, TypeinReport As String

            strDay = Now.Day
            strMonth = Now.Month
            strYear = Now.Year


            ' The date parts are held as strings but compared numerically, so day 5 becomes "05"
            ' while 12 stays "12".
            If strDay < 10 Then strDay = "0" & strDay
            If strMonth < 10 Then strMonth = "0" & strMonth


            If strProfileName.Trim = "" Then strProfileName = "Blank"

            ' With no name in Last mode, the title tag reads "[Profile:Blank - LastMode] ".
            strProfileName = "[" & "Profile:" & strProfileName & " - " & ColumnType.ToString & "Mode]" & " "


            strData = "-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------"
            strData = strData + vbNewLine

            strData = strData + "PORTFOLIO " & strProfileName & ": " & strDay + "-" + strMonth + "-" + strYear + " " & Format(System.DateTime.Now, "HH:mm:ss")
            strData = strData + vbNewLine


            TypeinReport = ""
            ' Starts at 1 to leave out the "No." heading. Last mode leaves out the SellPrice
            ' heading and Sell mode leaves out the Last heading. With any other mode, newstr stays
            ' empty and no headings are written.
            For k As Byte = 1 To arrColName.Length - 1
                If Me.ColumnType = ColType.Last Then
                    If k <> idx.SellPrice Then
                        newstr = arrColName(k)
                    End If
                    TypeinReport = "(LAST)"
                ElseIf Me.ColumnType = ColType.Sell Then
                    If k <> idx.Last Then
                        newstr = arrColName(k)
                    End If
                    TypeinReport = "(SELL)"
                End If
                If newstr <> "" Then
                    ' Only the P/L and %P/L headings get the mode suffix, e.g. "P/L(LAST)", so the
                    ' reader can tell which basis the figures use.
                    If k = idx.PL Or k = idx.PerPL Then newstr = newstr & TypeinReport

                    newstr = PackString(newstr.ToUpper, PackText)
                    strData = strData & newstr & vbTab
                    ' newstr is cleared each pass, so a skipped column cannot repeat the previous
                    ' heading.
                    newstr = ""
                End If
            Next k
            strData = strData + vbNewLine
            strData = strData & "-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------"
            strData = strData + vbNewLine




            Dim strSymbol As String = ""
            Dim strPrice As String = ""
            Dim strQty As String = ""
            Dim strCost As String = ""
            Dim strLast As String = ""
            Dim strPortChg As String = ""
            Dim strPL As String = ""
            Dim strPerPL As String = ""
            Dim strUpper As String = ""
            Dim strSellPrice As String = ""
            Dim strSellChg As String = ""
            Dim strLower As String = ""

            ' Writes cells in heading order: Symbol, Price, Qty and Cost, then two mode-specific
            ' change cells, two P/L cells for the mode, then Lower and Upper.
            For Row As Integer = 0 To oListOfSymbols.Symbols.Count - 1
                Dim oSymbol As clsSymbol
                oSymbol = oListOfSymbols.Symbols(Row)

                ' A row with no symbol still adds an empty line, so report lines keep the list's
                ' row positions.
                If oSymbol.Symbol <> "" Then

                    strSymbol = PackString(oSymbol.Symbol, PackText)
                    strData = strData & strSymbol & vbTab

                    strPrice = CDbl(oSymbol.Price).ToString("#,##0.00")
                    strPrice = PackString(strPrice, PackText)
                    strData = strData & strPrice & vbTab

                    strQty = CDbl(oSymbol.Qty).ToString("#,##0.00")
                    strQty = PackString(strQty, PackText)
                    strData = strData & strQty & vbTab

                    strCost = CDbl(oSymbol.Cost).ToString("#,##0.00")
                    strCost = PackString(strCost, PackText)
                    strData = strData & strCost & vbTab

                    ' Last mode writes Last and PortChg, and Sell mode writes SellPrice and
                    ' SellChg. Together with the heading loop, this keeps the cell count per line
                    ' equal to the heading count.
                    If Me.ColumnType = ColType.Last Then

                        strLast = CDbl(oSymbol.Last).ToString("#,##0.00")
                        strLast = PackString(strLast, PackText)
                        strData = strData & strLast & vbTab

                        strPortChg = CDbl(oSymbol.PortChg).ToString("#,##0.00")
                        strPortChg = PackString(strPortChg, PackText)
                        strData = strData & strPortChg & vbTab

                    ElseIf Me.ColumnType = ColType.Sell Then

                        strSellPrice = CDbl(oSymbol.SellPrice).ToString("#,##0.00")
                        strSellPrice = PackString(strSellPrice, PackText)
                        strData = strData & strSellPrice & vbTab

                        strSellChg = CDbl(oSymbol.SellChg).ToString("#,##0.00")
                        strSellChg = PackString(strSellChg, PackText)
                        strData = strData & strSellChg & vbTab

                    End If


                    ' The P/L pair follows the same mode choice as the heading suffix: ProfitLoss
                    ' figures for Last, SellPL figures for Sell.
                    If Me.ColumnType = ColType.Last Then

                        strPL = CDbl(oSymbol.ProfitLoss).ToString("#,##0.00")
                        strPL = PackString(strPL, PackText)
                        strData = strData & strPL & vbTab

                        strPerPL = CDbl(oSymbol.ProfitLossPercent).ToString("#,##0.00")
                        strPerPL = PackString(strPerPL, PackText)
                        strData = strData & strPerPL & vbTab

                    ElseIf Me.ColumnType = ColType.Sell Then

                        strPL = CDbl(oSymbol.SellPL).ToString("#,##0.00")
                        strPL = PackString(strPL, PackText)
                        strData = strData & strPL & vbTab

                        strPerPL = CDbl(oSymbol.SellPerPL).ToString("#,##0.00")
                        strPerPL = PackString(strPerPL, PackText)
                        strData = strData & strPerPL & vbTab

                    End If

                    ' Lower and Upper can hold non-numeric text. Only numeric values are
                    ' reformatted to two decimals, and anything else is padded as it stands.
                    strLower = oSymbol.Lower
                    If IsNumeric(strLower) Then
                        strLower = CDbl(strLower).ToString("#,##0.00")
                    End If

                    strLower = PackString(strLower, PackText)
                    strData = strData & strLower & vbTab

                    strUpper = oSymbol.Upper
                    If IsNumeric(strUpper) Then
                        strUpper = CDbl(strUpper).ToString("#,##0.00")
                    End If

                    strUpper = PackString(strUpper, PackText)
                    strData = strData & strUpper & vbTab

                    strData = strData & vbNewLine
                Else
                    strData = strData & vbNewLine
                End If

            Next Row
            strData = strData & "-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------"
            strData = strData + vbNewLine

            Dim newstr2 As String = ""

            ' Footer cells: 1 TOTAL, 2 VAT, 3 CM, 4 total cost, 8 and 9 the current mode's P/L
            ' totals, 5, 7, 10 and 11 blank pads; column 6 and any beyond 11 write nothing, so each
            ' footer cell sits under the row cell of the same figure.
            For col As Byte = 1 To oGridlist.Cols

                If col = 1 Then
                    newstr2 = "TOTAL"
                    newstr2 = PackString(newstr2, PackText)
                    strData = strData & newstr2 & vbTab
                ElseIf col = 2 Then
                    ' With the default dblVat of 7, this cell reads "VAT=7.00"; CM uses four
                    ' decimals so that 0.2578 is shown in full.
                    newstr2 = "VAT=" & dblVat.ToString("#,##0.00")
                    newstr2 = PackString(newstr2, PackText)
                    strData = strData & newstr2 & vbTab
                ElseIf col = 3 Then
                    newstr2 = "CM=" & dblCM.ToString("#,##0.0000")
                    newstr2 = PackString(newstr2, PackText)
                    strData = strData & newstr2 & vbTab
                ElseIf col = 4 Then
                    Dim Total As Double = 0
                    ' Each footer total calls its Cal method first, so the footer reflects the
                    ' rows as they stand when the report is built.
                    oListOfSymbols.CalTotalCost()
                    Total = oListOfSymbols.TotalCost

                    newstr2 = Total.ToString("#,##0.00")
                    newstr2 = PackString(newstr2, PackText)
                    strData = strData & newstr2 & vbTab
                ElseIf col = 8 Then
                    Dim Total As Double = 0
                    ' The footer totals use the same mode choice as the row P/L cells, so each
                    ' total matches the column above it.
                    If Me.ColumnType = ColType.Last Then
                        oListOfSymbols.CalToTalPLLast()
                        Total = oListOfSymbols.TotalPLLast
                    ElseIf Me.ColumnType = ColType.Sell Then
                        oListOfSymbols.CalToTalPLSell()
                        Total = oListOfSymbols.TotalPLSell
                    End If

                    newstr2 = Total.ToString("#,##0.00")
                    newstr2 = PackString(newstr2, PackText)
                    strData = strData & newstr2 & vbTab
                ElseIf col = 9 Then
                    Dim Total As Double = 0
                    If Me.ColumnType = ColType.Last Then
                        oListOfSymbols.CalToTalperPLLast()
                        Total = oListOfSymbols.TotaPerPLLast
                    ElseIf Me.ColumnType = ColType.Sell Then
                        oListOfSymbols.CalToTalperPLSell()
                        Total = oListOfSymbols.TotalPerPLSell
                    End If
                    newstr2 = Total.ToString("#,##0.00")
                    newstr2 = PackString(newstr2, PackText)
                    strData = strData & newstr2 & vbTab
                ElseIf col = 5 Or col = 7 Or col = 11 Or col = 10 Then
                    newstr2 = ""
                    newstr2 = PackString(newstr2, PackText)
                    strData = strData & newstr2 & vbTab
                End If
            Next

            GetReport = strData
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Function GetReport ", ex.Message)
            Return ""
        End Try


    End Function

#End Region

#Region "CalTotal - Buy"

    ''' <summary>
    ''' Applies an edited buy price and quantity to the symbol at the current grid row. It
    ''' recalculates both its Last and Sell results, recomputes all five list totals and repaints
    ''' the Qty, Cost and mode-specific P/L cells. It also raises ItemChange and updates the toolbar
    ''' totals for the current mode.
    ''' </summary>
    Private Sub CalCulateTotal(ByVal Qty As Decimal, ByVal Price As Decimal)
        Try

            Dim oSymbol As clsSymbol
            Dim intIndex As Decimal = intCurRow - 2

            oSymbol = oListOfSymbols.Symbols(CInt(intIndex))

            Dim decPrice, decQty As Decimal
            ' Both inputs pass through ChkVal before they are stored on the symbol.
            decPrice = ChkVal(Price)
            decQty = ChkVal(Qty)

            oSymbol.Price = decPrice
            oSymbol.Qty = decQty
            ' SellQty is reset to the bought quantity, so the sell calculation works on the full
            ' holding until it is edited separately.
            oSymbol.SellQty = decQty
            oListOfSymbols.Symbols(CInt(intIndex)) = oSymbol

            If Me.eColumnType = ColType.Sell Then
                RefreshFontColor(oSymbol.Row, idx.PortChg, GetCompareColor(0, oSymbol.SellChg))
                RefreshTextMatrix(oSymbol.Row, idx.PortChg, oSymbol.SellChg)
            End If


            ' Last and Sell are both recalculated regardless of mode, so switching modes later
            ' finds current figures on the symbol.
            oListOfSymbols.Symbols(CInt(intIndex)).CalCulateLast(dblCM, dblVat)
            oListOfSymbols.Symbols(CInt(intIndex)).CalCulateSell(dblCM, dblVat)

            Dim TotalCost As Decimal
            ' The totals are recomputed here, after both row calculations, so each list sum
            ' includes this row's new values.
            oListOfSymbols.CalTotalCost()
            TotalCost = oListOfSymbols.TotalCost

            Dim PLLast As Decimal
            oListOfSymbols.CalToTalPLLast()
            PLLast = oListOfSymbols.TotalPLLast

            Dim PerPLLast As Decimal
            oListOfSymbols.CalToTalperPLLast()
            PerPLLast = oListOfSymbols.TotaPerPLLast

            Dim PLSell As Decimal
            oListOfSymbols.CalToTalPLSell()
            PLSell = oListOfSymbols.TotalPLSell

            Dim PerPLSell As Decimal
            oListOfSymbols.CalToTalperPLSell()
            PerPLSell = oListOfSymbols.TotalPerPLSell

            tstxtTotalCost.Text = Format(TotalCost, "#,##0.00")
            ' These cells are addressed by intCurRow directly, while the symbol index is intCurRow
            ' - 2.
            RefreshFontColor(intCurRow, idx.Qty, oVolumeColor)
            RefreshFontColor(intCurRow, idx.Cost, oValueColor)
            RefreshTextMatrix(intCurRow, idx.Qty, decQty)
            RefreshTextMatrix(intCurRow, idx.Cost, oSymbol.Cost)

            RaiseEvent ItemChange(0, intCurRow - 2, _
                                    oSymbol.Symbol, _
                                    oSymbol.Price, _
                                    oSymbol.Qty, _
                                    oSymbol.SellPrice, _
                                    oSymbol.SellQty, _
                                    oSymbol.Lower, _
                                    oSymbol.Upper, Vat, CostMargin)

            ' Only the P/L cells and toolbar totals for the active mode are repainted; the other
            ' mode's totals are computed above but not shown.
            Select Case eColumnType
                Case ColType.Last


                    Dim oColor As Color = GetCompareColor(0, oSymbol.ProfitLoss)

                    RefreshFontColor(intCurRow, idx.PL, oColor)
                    RefreshTextMatrix(intCurRow, idx.PL, oSymbol.ProfitLoss)

                    oColor = GetCompareColor(0, oSymbol.ProfitLossPercent)

                    RefreshFontColor(intCurRow, idx.PerPL, oColor)
                    RefreshTextMatrix(intCurRow, idx.PerPL, Format(CDbl(oSymbol.ProfitLossPercent), "#,##0.00"))

                    tstxtTotalPL.Text = Format(PLLast, "#,##0.00")
                    tstxtTotalPPL.Text = Format(PerPLLast, "#,##0.00")
                Case ColType.Sell


                    Dim oColor As Color = GetCompareColor(0, oSymbol.SellPL)

                    RefreshFontColor(intCurRow, idx.PL, oColor)
                    RefreshTextMatrix(intCurRow, idx.PL, oSymbol.SellPL)

                    oColor = GetCompareColor(0, oSymbol.SellPerPL)

                    RefreshFontColor(intCurRow, idx.PerPL, oColor)
                    RefreshTextMatrix(intCurRow, idx.PerPL, Format(CDbl(oSymbol.SellPerPL), "#,##0.00"))

                    tstxtTotalPL.Text = Format(PLSell, "#,##0.00")
                    tstxtTotalPPL.Text = Format(PerPLSell, "#,##0.00")

            End Select

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub CalCulateTotal", ex.Message)
        End Try
    End Sub

#End Region

#Region "CheckChangeValue"

    ''' <summary>
    ''' Sets the symbol's PortChg to Last minus the given Price and chooses colors for the Last and
    ''' PortChg cells. In Last mode, it repaints them and reruns CalCulateTotal.
    ''' </summary>
    Private Sub CheckChangeValue(ByVal index As Decimal, ByVal Price As Decimal)
        Try
            Dim oSymbol As clsSymbol

            oSymbol = oListOfSymbols.Symbols(CInt(index))

            Dim ChangePort As Decimal

            ' Both branches give Last - Price, signed. Last 12.5 and Price 10 give 2.5, and Last 9
            ' and Price 10 give -1. A zero Price always gives 0.
            If oSymbol.Last >= Price And Price <> 0 Then
                ChangePort = oSymbol.Last - Price
            ElseIf oSymbol.Last <= Price And Price <> 0 Then
                ChangePort = oSymbol.Last - Price

            Else
                ChangePort = 0
            End If

            oSymbol.PortChg = ChangePort

            oListOfSymbols.Symbols(CInt(index)) = oSymbol

            Dim PortColor, ChangeColor As Color

            ' With no price entered, PortChg is painted in the no-change color instead of being
            ' compared with 0.
            If Price <> 0 Then
                PortColor = GetCompareColor(0, ChangePort)
            Else
                PortColor = oNoChgColor
            End If

            ' The checks run in order. Last of 0, or both Prev and Ipo of 0, gives no-change.
            ' Otherwise the ceiling test comes before the floor test, so a Last equal to both
            ' takes the ceiling color, and only then is Change compared with 0.
            If oSymbol.Last = 0 OrElse (((oSymbol.Prev = 0)) And oSymbol.Ipo = 0) Then
                ChangeColor = oNoChgColor
            ElseIf oSymbol.Last = oSymbol.Ceiling Then
                ChangeColor = oCeilingColor
            ElseIf oSymbol.Floor = oSymbol.Last Then
                ChangeColor = oFloorColor
            Else
                ChangeColor = GetCompareColor(0, oSymbol.Change)
            End If
            If eColumnType = ColType.Last Then

                RefreshFontColor(oSymbol.Row, idx.Last, ChangeColor)
                RefreshFontColor(oSymbol.Row, idx.PortChg, PortColor)
                RefreshTextMatrix(oSymbol.Row, idx.PortChg, ChangePort)

                ' CalCulateTotal finds its symbol through intCurRow, not through index, and passes
                ' this symbol's Qty and Price to it.
                CalCulateTotal(oSymbol.Qty, oSymbol.Price)
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub CheckChangeValue ", ex.Message)
        End Try
    End Sub

#End Region

#Region "CheckStepAgian"

    ''' <summary>
    ''' Moves intCurRow back one row, or to 2 (the first symbol row) when it is 0. For example, 5
    ''' becomes 4, and 1 becomes 0, which the next call turns into 2.
    ''' </summary>
    Private Sub CheckStepAgian()
        Try
            Select Case intCurRow
                Case 0
                    intCurRow = 2
                Case Else
                    intCurRow = intCurRow - 1
            End Select
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub CheckStepAgian ", ex.Message)
        End Try
    End Sub

#End Region

#Region "GetWebService"

    ''' <summary>
    ''' For the current row, starts an asynchronous lookup when a new symbol is typed, or otherwise
    ''' shows the price editor. Does nothing when Symbol is empty.
    ''' </summary>
    Private Sub GetWebService(ByVal Symbol As String)
        Try
            Dim intIndex As Double
            Dim oSymbol As clsSymbol
            Dim TempSymbol As String

            If Symbol = "" Then
                Exit Sub
            End If

            intIndex = intCurRow - 2
            oSymbol = oListOfSymbols.Symbols(intIndex)

            TempSymbol = oSymbol.Symbol
            ' A request starts only while FlagGetWs is True and the typed symbol differs from the
            ' row's stored one. Re-entering the same symbol skips the lookup.
            If FlagGetWs = True AndAlso TempSymbol <> Symbol Then
                ' strSymbol keeps the requested symbol for when the asynchronous result comes
                ' back.
                strSymbol = Symbol
                WebService.ReturnValueAsync(m_KeyAuth, "034", Symbol)
                ' The flag is cleared after the request so a second lookup cannot start while one
                ' is pending. In this file, only its initializer sets it True.
                FlagGetWs = False
                RaiseEvent StartGetWs(Symbol, "SET")
            Else
                ' Column 2 is the Price column in arrColName.
                ShowTextBox(tbPrice, intCurRow, 2)
            End If

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub GetWebService ", ex.Message)
        End Try
    End Sub

#End Region

#Region "SetArrText"

    ''' <summary>
    ''' Fills all twelve slots of arrTextCol, indexed like the grid columns, with fixed sample text
    ''' per column.
    ''' </summary>
    Private Sub SetArrText()
        Try
            arrTextCol(0) = ""
            arrTextCol(1) = "CHARAN-F"
            arrTextCol(2) = "Vat=10.00%x"
            arrTextCol(3) = "CM=0.25%x"
            arrTextCol(4) = "0,000.00"
            arrTextCol(5) = "000.00"
            arrTextCol(6) = "PortChg"
            arrTextCol(7) = "SellPrice"
            arrTextCol(8) = "0,000.00"
            arrTextCol(9) = "00.00"
            arrTextCol(10) = "000.0"
            arrTextCol(11) = "000.0"

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetArrText ", ex.Message)
        End Try
    End Sub

#End Region

#Region "Property - Event Handler - Sub New"

    ''' <summary>
    ''' Twelve slots, indexed 0 to 11 like arrColName.
    ''' </summary>
    Dim arrTextCol(11) As String
    ''' <summary>
    ''' Minimum pixel width per column, read by ResizePictureBox for columns 1 to 11.
    ''' </summary>
    Dim arrMinWidthColumn(12) As Double
    ''' <summary>
    ''' Percent of PictureBox1.Width for each column, indexed like arrColName. Index 0 is not used
    ''' by ResizePictureBox.
    ''' </summary>
    Public arrColWidth() As Double = {0, 11, 10, 11, 15, 10, 10, 8.9, 12, 7.9, 7, 7}
    Public arrColName() As String = {"No.", "Symbol", "Price", "Qty", "Cost", "Last", "SellPrice", "PortChg", "P/L", "%P/L", "Lower", "Upper"}

    ''' <summary>
    ''' Gate for GetWebService: True lets a lookup start, and it is cleared when one is sent.
    ''' </summary>
    Dim FlagGetWs As Boolean = True

    Private oMsg As New TorneRel.Libraries.BroadcastMsg.Message

    ''' <summary>
    ''' dblVat and dblCM are passed to each CalCulateLast and CalCulateSell call and are printed in
    ''' the report footer.
    ''' </summary>
    Public dblVat As Double = 7
    Public dblCM As Double = 0.2578

    Dim m_KeyAuth As String = "YOUR_AUTH_KEY"


    Sub New()
        Try
            'This call is required by the Windows Form Designer.
            InitializeComponent()
            ' InitializeComponent must run first, because the text boxes added to the lists below
            ' are designer controls.
            oGridlist = New StockGridList
            oListOfSymbols = New clsListOfSymbols
            oTextBoxes = New List(Of TextBox)
            oToolStripTextBoxes = New List(Of ToolStripTextBox)
            oToolStripTextBoxes.Clear()
            oTextBoxes.Clear()
            ' The lists hold the editor boxes and toolbar boxes in a fixed order, so anything that
            ' walks them sees this order.
            oTextBoxes.Add(tbPrice)
            oTextBoxes.Add(tbQty)
            oTextBoxes.Add(tbSellPrice)
            oTextBoxes.Add(tbSellQty)
            oTextBoxes.Add(PerProfitLossTextBox)
            oTextBoxes.Add(tbLower)
            oTextBoxes.Add(tbUpper)


            oToolStripTextBoxes.Add(VatToolStripTextBox)
            oToolStripTextBoxes.Add(CostMarginToolStripTextBox)
            oToolStripTextBoxes.Add(tstxtTotalCost)
            oToolStripTextBoxes.Add(tstxtTotalPL)
            oToolStripTextBoxes.Add(tstxtTotalPPL)

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub New ", ex.Message)
            Exit Sub
        End Try

    End Sub
#End Region

#Region "Resize broadPanel"

    ''' <summary>
    ''' Sets each grid column 1 to 11 to its percent share of PictureBox1.Width, rounded, and never
    ''' below arrMinWidthColumn. For example, width 1000 gives column 4 (15%) 150 pixels.
    ''' </summary>
    Private Sub ResizePictureBox()
        Try
            Dim dblWidth As Double
            For K As Double = 1 To 11
                dblWidth = Math.Round((arrColWidth(K) * Me.PictureBox1.Width) / 100)
                If dblWidth < arrMinWidthColumn(K) Then dblWidth = arrMinWidthColumn(K)
                oGridlist.ColumnWidth(K) = dblWidth
            Next K
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub ResizePictureBox ", ex.Message)
        End Try

    End Sub

#End Region

#Region "Check AutoComplete "

    ''' <summary>
    ''' Returns True only for non-empty text found in the combo box's autocomplete source. Empty
    ''' text, or text not found, gives False.
    ''' </summary>
    Private Function CheckInAutoComplete(ByVal text As String) As Boolean
        If text <> "" Then
            If ComboBox_AutoComplete.AutoCompleteCustomSource.Contains(text) Then
                Return True
            End If
        Else
            Return False
        End If
    End Function

#End Region



    ''' <summary>
    ''' Stores a value in a grid cell and redraws only that cell, calling GetDC first so DrawCell
    ''' has gDC to draw with. Row and Col are Byte, so only 0 to 255 can be passed.
    ''' </summary>
    Private Sub RefreshTextMatrix(ByVal Row As Byte, ByVal Col As Byte, ByVal value As String)
        Try
            GetDC()
            oGridlist.TextMatrix(Row, Col) = value
            oGridlist.DrawCell(Row, Col, gDC)
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub RefreshTextMatrix ", ex.Message)
        End Try
    End Sub


End Class

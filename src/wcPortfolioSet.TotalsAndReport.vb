Imports TorneRel.Libraries.StockGridView

Partial Public Class wcPortfolioSet
    Inherits UserControl

#Region "CalTotal - Sell"

    Private Sub CalCulateTotalSell(ByVal txtSellQty As Decimal, ByVal txtSellPrice As Decimal)
        Try
            Dim oListOfSymbols_temp As clsSymbol
            ' Grid rows sit two above list indexes: grid row 2 is Symbols(0).
            Dim X As Double = intCurRow - 2

            oListOfSymbols_temp = oListOfSymbols.Symbols(X)

            Dim txtPrice, txtQty As Decimal
            Dim PLSell, PerPLSell As Decimal

            txtPrice = ChkVal(txtSellPrice)
            txtQty = ChkVal(txtSellQty)

            oListOfSymbols.Symbols(X) = oListOfSymbols_temp

            ' Must run before SellPL and SellPerPL are read below and before the totals are
            ' recalculated.
            oListOfSymbols.Symbols(X).CalCulateSell(dblCM, dblVat)

            RaiseEvent ItemChange(0, oListOfSymbols_temp.Row - 2, _
                                    oListOfSymbols_temp.Symbol, _
                                    oListOfSymbols_temp.Price, _
                                    oListOfSymbols_temp.Qty, _
                                    oListOfSymbols_temp.SellPrice, _
                                    oListOfSymbols_temp.SellQty, _
                                    oListOfSymbols_temp.Lower, _
                                    oListOfSymbols_temp.Upper, Vat, CostMargin)

            Dim bColor As Color = GetCompareColor(0, oListOfSymbols_temp.SellPL)

            RefreshFontColor(oListOfSymbols_temp.Row, 8, bColor)
            RefreshTextMatrix(oListOfSymbols_temp.Row, 8, oListOfSymbols_temp.SellPL)

            bColor = GetCompareColor(0, oListOfSymbols_temp.SellPerPL)

            RefreshFontColor(oListOfSymbols_temp.Row, 9, bColor)
            RefreshTextMatrix(oListOfSymbols_temp.Row, 9, Format(CDbl(oListOfSymbols_temp.SellPerPL), "#,##0.00"))

            ' Each Cal call must come before reading its total, or the total misses the row just
            ' changed.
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
    ''' Pads strOriginal on the left with AddedVal until its length, not counting "." and ",",
    ''' reaches 12. Each pad adds one whole AddedVal: "1,234.56" counts as 6, so six copies of two
    ''' spaces are put in front. Input of 12 or more counted characters comes back trimmed and
    ''' unpadded.
    ''' </summary>
    Private Function PackString(ByVal strOriginal As String, ByVal AddedVal As String) As String
        Try
            Dim MaxLenght As Double = 12
            Dim OldLen As Double
            Dim strPack As String

            strPack = strOriginal
            ' Nothing becomes "" here but strPack stays Nothing; Len gives 0 for it, so a missing
            ' value gets all 12 pads.
            If strOriginal Is Nothing Then strOriginal = ""

            If strOriginal = "" Then
                OldLen = Len(strPack)
            Else
                strPack = strPack.Replace(".", "")
                strPack = strPack.Trim
                strPack = strPack.Replace(",", "")
                strPack = strPack.Trim
                OldLen = Len(strPack)
            End If

            Dim resultstr As String
            resultstr = strOriginal.Trim



            For k As Double = 1 To MaxLenght - OldLen
                If k = MaxLenght + 1 And OldLen < MaxLenght Then
                    Exit For
                Else
                    resultstr = AddedVal & resultstr
                End If
            Next
            PackString = resultstr
        Catch ex As Exception
            ' On failure the caller gets "" instead of an exception.
            RaiseEvent SendErrorMsg("Function PackString ", ex.Message)
            Return ""
        End Try

    End Function

#End Region


#Region "Get Report "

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


            ' strDay and strMonth hold numbers as text; under Option Strict Off the comparison is
            ' numeric, so 5 becomes "05".
            If strDay < 10 Then strDay = "0" & strDay
            If strMonth < 10 Then strMonth = "0" & strMonth


            ' A blank or whitespace-only name is shown as Blank; Nothing throws on Trim, and the
            ' report then comes back as "".
            If strProfileName.Trim = "" Then strProfileName = "Blank"

            strProfileName = "[" & "Profile:" & strProfileName & " - " & ColumnType.ToString & "Mode]" & " "


            strData = "-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------"
            strData = strData + vbNewLine

            strData = strData + "PORTFOLIO " & strProfileName & ": " & strDay + "-" + strMonth + "-" + strYear + " " & Format(System.DateTime.Now, "HH:mm:ss")
            strData = strData + vbNewLine


            TypeinReport = ""
            ' Starts at 1 to leave out "No.". Last mode drops SellPrice (6) and Sell mode drops
            ' Last (5), so the header has as many cells as each row below. In any other mode no
            ' header cells are written.
            For k As Byte = 1 To arrColName.Length - 1
                If Me.ColumnType = ColType.Last Then
                    If k <> 6 Then
                        newstr = arrColName(k)
                    End If
                    TypeinReport = "(LAST)"
                ElseIf Me.ColumnType = ColType.Sell Then
                    If k <> 5 Then
                        newstr = arrColName(k)
                    End If
                    TypeinReport = "(SELL)"
                End If
                If newstr <> "" Then
                    ' P/L and %P/L are tagged with the mode their figures come from.
                    If k = 8 Or k = 9 Then newstr = newstr & TypeinReport

                    newstr = PackString(newstr.ToUpper, PackText)
                    strData = strData & newstr & vbTab
                    ' Reset so a skipped column writes nothing on the next pass.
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
            Dim Value As String = ""

            For Row As Integer = 0 To oListOfSymbols.Symbols.Count - 1
                Dim temp As clsSymbol
                temp = oListOfSymbols.Symbols(Row)

                ' Rows with no symbol still get a blank line, keeping one report line per list
                ' entry.
                If temp.Symbol <> "" Then

                    strSymbol = PackString(temp.Symbol, PackText)
                    strData = strData & strSymbol & vbTab

                    strPrice = CDbl(temp.Price).ToString("#,##0.00")
                    strPrice = PackString(strPrice, PackText)
                    strData = strData & strPrice & vbTab

                    strQty = CDbl(temp.Qty).ToString("#,##0.00")
                    strQty = PackString(strQty, PackText)
                    strData = strData & strQty & vbTab

                    strCost = CDbl(temp.Cost).ToString("#,##0.00")
                    strCost = PackString(strCost, PackText)
                    strData = strData & strCost & vbTab

                    If Me.ColumnType = ColType.Last Then

                        strLast = CDbl(temp.Last).ToString("#,##0.00")
                        strLast = PackString(strLast, PackText)
                        strData = strData & strLast & vbTab

                        strPortChg = CDbl(temp.PortChg).ToString("#,##0.00")
                        strPortChg = PackString(strPortChg, PackText)
                        strData = strData & strPortChg & vbTab

                    ElseIf Me.ColumnType = ColType.Sell Then

                        strSellPrice = CDbl(temp.SellPrice).ToString("#,##0.00")
                        strSellPrice = PackString(strSellPrice, PackText)
                        strData = strData & strSellPrice & vbTab

                        strSellChg = CDbl(temp.SellChg).ToString("#,##0.00")
                        strSellChg = PackString(strSellChg, PackText)
                        strData = strData & strSellChg & vbTab

                    End If


                    If Me.ColumnType = ColType.Last Then

                        strPL = CDbl(temp.ProfitLoss).ToString("#,##0.00")
                        strPL = PackString(strPL, PackText)
                        strData = strData & strPL & vbTab

                        strPerPL = CDbl(temp.ProfitLossPercent).ToString("#,##0.00")
                        strPerPL = PackString(strPerPL, PackText)
                        strData = strData & strPerPL & vbTab

                    ElseIf Me.ColumnType = ColType.Sell Then

                        strPL = CDbl(temp.SellPL).ToString("#,##0.00")
                        strPL = PackString(strPL, PackText)
                        strData = strData & strPL & vbTab

                        strPerPL = CDbl(temp.SellPerPL).ToString("#,##0.00")
                        strPerPL = PackString(strPerPL, PackText)
                        strData = strData & strPerPL & vbTab

                    End If

                    ' Lower and Upper may hold non-numeric text, which is printed as it is; only
                    ' numbers are reformatted.
                    Value = temp.Lower
                    If IsNumeric(Value) Then
                        Value = CDbl(Value).ToString("#,##0.00")
                    End If

                    Value = PackString(Value, PackText)
                    strData = strData & Value & vbTab

                    strUpper = temp.Upper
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
                    newstr2 = "VAT=" & dblVat.ToString("#,##0.00")
                    newstr2 = PackString(newstr2, PackText)
                    strData = strData & newstr2 & vbTab
                ElseIf col = 3 Then
                    ' Four decimals, the precision of the default 0.2578.
                    newstr2 = "CM=" & dblCM.ToString("#,##0.0000")
                    newstr2 = PackString(newstr2, PackText)
                    strData = strData & newstr2 & vbTab
                ElseIf col = 4 Then
                    Dim Total As Double = 0
                    ' Totals are recalculated before reading, so the report reflects the list as
                    ' it is now.
                    oListOfSymbols.CalTotalCost()
                    Total = oListOfSymbols.TotalCost

                    newstr2 = Total.ToString("#,##0.00")
                    newstr2 = PackString(newstr2, PackText)
                    strData = strData & newstr2 & vbTab
                ElseIf col = 8 Then
                    Dim Total As Double = 0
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

    Private Sub CalCulateTotal(ByVal txtQty As Decimal, ByVal txtPrice As Decimal)
        Try

            Dim oListOfSymbols_temp As clsSymbol
            Dim X As Decimal = intCurRow - 2

            oListOfSymbols_temp = oListOfSymbols.Symbols(CInt(X))

            Dim decPrice, decQty As Decimal
            decPrice = ChkVal(txtPrice)
            decQty = ChkVal(txtQty)

            ' A new buy quantity also becomes the sell quantity, overwriting any sell quantity
            ' entered before.
            oListOfSymbols_temp.Price = decPrice
            oListOfSymbols_temp.Qty = decQty
            oListOfSymbols_temp.SellQty = decQty
            oListOfSymbols.Symbols(CInt(X)) = oListOfSymbols_temp


            Dim strSellQty As String = ""
            strSellQty = oListOfSymbols_temp.SellQty
            If strSellQty = 0 Then
                strSellQty = ""
            End If
            If Me.eColumnType = ColType.Sell Then
                RefreshFontColor(oListOfSymbols_temp.Row, 7, GetCompareColor(0, oListOfSymbols_temp.SellChg))
                RefreshTextMatrix(oListOfSymbols_temp.Row, 7, oListOfSymbols_temp.SellChg)
            End If


            ' Both Last and Sell figures are recalculated, so either column mode shows current
            ' values for this row.
            oListOfSymbols.Symbols(CInt(X)).CalCulateLast(dblCM, dblVat)
            oListOfSymbols.Symbols(CInt(X)).CalCulateSell(dblCM, dblVat)

            ' Every total is recalculated after the row changes, but only the pair for the current
            ' mode is shown below.
            Dim TotalCost As Decimal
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
            RefreshFontColor(intCurRow, 3, oVolumeColor)
            RefreshFontColor(intCurRow, 4, oValueColor)
            RefreshTextMatrix(intCurRow, 3, decQty)
            RefreshTextMatrix(intCurRow, 4, oListOfSymbols_temp.Cost)

            RaiseEvent ItemChange(0, intCurRow - 2, _
                                    oListOfSymbols_temp.Symbol, _
                                    oListOfSymbols_temp.Price, _
                                    oListOfSymbols_temp.Qty, _
                                    oListOfSymbols_temp.SellPrice, _
                                    oListOfSymbols_temp.SellQty, _
                                    oListOfSymbols_temp.Lower, _
                                    oListOfSymbols_temp.Upper, Vat, CostMargin)

            Select Case eColumnType
                Case ColType.Last


                    Dim bColor As Color = GetCompareColor(0, oListOfSymbols_temp.ProfitLoss)

                    RefreshFontColor(intCurRow, 8, bColor)
                    RefreshTextMatrix(intCurRow, 8, oListOfSymbols_temp.ProfitLoss)

                    bColor = GetCompareColor(0, oListOfSymbols_temp.ProfitLossPercent)

                    RefreshFontColor(intCurRow, 9, bColor)
                    RefreshTextMatrix(intCurRow, 9, Format(CDbl(oListOfSymbols_temp.ProfitLossPercent), "#,##0.00"))

                    tstxtTotalPL.Text = Format(PLLast, "#,##0.00")
                    tstxtTotalPPL.Text = Format(PerPLLast, "#,##0.00")
                Case ColType.Sell


                    Dim bColor As Color = GetCompareColor(0, oListOfSymbols_temp.SellPL)

                    RefreshFontColor(intCurRow, 8, bColor)
                    RefreshTextMatrix(intCurRow, 8, oListOfSymbols_temp.SellPL)

                    bColor = GetCompareColor(0, oListOfSymbols_temp.SellPerPL)

                    RefreshFontColor(intCurRow, 9, bColor)
                    RefreshTextMatrix(intCurRow, 9, Format(CDbl(oListOfSymbols_temp.SellPerPL), "#,##0.00"))

                    tstxtTotalPL.Text = Format(PLSell, "#,##0.00")
                    tstxtTotalPPL.Text = Format(PerPLSell, "#,##0.00")

            End Select

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub CalCulateTotal", ex.Message)
        End Try
    End Sub

#End Region

#Region "CheckChangeValue"

    Private Sub CheckChangeValue(ByVal index As Decimal, ByVal Price As Decimal)
        Try
            Dim oListOfSymbols_temp As clsSymbol

            oListOfSymbols_temp = oListOfSymbols.Symbols(CInt(index))

            Dim ChangePort As Decimal

            ' Both branches give Last - Price, so PortChg is that difference whenever Price is not
            ' zero, and 0 otherwise; Last 12.50 against Price 12.00 gives 0.50.
            If oListOfSymbols_temp.Last >= Price And Price <> 0 Then
                ChangePort = oListOfSymbols_temp.Last - Price
            ElseIf oListOfSymbols_temp.Last <= Price And Price <> 0 Then
                ChangePort = oListOfSymbols_temp.Last - Price

            Else
                ChangePort = 0
            End If

            oListOfSymbols_temp.PortChg = ChangePort

            oListOfSymbols.Symbols(CInt(index)) = oListOfSymbols_temp

            Dim PortColor, ChangeColor As Color

            If Price <> 0 Then
                PortColor = GetCompareColor(0, ChangePort)
            Else
                PortColor = oNoChgColor
            End If

            ' Order matters: a zero Last, or no Prev and no Ipo to compare with, wins over the
            ' ceiling and floor checks, and the ceiling check wins over the floor check when both
            ' equal Last.
            If oListOfSymbols_temp.Last = 0 OrElse (((oListOfSymbols_temp.Prev = 0)) And oListOfSymbols_temp.Ipo = 0) Then
                ChangeColor = oNoChgColor
            ElseIf oListOfSymbols_temp.Last = oListOfSymbols_temp.Ceiling Then
                ChangeColor = oCeilingColor
            ElseIf oListOfSymbols_temp.Floor = oListOfSymbols_temp.Last Then
                ChangeColor = oFloorColor
            Else
                ChangeColor = GetCompareColor(0, oListOfSymbols_temp.Change)
            End If
            ' Only Last mode repaints these cells and recalculates the row; in Sell mode PortChg
            ' is stored but not shown.
            If eColumnType = ColType.Last Then

                RefreshFontColor(oListOfSymbols_temp.Row, 5, ChangeColor)
                RefreshFontColor(oListOfSymbols_temp.Row, 7, PortColor)
                RefreshTextMatrix(oListOfSymbols_temp.Row, 7, ChangePort)

                ' CalCulateTotal works on the symbol at intCurRow - 2, not on index, so this call
                ' only updates the right row when intCurRow already points at the grid row of
                ' index.
                CalCulateTotal(oListOfSymbols_temp.Qty, oListOfSymbols_temp.Price)
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub CheckChangeValue ", ex.Message)
        End Try
    End Sub

#End Region

#Region "CheckStepAgian"

    Private Sub CheckStepAgian()
        Try
            ' Row 0 jumps to 2, the first data row; any other row steps back one.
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

    Private Sub GetWebService(ByVal Symbol As String)
        Try
            Dim X As Double
            Dim oListOfSymbols_temp As clsSymbol
            Dim TempSymbol As String

            If Symbol = "" Then
                Exit Sub
            End If

            X = intCurRow - 2
            oListOfSymbols_temp = oListOfSymbols.Symbols(X)

            TempSymbol = oListOfSymbols_temp.Symbol
            ' A request is sent only when none is pending and the symbol differs from the row's
            ' own; FlagGetWs stays False afterwards, so later calls go to the price box until it
            ' is set back to True.
            If FlagGetWs = True AndAlso TempSymbol <> Symbol Then
                strSymbol = Symbol
                ' The call is asynchronous, so the row is not updated here; strSymbol keeps the
                ' symbol that was requested.
                WebService.ReturnValueAsync(m_KeyAuth, "034", Symbol)
                FlagGetWs = False
                RaiseEvent StartGetWs(Symbol, "SET")
            Else
                ' Same symbol, or a request still pending: editing moves on to the Price cell in
                ' column 2.
                ShowTextBox(tbPrice, intCurRow, 2)
            End If

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub GetWebService ", ex.Message)
        End Try
    End Sub

#End Region

#Region "SetArrText"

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

    Dim arrTextCol(11) As String
    Dim arrMinWidthColumn(12) As Double
    ''' <summary>
    ''' Column widths in percent of PictureBox1's width; index 0 is the "No." column.
    ''' </summary>
    Public arrColWidth() As Double = {0, 11, 10, 11, 15, 10, 10, 8.9, 12, 7.9, 7, 7}
    Public arrColName() As String = {"No.", "Symbol", "Price", "Qty", "Cost", "Last", "SellPrice", "PortChg", "P/L", "%P/L", "Lower", "Upper"}

    Dim FlagGetWs As Boolean = True

    Private oMsg As New TorneRel.Libraries.BroadcastMsg.Message

    Public dblVat As Double = 7
    Public dblCM As Double = 0.2578

    Dim m_KeyAuth As String = "YOUR_AUTH_KEY"


    Sub New()
        Try
            'This call is required by the Windows Form Designer.
            InitializeComponent()
            ' InitializeComponent must run first, as it creates the text boxes that are added to
            ' the lists below.
            oGridlist = New StockGridList
            oListOfSymbols = New clsListOfSymbols
            oTextBoxes = New List(Of TextBox)
            oToolStripTextBoxes = New List(Of ToolStripTextBox)
            oToolStripTextBoxes.Clear()
            oTextBoxes.Clear()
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

    Private Sub ResizePictureBox()
        Try
            Dim X As Double
            For K As Double = 1 To 11
                ' Percent to pixels: 15% of an 800 px box is 120 px, raised to
                ' arrMinWidthColumn(K) if that is larger. Column 0 is never resized.
                X = Math.Round((arrColWidth(K) * Me.PictureBox1.Width) / 100)
                If X < arrMinWidthColumn(K) Then X = arrMinWidthColumn(K)
                oGridlist.ColumnWidth(K) = X
            Next K
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub ResizePictureBox ", ex.Message)
        End Try

    End Sub

#End Region

#Region "Check AutoComplete "

    Private Function CheckInAutoComplete(ByVal text As String) As Boolean
        ' Returns True only for non-empty text found in the auto-complete source; empty text
        ' returns False, and unknown text falls through to the default False.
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
    ''' Row and Col are Byte, so only 0 to 255 fit; numeric values arrive as text through implicit
    ''' conversion.
    ''' </summary>
    Private Sub RefreshTextMatrix(ByVal Row As Byte, ByVal Col As Byte, ByVal value As String)
        Try
            Dim strOldValue As String
            Dim strNewValue As String
            strOldValue = oGridlist.TextMatrix(Row, Col)
            strNewValue = value

            If IsNumeric(strOldValue) Then
                strOldValue = CDbl(strOldValue).ToString("#,##0.00")
            End If

            If IsNumeric(strNewValue) Then
                strNewValue = CDbl(strNewValue).ToString("#,##0.00")
            End If

            GetDC()
            ' The cell is stored and then redrawn at once with gDC, read after GetDC().
            oGridlist.TextMatrix(Row, Col) = value
            oGridlist.DrawCell(Row, Col, gDC)
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub RefreshTextMatrix ", ex.Message)
        End Try
    End Sub


End Class

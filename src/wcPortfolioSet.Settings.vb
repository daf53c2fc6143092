' Holds the portfolio grid control's settings and the helpers that re-apply them. The connection
' setters copy the URL, proxy, timeout, keep-alive, SOAP and HTTP versions to both web-service
' clients, load_ws and WebService, so the two stay in step. The display setters only store the
' value until bLoaded is set. After that, each one re-runs the matching Set… routine and repaints
' PictureBox1. The private routines walk oListOfSymbols by list index and use each symbol's Row to
' address grid cells. They recompute cost and profit/loss when VAT or commission changes, check
' quantity text, derive a sell price from a target percentage, and place an editing TextBox over a
' cell.
Partial Public Class wcPortfolioSet
    Inherits System.Windows.Forms.UserControl

    Public Property URL() As String
        Get
            Return strUrl
        End Get
        Set(ByVal value As String)
            strUrl = value
            ' The same address goes to both clients, so loading calls and other service calls
            ' reach one endpoint.
            load_ws.Url = strUrl
            WebService.Url = strUrl
        End Set
    End Property

    Public WriteOnly Property SetIProxy() As System.Net.WebProxy
        Set(ByVal value As System.Net.WebProxy)
            ' Unlike the setters below, this one does not check either client for Nothing.
            WebService.Proxy = value
            load_ws.Proxy = value
        End Set
    End Property

    Public WriteOnly Property SetMyTimeOut() As Integer
        Set(ByVal value As Integer)
            ' Each client is checked on its own, so a timeout set before a client exists is
            ' skipped for that client only.
            If WebService IsNot Nothing Then
                WebService.Timeout = value
            End If
            If load_ws IsNot Nothing Then
                load_ws.Timeout = value
            End If
        End Set
    End Property

    Public WriteOnly Property SetMyKeepAlive() As Boolean
        Set(ByVal value As Boolean)
            If WebService IsNot Nothing Then
                WebService.MyKeepAlive = value
            End If
            If load_ws IsNot Nothing Then
                load_ws.MyKeepAlive = value
            End If
        End Set
    End Property

    Public WriteOnly Property SetMySoapVersion() As System.Web.Services.Protocols.SoapProtocolVersion
        Set(ByVal value As System.Web.Services.Protocols.SoapProtocolVersion)
            If WebService IsNot Nothing Then
                WebService.SoapVersion = value
            End If
            If load_ws IsNot Nothing Then
                load_ws.SoapVersion = value
            End If
        End Set
    End Property

    Public WriteOnly Property SetMyHttpVersion() As System.Version
        Set(ByVal value As System.Version)
            If WebService IsNot Nothing Then
                WebService.MyHttpVersion = value
            End If
            If load_ws IsNot Nothing Then
                load_ws.MyHttpVersion = value
            End If
        End Set
    End Property

    Public Property KeyAuth() As String
        Get
            Return m_KeyAuth
        End Get
        Set(ByVal value As String)
            ' Only stores the key; nothing in this file sends it to the clients.
            If m_KeyAuth <> value Then
                m_KeyAuth = value
            End If
        End Set
    End Property

    Public Property Rows() As Double
        Get
            Return m_Rows
        End Get
        Set(ByVal value As Double)
            ' The new count is always stored, but the symbol list is built only while it is empty.
            ' A later change of Rows does not add or remove symbols.
            m_Rows = value
            If oListOfSymbols.Symbols.Count = 0 Then
                For r As Double = 0 To m_Rows - 1
                    Dim obj As New clsSymbol
                    ' Grid rows start at 2, so Row is the list index plus 2. For Rows = 3 the
                    ' symbols get Rows 2, 3 and 4, and Row - 2 turns a grid row back into its
                    ' index.
                    obj.Row = r + 2
                    oListOfSymbols.Symbols.Add(obj)
                Next
            End If
        End Set
    End Property

    Public Property AutoComplete() As Boolean
        Get
            Return bAutoComplete
        End Get
        Set(ByVal value As Boolean)
            ' Setting the same value again does nothing. Before the control is loaded the flag is
            ' only stored, and no auto-complete setup runs.
            If bAutoComplete <> value Then
                bAutoComplete = value
                If bLoaded Then
                    initialAutoComplete()
                End If
            End If
        End Set
    End Property

    Public Property BgColor() As Color
        Get
            Return oBgColor
        End Get
        Set(ByVal value As Color)
            If oBgColor <> value Then
                oBgColor = value
                If bLoaded Then
                    ' VisibleControl runs before each Set… routine here and in the other display
                    ' setters, and PictureBox1 is refreshed last so the new colour appears.
                    VisibleControl()
                    SetBgColor()
                    PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property

    Public Property GridColor() As Color
        Get
            Return oGridColor
        End Get
        Set(ByVal value As Color)
            If oGridColor <> value Then
                oGridColor = value
                If bLoaded Then
                    VisibleControl()
                    SetGridColor()
                    PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property

    Public Property FontSize() As Double
        Get
            Return intFontSize
        End Get
        Set(ByVal value As Double)
            If intFontSize <> value Then
                intFontSize = value
                If bLoaded Then
                    VisibleControl()
                    SetFontSize()
                    ' A new font size changes how wide text is, so the minimum column widths and
                    ' the picture box size are worked out again before the repaint.
                    SetMinColumnWidth()
                    ResizePictureBox()
                    PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property

    Public Property FontName() As String
        Get
            Return strFontName
        End Get
        Set(ByVal value As String)
            If strFontName <> value Then
                strFontName = value
                If bLoaded Then
                    VisibleControl()
                    SetFontName()
                    ' The same layout steps as FontSize, because a different font also changes
                    ' text widths.
                    SetMinColumnWidth()
                    ResizePictureBox()
                    PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property

    Public Property UpColor() As Color
        Get
            Return oUpColor
        End Get
        Set(ByVal value As Color)
            If oUpColor <> value Then
                oUpColor = value
                If bLoaded Then
                    VisibleControl()
                    ' Up, no-change and down colours only affect text colour, so these setters
                    ' call SetFontColor and do not resize or refresh PictureBox1.
                    SetFontColor()
                End If
            End If
        End Set
    End Property

    Public Property NoChgColor() As Color
        Get
            Return oNoChgColor
        End Get
        Set(ByVal value As Color)
            If oNoChgColor <> value Then
                oNoChgColor = value
                If bLoaded Then
                    VisibleControl()
                    SetFontColor()
                End If
            End If
        End Set
    End Property

    Public Property DownColor() As Color
        Get
            Return oDownColor
        End Get
        Set(ByVal value As Color)
            If oDownColor <> value Then
                oDownColor = value
                If bLoaded Then
                    VisibleControl()
                    SetFontColor()
                End If
            End If
        End Set
    End Property

    Private Sub SetValueColor()
        Dim intValue As Byte
        ' Runs from grid row 2 through oGridlist.Rows inclusive. Every row gets the Cost colour,
        ' but Price is skipped on the last row.
        For intValue = 2 To oGridlist.Rows
            If intValue <> oGridlist.Rows Then
                RefreshFontColor(intValue, idx.Price, oValueColor)
            End If
            RefreshFontColor(intValue, idx.Cost, oValueColor)
        Next
    End Sub

    Private Sub SetNormalColor()
        Dim intRow As Byte

        Try
            ' Rows whose Symbol is empty are skipped, so unused rows keep their colours.
            For intCalRow As Byte = 0 To m_Rows - 1
                Dim objInfo = oListOfSymbols.Symbols(intCalRow)
                If objInfo.Symbol <> "" Then
                    intRow = objInfo.Row

                    RefreshFontColor(intRow, idx.Upper, oNormalColor)
                    RefreshFontColor(intRow, idx.Lower, oNormalColor)
                    ' The SellPrice cell is recoloured only while the sell column type is shown.
                    If eColumnType = ColType.Sell Then
                        RefreshFontColor(intRow, idx.SellPrice, oNormalColor)
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any exception is passed on through SendErrorMsg with the routine name and is not
            ' rethrown.
            RaiseEvent SendErrorMsg("Sub SetNormalColor ", ex.Message)
        End Try

    End Sub

    Private Sub SetFontColor()
        Dim oColor As Color
        Try
            ' Colours are chosen per symbol from its stored values; cell text is not changed here.
            For intCalRow As Byte = 0 To m_Rows - 1
                Dim objInfo = oListOfSymbols.Symbols(intCalRow)
                If objInfo.Symbol <> "" Then
                    Dim intRow As Byte = objInfo.Row
                    Select Case eColumnType
                        Case ColType.Last
                            Dim dblPortChg As Double = objInfo.PortChg
                            ' Each change or profit/loss cell is coloured through GetCompareColor,
                            ' with 0 as the first argument and the value as the second.
                            oColor = GetCompareColor(0, dblPortChg)
                            RefreshFontColor(intRow, idx.PortChg, oColor)
                            ' Checked in order: the no-change colour wins when Last is 0, or when
                            ' both Prev and Ipo are 0. Next come the ceiling and floor colours.
                            ' Only then does the sign of Change decide. A Last equal to Ceiling
                            ' never reaches the Change test.
                            If objInfo.Last = 0 OrElse (objInfo.Prev = 0 AndAlso objInfo.Ipo = 0) Then
                                oColor = oNoChgColor
                            ElseIf objInfo.Last = objInfo.Ceiling Then
                                oColor = oCeilingColor
                            ElseIf objInfo.Last = objInfo.Floor Then
                                oColor = oFloorColor
                            Else
                                oColor = GetCompareColor(0, objInfo.Change)
                            End If
                            RefreshFontColor(intRow, idx.Symbol, oColor)
                            RefreshFontColor(intRow, idx.Last, oColor)
                            Dim dblPL As Double = objInfo.ProfitLoss
                            oColor = GetCompareColor(0, dblPL)
                            RefreshFontColor(intRow, idx.PL, oColor)
                            Dim dblPerPL As Double = objInfo.ProfitLossPercent
                            oColor = GetCompareColor(0, dblPerPL)
                            RefreshFontColor(intRow, idx.PerPL, oColor)

                            ' The Last totals are recalculated inside the loop, once for each
                            ' non-empty symbol.
                            oListOfSymbols.CalToTalPLLast()
                            oListOfSymbols.CalToTalperPLLast()
                        Case ColType.Sell
                            ' In sell mode the change cell shows SellChg, which is the sell price
                            ' minus the cost price.
                            RefreshFontColor(objInfo.Row, idx.PortChg, GetCompareColor(0, objInfo.SellChg))
                            Dim dblSellPL As Double = objInfo.SellPL
                            oColor = GetCompareColor(0, dblSellPL)
                            RefreshFontColor(intRow, idx.PL, oColor)
                            Dim dblPerPL As Double = objInfo.SellPerPL
                            oColor = GetCompareColor(0, dblPerPL)
                            RefreshFontColor(intRow, idx.PerPL, oColor)

                            oListOfSymbols.CalToTalPLSell()
                            oListOfSymbols.CalToTalperPLSell()
                    End Select
                End If
            Next
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetFontColor ", ex.Message)
        End Try
    End Sub

    Private Sub SetVolumeColor()
        Dim intValue As Byte
        Try
            ' The loop ends at oGridlist.Rows, but the Qty cell of the last row is never
            ' recoloured.
            For intValue = 2 To oGridlist.Rows
                If intValue <> oGridlist.Rows Then
                    RefreshFontColor(intValue, idx.Qty, oVolumeColor)
                End If
            Next
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetVolumeColor ", ex.Message)
        End Try
    End Sub

    Private Sub ChangedVat()
        Dim ofColor As Color
        Dim dblCost As Double
        Dim dblTotalPerPLLast As Double
        Dim dblTotalPLLast As Double
        Dim dblTotalPerPLSell As Double
        Dim dblTotalPLSell As Double

        Dim dblRow As Double
        Try
            ' Does nothing until FlagGetWs is set, so the grid is not touched before its data is
            ' available.
            If Not FlagGetWs Then Exit Sub

            For intCalRow As Byte = 0 To m_Rows - 1
                Dim objInfo = oListOfSymbols.Symbols(intCalRow)
                If objInfo.Symbol <> "" Then

                    dblRow = objInfo.Row

                    ' Both the Last and Sell figures are recomputed with the current commission
                    ' and VAT. The item is then written back to its slot in the list.
                    oListOfSymbols.Symbols(intCalRow).CalCulateLast(dblCM, dblVat)
                    oListOfSymbols.Symbols(intCalRow).CalCulateSell(dblCM, dblVat)
                    oListOfSymbols.Symbols(intCalRow) = objInfo
                    ' The first two event arguments are 0 and an empty string. CalCulateNewPrice
                    ' passes Row - 2 in the second place instead.
                    RaiseEvent ItemChange(0, "", objInfo.Symbol, objInfo.Price, objInfo.Qty, objInfo.SellPrice, objInfo.SellQty, objInfo.Lower, objInfo.Upper, Vat, CostMargin)

                    RefreshFontColor(dblRow, idx.Cost, oValueColor)
                    ' Cost changes with VAT in both column types, so it is rewritten for every
                    ' non-empty row.
                    RefreshTextMatrix(dblRow, idx.Cost, objInfo.Cost)
                    Select Case eColumnType
                        Case ColType.Last
                            ofColor = GetCompareColor(0, objInfo.ProfitLoss)
                            RefreshFontColor(dblRow, idx.PL, ofColor)
                            RefreshTextMatrix(dblRow, idx.PL, objInfo.ProfitLoss)

                            ofColor = GetCompareColor(0, objInfo.ProfitLossPercent)
                            RefreshFontColor(dblRow, idx.PerPL, ofColor)
                            ' Percentages are shown to two decimals, for example 3.456 as "3.46".
                            ' The PL cell gets the raw value.
                            RefreshTextMatrix(dblRow, idx.PerPL, Format(CDbl(objInfo.ProfitLossPercent), "#,##0.00"))
                        Case ColType.Sell
                            ofColor = GetCompareColor(0, objInfo.SellPL)
                            RefreshFontColor(dblRow, idx.PL, ofColor)
                            RefreshTextMatrix(dblRow, idx.PL, objInfo.SellPL)

                            ofColor = GetCompareColor(0, objInfo.SellPerPL)
                            RefreshFontColor(dblRow, idx.PerPL, ofColor)
                            RefreshTextMatrix(dblRow, idx.PerPL, Format(CDbl(objInfo.SellPerPL), "#,##0.00"))
                    End Select

                End If
            Next
            ' All five totals are recalculated, but only the pair for the current eColumnType
            ' reaches the toolbar boxes.
            oListOfSymbols.CalTotalCost()
            dblCost = oListOfSymbols.TotalCost

            oListOfSymbols.CalToTalPLLast()
            dblTotalPLLast = oListOfSymbols.TotalPLLast

            oListOfSymbols.CalToTalperPLLast()
            dblTotalPerPLLast = oListOfSymbols.TotaPerPLLast

            oListOfSymbols.CalToTalPLSell()
            dblTotalPLSell = oListOfSymbols.TotalPLSell

            oListOfSymbols.CalToTalperPLSell()
            dblTotalPerPLSell = oListOfSymbols.TotalPerPLSell

            ' "#,##0.00" adds thousands separators and two decimals, so 1234.5 shows as
            ' "1,234.50".
            tstxtTotalCost.Text = Format(dblCost, "#,##0.00")
            Select Case eColumnType
                Case ColType.Last
                    tstxtTotalPL.Text = Format(dblTotalPLLast, "#,##0.00")
                    tstxtTotalPPL.Text = Format(dblTotalPerPLLast, "#,##0.00")
                Case ColType.Sell
                    tstxtTotalPL.Text = Format(dblTotalPLSell, "#,##0.00")
                    tstxtTotalPPL.Text = Format(dblTotalPerPLSell, "#,##0.00")
            End Select
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub ChangedVat ", ex.Message)
        End Try

    End Sub

    Private Sub ChangedCM()
        Dim ofColor As Color
        Dim dblTotalPerPLLast As Double
        Dim dblTotalPLLast As Double
        Dim dblCost As Double
        Dim dblTotalPerPLSell As Double
        Dim dblTotalPLSell As Double
        Dim dblRow As Double
        Try
            ' Follows the same steps as ChangedVat. Both recompute with dblCM and dblVat together,
            ' so either change produces the same result.
            If Not FlagGetWs Then Exit Sub

            For intCalRow As Byte = 0 To m_Rows - 1
                Dim objInfo = oListOfSymbols.Symbols(intCalRow)
                If objInfo.Symbol <> "" Then


                    dblRow = objInfo.Row
                    ' Last and Sell are both recomputed even though only one column type is on
                    ' screen, so switching types shows current values.
                    oListOfSymbols.Symbols(intCalRow).CalCulateLast(dblCM, dblVat)
                    oListOfSymbols.Symbols(intCalRow).CalCulateSell(dblCM, dblVat)
                    oListOfSymbols.Symbols(intCalRow) = objInfo
                    RaiseEvent ItemChange(0, "", objInfo.Symbol, objInfo.Price, objInfo.Qty, objInfo.SellPrice, objInfo.SellQty, objInfo.Lower, objInfo.Upper, Vat, CostMargin)

                    RefreshFontColor(dblRow, idx.Cost, oValueColor)
                    RefreshTextMatrix(dblRow, idx.Cost, objInfo.Cost)
                    Select Case eColumnType
                        Case ColType.Last
                            ofColor = GetCompareColor(0, objInfo.ProfitLoss)
                            RefreshFontColor(dblRow, idx.PL, ofColor)
                            RefreshTextMatrix(dblRow, idx.PL, objInfo.ProfitLoss)

                            ofColor = GetCompareColor(0, objInfo.ProfitLossPercent)
                            RefreshFontColor(dblRow, idx.PerPL, ofColor)
                            RefreshTextMatrix(dblRow, idx.PerPL, Format(CDbl(objInfo.ProfitLossPercent), "#,##0.00"))
                        Case ColType.Sell
                            ofColor = GetCompareColor(0, objInfo.SellPL)
                            RefreshFontColor(dblRow, idx.PL, ofColor)
                            RefreshTextMatrix(dblRow, idx.PL, objInfo.SellPL)

                            ofColor = GetCompareColor(0, objInfo.SellPerPL)
                            RefreshFontColor(dblRow, idx.PerPL, ofColor)
                            RefreshTextMatrix(dblRow, idx.PerPL, Format(CDbl(objInfo.SellPerPL), "#,##0.00"))
                    End Select
                End If
            Next
            ' Totals are taken after the loop, so every row has its recalculated Cost and
            ' profit/loss before they are summed.
            oListOfSymbols.CalTotalCost()
            dblCost = oListOfSymbols.TotalCost

            oListOfSymbols.CalToTalPLLast()
            dblTotalPLLast = oListOfSymbols.TotalPLLast

            oListOfSymbols.CalToTalperPLLast()
            dblTotalPerPLLast = oListOfSymbols.TotaPerPLLast

            oListOfSymbols.CalToTalPLSell()
            dblTotalPLSell = oListOfSymbols.TotalPLSell

            oListOfSymbols.CalToTalperPLSell()
            dblTotalPerPLSell = oListOfSymbols.TotalPerPLSell

            tstxtTotalCost.Text = Format(dblCost, "#,##0.00")
            Select Case eColumnType
                Case ColType.Last
                    tstxtTotalPL.Text = Format(dblTotalPLLast, "#,##0.00")
                    tstxtTotalPPL.Text = Format(dblTotalPerPLLast, "#,##0.00")
                Case ColType.Sell
                    tstxtTotalPL.Text = Format(dblTotalPLSell, "#,##0.00")
                    tstxtTotalPPL.Text = Format(dblTotalPerPLSell, "#,##0.00")
            End Select

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub ChangedCM ", ex.Message)
        End Try


    End Sub

    Private Sub ShowMsgBoxAlert(ByVal oSymbol As clsSymbol)
        Try
            ' The warning quotes the raw text of tbQty, not a parsed number.
            MessageBox.Show("The quantity " & tbQty.Text & " entered for " & oSymbol.Symbol & " was not accepted.", "Portfolio SET", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub ShowMsgBoxAlert", ex.Message)
        End Try
    End Sub

    Private Function IsValidFormData(ByVal oSymbol As clsSymbol) As Boolean
        Dim pvtResult As Boolean
        Dim pvtIsNumber As Boolean
        Try
            ' Whole numbers without a dot go here, and this branch returns at once. "100" sets Qty
            ' to 100 and returns True. "-5" shows the warning and returns False.
            If IsNumeric(tbQty.Text) AndAlso InStr(tbQty.Text, ".") <= 0 Then
                If CDbl(tbQty.Text) >= 0 Then
                    oSymbol.Qty = CInt(tbQty.Text)
                    pvtResult = True
                Else
                    ShowMsgBoxAlert(oSymbol)
                End If
                Return pvtResult
            ElseIf IsNumeric(tbQty.Text) Then
                ' Only the text after the first dot is checked. An empty part, as in "100.", is
                ' replaced by 0, so "100." counts as whole.
                Dim strFraction As String = Split(tbQty.Text, ".")(1)
                If strFraction = "" Then strFraction = 0

                If IsNumeric(strFraction) Then
                    ' A zero fraction passes: "100.00" sets Qty to 100. pvtIsNumber is set before
                    ' the sign check, so "-3.0" shows the warning only once, inside this branch.
                    If CDbl(strFraction) = 0 Then
                        pvtIsNumber = True
                        If CDbl(tbQty.Text) >= 0 Then
                            oSymbol.Qty = CInt(tbQty.Text)
                            pvtResult = True
                        Else
                            ShowMsgBoxAlert(oSymbol)
                        End If
                    End If
                End If
            End If
            ' Non-numeric text such as "abc", or a real fraction such as "100.5", leaves
            ' pvtIsNumber False. Those cases get the warning here and return False.
            If Not pvtIsNumber Then ShowMsgBoxAlert(oSymbol)

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Function IsValidFormData", ex.Message)
        End Try
        ' Qty on the symbol changes only when True is returned.
        Return pvtResult
    End Function


    Private Sub CalCulateNewPrice(ByVal newPerPL As Double, ByVal index As Byte)
        Dim dblNewPrice As Double
        Dim oSymbol As clsSymbol
        Dim pvtColor As Color
        Try


            oSymbol = oListOfSymbols.Symbols(index)
            ' The target sell percentage is stored first, because the symbol's own
            ' CalCulateNewPrice works out the price from it together with commission and VAT.
            oSymbol.SellPerPL = newPerPL
            dblNewPrice = oListOfSymbols.Symbols(index).CalCulateNewPrice(dblCM, dblVat)
            oSymbol.SellPrice = dblNewPrice
            ' For example, Price 10 with a new sell price of 10.5 gives SellChg 0.5.
            oSymbol.SellChg = oSymbol.SellPrice - oSymbol.Price
            oListOfSymbols.Symbols(index) = oSymbol
            ' The sell totals are updated with the new price before ItemChange is raised.
            CalCulateTotalSell(oSymbol.SellQty, oSymbol.SellPrice)
            RaiseEvent ItemChange(0, oSymbol.Row - 2, oSymbol.Symbol, oSymbol.Price, oSymbol.Qty, oSymbol.SellPrice, oSymbol.SellQty, oSymbol.Lower, oSymbol.Upper, Vat, CostMargin)
            ' Rounds the price to two decimals for the grid, for example 10.456 becomes 10.46. The
            ' SellPrice on the symbol keeps full precision.
            dblNewPrice = dblNewPrice.ToString("#,##0.00")

            RefreshFontColor(oSymbol.Row, idx.SellPrice, oNormalColor)
            RefreshTextMatrix(oSymbol.Row, idx.SellPrice, dblNewPrice)

            ' The change column shows SellChg only in sell mode, matching SetFontColor.
            If eColumnType = ColType.Sell Then
                RefreshFontColor(oSymbol.Row, idx.PortChg, GetCompareColor(0, oSymbol.SellChg))
                RefreshTextMatrix(oSymbol.Row, idx.PortChg, Format(oSymbol.SellChg, "#,##0.00"))
            End If

            pvtColor = GetCompareColor(0, oSymbol.SellPerPL)
            RefreshFontColor(oSymbol.Row, idx.PerPL, pvtColor)
            RefreshTextMatrix(oSymbol.Row, idx.PerPL, Format(CDbl(oSymbol.SellPerPL), "#,##0.00"))

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub CalCulateNewPrice ", ex.Message)
        End Try
    End Sub

    Private Sub ShowTextBox(ByRef TextBox As TextBox, ByVal Row As Double, ByVal Col As Double)
        Try
            Dim strCell As String
            Dim x, y As Double
            ' The editor only appears once FlagGetWs is set.
            If FlagGetWs Then
                TextBox.Clear()

                strCell = oGridlist.TextMatrix(Row, Col)

                ' A cell that ChkVal rates as 0 opens as an empty box, so the user types a new
                ' value instead of editing a zero.
                If ChkVal(strCell) = 0 Then
                    TextBox.Text = ""
                Else
                    TextBox.Text = strCell
                End If
                ' The selection length is set from the cell text, even when the box is left empty.
                TextBox.SelectionLength = Len(strCell)

                x = oGridlist.GetCellLeft(Row, Col)
                y = oGridlist.GetCellTop(Row, Col)

                ' The box is placed on the cell's left and top and made as wide as its column,
                ' then focused so typing goes straight to it.
                TextBox.Left = x
                TextBox.Top = y
                TextBox.Width = oGridlist.ColumnWidth(Col)
                TextBox.Visible = True
                TextBox.Focus()
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub ShowTextBox ", ex.Message)
        End Try
    End Sub

    Private Sub RefreshBgColor(ByVal Row As Double, ByVal Col As Double, ByVal Color As Color)
        ' Redraws only when the colour actually changes, which avoids needless cell painting.
        If oGridlist.BackColorMatrix(Row, Col) <> Color Then
            ' GetDC is called before the colour is set, and DrawCell then paints the cell through
            ' gDC.
            Call GetDC()
            oGridlist.BackColorMatrix(Row, Col) = Color
            oGridlist.DrawCell(Row, Col, gDC)
        End If
    End Sub

End Class

' Event handlers for a portfolio grid control: they load price replies from a web service into the
' symbols held in oListOfSymbols, recalculate each symbol and the toolbar totals, and repaint the
' matching grid rows. Grid row numbers and symbol positions are tied through intCurRow, where data
' rows start at 2, and through each symbol's Row property. eColumnType switches the grid between
' Last and Sell modes, and FlagGetWs, set once a reply completes, decides whether a dragged symbol
' may start a new lookup. MouseOver and MouseLeave take turns through ToolTip1.Active, so hover
' handling runs once per enter and leave cycle.
Partial Public Class wcPortfolioSet
    Inherits System.Windows.Forms.UserControl

    'Index เลขแถว : symbol
    'Price : ราคา
    'Qty :: ขนาด OS
    'Last: ราคา By Last
    'Lower : market_list(5) Bid
    'Upper : market_list(6) offer

    Private Sub tbPerPL_KeyPress(sender As Object, e As KeyPressEventArgs) Handles PerProfitLossTextBox.KeyPress
        ' The edit box commits only on Enter, only in Sell mode and only while it is showing.
        Try
            If Asc(e.KeyChar) = Keys.Enter Then
                If eColumnType = ColType.Sell Then
                    If PerProfitLossTextBox.Visible Then
                        Dim strPerPL As String = PerProfitLossTextBox.Text
                        PerProfitLossTextBox.Visible = False
                        ' Grid rows 0 and 1 come before the data, so row 2 maps to symbol 0. The
                        ' result is a Byte, so a row below 2 throws here and the Catch reports it.
                        Dim i As Byte = intCurRow - 2

                        Dim Symbol As clsSymbol = oListOfSymbols.Symbols.Item(i)

                        ' A new price is worked out only for numeric text that differs from the
                        ' stored sell percentage. For example, typing 5 when SellPerPL is 3.5
                        ' calls CalCulateNewPrice(5, i).
                        If strPerPL <> "" AndAlso IsNumeric(strPerPL) AndAlso Convert.ToDouble(Symbol.SellPerPL) <> CDbl(strPerPL) Then
                            oListOfSymbols.Symbols.Item(i) = Symbol
                            CalCulateNewPrice(CDbl(strPerPL), i)
                        Else
                            ' On empty, non-numeric or unchanged input, the box is cleared and the
                            ' cell gets back its stored value and sign colour.
                            PerProfitLossTextBox.Text = ""
                            RefreshFontColor(intCurRow, idx.PerPL, GetCompareColor(0, Convert.ToDouble(Symbol.SellPerPL)))
                            RefreshTextMatrix(intCurRow, idx.PerPL, Format(Convert.ToDouble(Symbol.SellPerPL), "#,##0.00"))
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub tbPerPL_KeyPress", ex.Message)
        End Try


    End Sub

    Private Sub load_ws_ReturnValueCompleted(ByVal sender As Object, ByVal e As TorneRel.Libraries.WebService.wsRef.ReturnValueCompletedEventArgs) Handles load_ws.ReturnValueCompleted
        Try
            Dim arrSplit() As String
            Dim _Symbol As clsSymbol
            Dim IndexRow As Byte
            Dim bColor As Color
            ' Reading e.Result can throw, for example when the call failed. That case is treated
            ' as an empty reply.
            Dim strResult As String
            Try
                strResult = e.Result
            Catch ex As Exception
                strResult = ""
            End Try
            ' Exit Sub still runs the Finally block, so LoadComplete is raised and FlagGetWs is
            ' set even when there is no data.
            If strResult = "" Then Exit Sub
            ' The reply has one "|" segment per symbol, in list order. If there are fewer segments
            ' than symbols, the index throws, the loop stops, and the totals are not updated.
            arrSplit = Split(strResult, "|")

            oGridlist.SetDefaultScrollBar()
            ' An empty segment leaves that symbol and its grid row as they were.
            For i As Byte = 0 To oListOfSymbols.Symbols.Count - 1
                _Symbol = oListOfSymbols.Symbols.Item(i)
                If arrSplit(i) <> "" Then


                    IndexRow = _Symbol.Row ' ตำแหน่งที่เอาข้อมูลไปลงตาราง เพื่อง่ายในการเขียนโค้ด
                    ' Fields are Last;Change;Ceiling;Floor;Ipo;Prev. For example,
                    ' "12.5;0.3;15;9;0;12.2" gives Last 12.5, Change 0.3, Ceiling 15, Floor 9, Ipo
                    ' 0, Prev 12.2.
                    Dim strTemp() As String = Split(arrSplit(i), ";")
                    _Symbol.Last = ChkVal(strTemp(0))
                    _Symbol.Change = ChkVal(strTemp(1))
                    _Symbol.Ceiling = ChkVal(strTemp(2))
                    _Symbol.Floor = ChkVal(strTemp(3))
                    ' Ipo and Prev are optional. A reply with only four fields keeps their earlier
                    ' values.
                    Try
                        _Symbol.Ipo = ChkVal(strTemp(4))
                        _Symbol.Prev = ChkVal(strTemp(5))
                    Catch ex8 As Exception
                    End Try

                    oListOfSymbols.Symbols.Item(i) = _Symbol
                    ' Last and sell figures are recomputed with the current commission and VAT
                    ' before any of them is shown.
                    oListOfSymbols.Symbols.Item(i).CalCulateLast(dblCM, dblVat)
                    oListOfSymbols.Symbols.Item(i).CalCulateSell(dblCM, dblVat)

                    oGridlist.TextMatrix(IndexRow, idx.Symbol) = _Symbol.Symbol
                    oGridlist.ForeColorMatrix(IndexRow, idx.Price) = oValueColor
                    oGridlist.TextMatrix(IndexRow, idx.Price) = _Symbol.Price
                    oGridlist.ForeColorMatrix(IndexRow, idx.Qty) = oVolumeColor
                    oGridlist.TextMatrix(IndexRow, idx.Qty) = _Symbol.Qty
                    oGridlist.ForeColorMatrix(IndexRow, idx.Cost) = oValueColor
                    oGridlist.TextMatrix(IndexRow, idx.Cost) = _Symbol.Cost

                    ' The neutral colour is chosen first, when there is no last price or no
                    ' reference price. Ceiling and floor colours come next. Otherwise the colour
                    ' follows the sign of Change against 0.
                    If _Symbol.Last = 0 OrElse (_Symbol.Prev = 0 AndAlso _Symbol.Ipo = 0) Then
                        bColor = oNoChgColor

                    ElseIf _Symbol.Last = _Symbol.Ceiling Then
                        bColor = oCeilingColor

                    ElseIf _Symbol.Last = _Symbol.Floor Then
                        bColor = oFloorColor
                    Else

                        bColor = GetCompareColor(0, _Symbol.Change)
                    End If
                    ' The Last cell is underlined. MouseOver shows a hand cursor over it in Last
                    ' mode.
                    oGridlist.TextUnderlineMatrix(IndexRow, idx.Last) = True

                    oGridlist.ForeColorMatrix(IndexRow, idx.Last) = bColor

                    oGridlist.ForeColorMatrix(IndexRow, idx.Symbol) = bColor
                    oGridlist.TextMatrix(IndexRow, idx.Last) = _Symbol.Last

                    bColor = GetCompareColor(0, _Symbol.PortChg)
                    oGridlist.ForeColorMatrix(IndexRow, idx.PortChg) = bColor
                    oGridlist.TextMatrix(IndexRow, idx.PortChg) = _Symbol.PortChg

                    oGridlist.ForeColorMatrix(IndexRow, idx.SellPrice) = oNormalColor
                    oGridlist.TextMatrix(IndexRow, idx.SellPrice) = _Symbol.SellPrice

                    ' In Sell mode the PortChg column is written again with the sell change,
                    ' replacing the value just set above.
                    If eColumnType = ColType.Sell Then
                        bColor = GetCompareColor(0, _Symbol.SellChg)
                        oGridlist.ForeColorMatrix(IndexRow, idx.PortChg) = bColor
                        oGridlist.TextMatrix(IndexRow, idx.PortChg) = _Symbol.SellChg
                    End If
                    bColor = GetCompareColor(0, Convert.ToDouble(_Symbol.ProfitLoss))
                    oGridlist.ForeColorMatrix(IndexRow, idx.PL) = bColor
                    oGridlist.TextMatrix(IndexRow, idx.PL) = _Symbol.ProfitLoss

                    bColor = GetCompareColor(0, Convert.ToDouble(_Symbol.ProfitLossPercent))
                    oGridlist.ForeColorMatrix(IndexRow, idx.PerPL) = bColor
                    oGridlist.TextMatrix(IndexRow, idx.PerPL) = Format(Convert.ToDouble(_Symbol.ProfitLossPercent), "#,##0.00")
                    oGridlist.ForeColorMatrix(IndexRow, idx.Lower) = oNormalColor
                    oGridlist.TextMatrix(IndexRow, idx.Lower) = _Symbol.Lower
                    oGridlist.ForeColorMatrix(IndexRow, idx.Upper) = oNormalColor
                    oGridlist.TextMatrix(IndexRow, idx.Upper) = _Symbol.Upper

                End If
            Next
            ' Each Cal method fills the total that is read right after it, so each call must come
            ' before its read.
            oListOfSymbols.CalTotalCost()
            Dim dblTotalCost As Double = Convert.ToDouble(oListOfSymbols.TotalCost)
            tstxtTotalCost.Text = Format(dblTotalCost, "#,##0.00")
            oListOfSymbols.CalToTalPLLast()
            Dim dblPL As Double = Convert.ToDouble(oListOfSymbols.TotalPLLast)
            tstxtTotalPL.Text = Format(dblPL, "#,##0.00")

            oListOfSymbols.CalToTalperPLLast()
            Dim dblPerPL As Double = Convert.ToDouble(oListOfSymbols.TotaPerPLLast)
            tstxtTotalPPL.Text = Format(dblPerPL, "#,##0.00")
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub load_ws_ReturnValueCompleted ", ex.Message)
        Finally
            RaiseEvent LoadComplete("", "SET")
            ' A completed reply, with or without data, enables drag lookups again in
            ' GetWsFromDragSymbol.
            FlagGetWs = True
            ' The picture box is repainted and focused only after the control has finished
            ' loading.
            If bLoaded Then

                PictureBox1.Refresh()
                PictureBox1.Focus()
            End If
        End Try
    End Sub

    Private Sub oGridlist_MouseLeave(ByVal Row As Long, ByVal Col As Long) Handles oGridlist.MouseLeave
        Try
            ' Listeners are told the pointer left a column before any early exit.
            RaiseEvent MouseLeaveColumn(False)


            ' An inactive tooltip means no MouseOver has run since the last leave, so there is
            ' nothing to undo.
            If ToolTip1.Active = False Then Exit Sub
            If Row > 1 AndAlso eColumnType = ColType.Last AndAlso Col = idx.Last AndAlso oGridlist.TextMatrix(Row, idx.Symbol) <> "" Then
                PictureBox1.Cursor = Cursors.Default

            End If
            PictureBox1.Cursor = Cursors.Default

            If bToolTip Then
                GetDC()
                ToolTip1.Active = False

                ToolTip1.SetToolTip(PictureBox1, "")

                PictureBox1.Cursor = Cursors.Default
                ' The cell gets the link background colour and is redrawn on the device context
                ' that GetDC prepares.
                oGridlist.BackColorMatrix(Row, Col) = oBgLinkColor
                oGridlist.DrawCell(Row, Col, gDC)
            End If

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub oGridList_MouseLeave ", ex.Message)
        Finally
            ' Setting the tooltip inactive lets the next MouseOver run past its early exit.
            ToolTip1.Active = False
        End Try
    End Sub

    Private Sub GetWsFromDragSymbol(ByVal Row As Integer, ByVal Col As Integer)
        Try
            ' While a reply is pending, FlagGetWs is False and the dragged symbol is dropped by
            ' the reset at the end.
            If FlagGetWs = True Then
                ' The drop row becomes the current row only if it is a data row inside the grid.
                If Row > 1 AndAlso strDragSymbol <> "" AndAlso Row <= oGridlist.Rows Then intCurRow = Row

                If Row <= 1 OrElse Row > oGridlist.Rows Then
                    strDragSymbol = ""
                    Exit Sub
                End If

                If strDragSymbol <> "" Then
                    ' A symbol that is not in the auto-complete list goes to CheckStepAgian. A
                    ' listed symbol is requested from the web service.
                    If Not CheckInAutoComplete(strDragSymbol) Then
                        CheckStepAgian()
                    Else
                        GetWebService(strDragSymbol)
                    End If
                End If
            End If
            ' Each drag symbol is cleared once it has been handled or rejected, so it is used at
            ' most once.
            strDragSymbol = ""
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub GetWsFromDragSymbol ", ex.Message)
        End Try

    End Sub

    Private Sub oGridlist_MouseOver(ByVal Row As Long, ByVal Col As Long, _
     ByVal x As Single, ByVal y As Single) Handles oGridlist.MouseOver
        Try
            ' A pending drag symbol is handled as soon as the pointer reaches a data row.
            If strDragSymbol <> "" AndAlso Row > 1 Then GetWsFromDragSymbol(Row, Col)


            ' The Finally below sets the tooltip active, so after one pass every later move
            ' returns here until MouseLeave clears it.
            If ToolTip1.Active = True Then Exit Sub


            Dim strToolTip As String = ""
            ' Row 1 with non-numeric text is read as the column header row.
            If Row = 1 AndAlso oGridlist.TextMatrix(Row, Col) <> "" AndAlso Not IsNumeric(oGridlist.TextMatrix(Row, Col)) Then


                If eColumnType = ColType.Last Then
                    RaiseEvent MouseOverColumn(oGridlist.TextMatrix(Row, Col).Trim)

                ElseIf Col = idx.PL Then
                    RaiseEvent MouseOverColumn(oGridlist.TextMatrix(Row, idx.PortChg).Trim)
                Else
                    RaiseEvent MouseOverColumn(oGridlist.TextMatrix(Row, Col).Trim)
                End If

            End If
            ' The hand cursor is shown only on a filled Last cell of a symbol row in Last mode.
            If Row > 1 AndAlso eColumnType = ColType.Last AndAlso oGridlist.TextMatrix(Row, idx.Symbol) <> "" AndAlso Col = idx.Last AndAlso oGridlist.TextMatrix(Row, idx.Last) <> "" Then
                PictureBox1.Cursor = Cursors.Hand
            End If
            If bToolTip Then
                GetDC()
                If bToolTip Then
                    ' strToolTip is never assigned after being set to "", so the tooltip text
                    ' stays empty.
                    ToolTip1.SetToolTip(PictureBox1, strToolTip)
                    ToolTip1.Active = True
                End If
                PictureBox1.Cursor = Cursors.Hand
                oGridlist.BackColorMatrix(Row, Col) = oBgLinkColor
                oGridlist.DrawCell(Row, Col, gDC)

            End If


        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub oGridList_MouseOver ", ex.Message)
        Finally
            ToolTip1.Active = True
        End Try
    End Sub

    Private Sub ComboBox_AutoComplete_VisibleChanged(sender As Object, e As EventArgs) Handles ComboBox_AutoComplete.VisibleChanged
        ' The combo box can be used only while it is visible.
        If ComboBox_AutoComplete.Visible = False Then
            ComboBox_AutoComplete.Enabled = False
        Else
            ComboBox_AutoComplete.Enabled = True
        End If

    End Sub
    Private Sub tstxtVat_TextChanged(sender As Object, e As EventArgs) Handles VatToolStripTextBox.TextChanged
        Try
            Dim strText As String = VatToolStripTextBox.Text
            If IsNumeric(strText) Then
                ' The value is rounded to two decimals through the format before it is stored. For
                ' example, "7.123" becomes "7.12", and then Vat becomes 7.12.
                strText = CDbl(strText).ToString("#,##0.00")
                Me.Vat = CDbl(strText)

            End If

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub tstxtVat_TextChanged ", ex.Message)
        End Try
    End Sub

    Private Sub tstxtCM_TextChanged(sender As Object, e As EventArgs) Handles CostMarginToolStripTextBox.TextChanged

        Try
            Dim strText As String = CostMarginToolStripTextBox.Text
            ' Non-numeric text, such as a half-typed value, leaves CostMargin as it is.
            If IsNumeric(strText) Then
                ' Commission keeps four decimals. For example, "0.157812" becomes 0.1578.
                strText = CDbl(strText).ToString("#,##0.0000")
                Me.CostMargin = CDbl(strText)
            End If

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub tstxtCM_TextChanged ", ex.Message)

        End Try


    End Sub

    Private Sub tsbtnDetailsCM_Click(sender As Object, e As EventArgs) Handles tsbtnDetailsCM.Click
        Try
            ' The description form is shown only when there is HTML content and the form already
            ' exists.
            If HtmlBody <> "" AndAlso Me.frmDescription IsNot Nothing Then
                Me.frmDescription.Show()
                Me.frmDescription.BringToFront()
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub tsbtnDetailsCM_Click ", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' These delegate signatures define the parameters passed with each event this control raises,
    ''' such as SendErrorMsg, LoadComplete and MouseOverColumn.
    ''' </summary>
    Public Delegate Sub ActivatedEventHandler()
    Public Delegate Sub AlertSettingEventHandler(ByVal Index As Byte, ByVal Row As Byte, ByVal Symbol As String, ByVal Price As String, ByVal UserOperator As String, ByVal strVal As String, ByVal Memo As String)
    Public Delegate Sub DoubleClickColumnEventHandler(ByVal Symbol As String, ByVal Row As Integer, ByVal Col As Integer)
    Public Delegate Sub DragEventHandler(ByVal Symbol As String, ByVal Color As System.Drawing.Color)
    Public Delegate Sub ItemChangeEventHandler(ByVal Page As Byte, ByVal index As String, ByVal Symbol As String, ByVal Price As String, ByVal Qty As String, ByVal SellPrice As String, ByVal SellQty As String, ByVal Lower As String, ByVal Upper As String, ByVal Vat As String, ByVal CM As String)
    Public Delegate Sub LoadCompleteEventHandler(ByVal Symbol As String, ByVal TypeSymbol As String)
    Public Delegate Sub MouseLeaveColumnEventHandler(ByVal bTooltimActive As Boolean)
    Public Delegate Sub MouseOverColumnEventHandler(ByVal strColumn As String)
    Public Delegate Sub OpenWithEventHandler(ByVal Symbol As String)
    Public Delegate Sub RemoveAlertEventHandler(ByVal Symbol As String, ByVal Price As String, ByVal UserOperator As String, ByVal strVal As String, ByVal Memo As String)
    Public Delegate Sub SendErrorMsgEventHandler(ByVal SubName As String, ByVal ErrorMsg As String)
    Public Delegate Sub StartGetWsEventHandler(ByVal Symbol As String, ByVal TypeSymbol As String)
End Class
''' <summary>
''' Selects which figures the grid shows. Sell mode enables the percentage edit box and replaces the
''' PortChg column with the sell change.
''' </summary>
Public Enum ColType
    Last = 0
    Sell = 1
End Enum
''' <summary>
''' Column numbers for the grid's TextMatrix and colour matrices. Column 0 holds no data.
''' </summary>
Public Enum idx
    Blank = 0
    Symbol = 1
    Price = 2
    Qty = 3
    Cost = 4
    Last = 5
    SellPrice = 6
    PortChg = 7
    PL = 8
    PerPL = 9
    Lower = 10
    Upper = 11
End Enum

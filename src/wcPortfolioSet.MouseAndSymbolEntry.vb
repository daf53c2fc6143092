' Handles mouse and keyboard input on a grid drawn in PictureBox1 and keeps the portfolio rows in
' step with web service quotes. A mouse-up on a data cell places one editor control over that
' cell. Pressing Enter in the symbol combo box calls GetWebService. ws_ReturnValueCompleted then
' rebuilds the row, the matching entry in oListOfSymbols and the portfolio totals. FlagGetWs and
' FlagKeyDown are shared across these handlers: mouse handlers return early while FlagGetWs is
' False, and the completion handler sets both flags back in its Finally block. The class also
' builds a fixed HTML fee page and writes it to a temporary file for frmDescription.
Partial Public Class wcPortfolioSet
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Builds a fixed HTML page and stores it in HtmlBody for InitialHtmlBodyProcess. The page has
    ''' a styled headline table, a bold note, a two-column table with a header row and four rows
    ''' pairing a fee name with a rate, and a red bold footnote. The markup is built by appending
    ''' one line at a time. The text does not depend on any input. If anything throws, HtmlBody
    ''' keeps its previous value and the message goes out through SendErrorMsg.
    ''' </summary>
    Private Sub SetHtmlBody()
        Try
            Dim strSummary As String = ""

            ' Each line ends with vbNewLine so the written file stays readable. The closing tag is
            ' the only line without a trailing break.
            strSummary += "<html>" & vbNewLine
            strSummary += "    <head>" & vbNewLine
            strSummary += "        <title>รายละเอียดของค่าธรรมเนียมที่เรียกเก็บจากลูกค้า</title>" & vbNewLine
            strSummary += "        <style>" & vbNewLine
            strSummary += "            body,td,th{font-family: arial; font-size: 11px; color:#3366CC;}" & vbNewLine
            strSummary += "            .headline{font-family: arial; font-size: 14px; color:#3366CC;}" & vbNewLine
            strSummary += "        </style>" & vbNewLine
            strSummary += "    </head>" & vbNewLine
            strSummary += "    <body>" & vbNewLine
            strSummary += "        <table border='0' width='100%' cellpadding='3' cellspacing='1' style='background:#848484'>" & vbNewLine
            strSummary += "            <tr style='background:#F5A9BC'>" & vbNewLine
            strSummary += "                <td>&nbsp;<b><span class='headline'>ค่าธรรมเนียมที่เรียกเก็บจากลูกค้า</span></b></td>" & vbNewLine
            strSummary += "            </tr>" & vbNewLine
            strSummary += "        </table>" & vbNewLine
            strSummary += "        <br/>" & vbNewLine
            strSummary += "        <b>-&nbsp;ตั้งแต่วันที่ 1 กรกฎาคม 2554 สมาคมบริษัทหลักทรัพย์ฯ กำหนดให้ บริษัทหลักทรัพย์เรียกเก็บค่าธรรมเนียมที่เกี่ยวข้องกับการซื้อขายจากลูกค้า ดังนี้</b>" & vbNewLine
            strSummary += "        <br/>" & vbNewLine
            strSummary += "        <br/>" & vbNewLine
            strSummary += "        <table border='0' width='100%' cellpadding='2' cellspacing='1' style='background:#848484'>" & vbNewLine
            strSummary += "            <tr style='background:#CECEF6'>" & vbNewLine
            strSummary += "                <td style='width:66.67%' align='center' valign='middle'><b>รายการ</b></td>" & vbNewLine
            strSummary += "                <td style='width:33.33%' align='center' valign='middle'><b>อัตราร้อยละของมูลค่าซื้อขายต่อวัน</b></td>" & vbNewLine
            strSummary += "            </tr>" & vbNewLine
            strSummary += "            <tr style='background:#FFFFFF'>" & vbNewLine
            strSummary += "                <td align='left' valign='top'>&nbsp;1.ค่าธรรมเนียมนายหน้าซื้อขายหลักทรัพย์ (Brokerage Fee)</td>" & vbNewLine
            strSummary += "                <td align='center' valign='top'>อัตราขั้นบันได คำนวณตามมูลค่าการซื้อขายต่อวัน</td>" & vbNewLine
            strSummary += "            </tr>" & vbNewLine
            strSummary += "            <tr style='background:#FFFFFF'>" & vbNewLine
            strSummary += "                <td align='left' valign='top'>&nbsp;2.ค่าธรรมเนียมตลาดหลักทรัพย์ฯ (Trading Fee)</td>" & vbNewLine
            strSummary += "                <td align='center' valign='top'>0.005%</td>" & vbNewLine
            strSummary += "            </tr>" & vbNewLine
            strSummary += "            <tr style='background:#FFFFFF'>" & vbNewLine
            strSummary += "                <td align='left' valign='top'>&nbsp;3.ค่าธรรมเนียมการชำระราคาและส่งมอบหลักทรัพย์ (Clearing Fee)</td>" & vbNewLine
            strSummary += "                <td align='center' valign='top'>0.001%</td>" & vbNewLine
            strSummary += "            </tr>" & vbNewLine
            strSummary += "            <tr style='background:#FFFFFF'>" & vbNewLine
            strSummary += "                <td align='left' valign='top'>&nbsp;4.ค่าธรรมเนียการกำกับดูแล (Regulatory Fee)</td>" & vbNewLine
            strSummary += "                <td align='center' valign='top'>0.0018%</td>" & vbNewLine
            strSummary += "            </tr>" & vbNewLine
            strSummary += "        </table>" & vbNewLine
            strSummary += "        <br/>" & vbNewLine
            strSummary += "        <b><font color='red'>* เรียกเก็บค่าธรรมเนียมข้อ 2 - 4 สำหรับการซื้อขายตั้งแต่บาทแรกเป็นต้นไป (ไม่มีข้อยกเว้น)</font></b>" & vbNewLine
            strSummary += "    </body>" & vbNewLine
            strSummary += "</html>"

            ' HtmlBody is set only after the whole string is built, so a failure never leaves a
            ' half-built page in it.
            HtmlBody = strSummary
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetHtmlBody ", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Turns escaped angle brackets back into real ones before the HTML is written to disk. For
    ''' example, "&amp;lt;b&amp;gt;x&amp;lt;/b&amp;gt;" becomes "&lt;b&gt;x&lt;/b&gt;". Other
    ''' entities are left untouched, including the "&amp;nbsp;" used in SetHtmlBody. Any exception
    ''' is swallowed, and the string is returned as far as it had been converted.
    ''' </summary>
    Private Function ReplaceChar(ByVal strRet As String) As String
        Try
            ' The forms with a semicolon must be replaced before the bare "&gt" and "&lt", or
            ' "&gt;" would become ">;" and leave a stray semicolon in the markup.
            strRet = strRet.Replace("&gt;", ">")
            strRet = strRet.Replace("&lt;", "<")
            strRet = strRet.Replace("&gt", ">")
            strRet = strRet.Replace("&lt", "<")

        Catch ex As Exception

        End Try
        ' Returns the converted string, or the partly converted one if a Replace call threw.
        Return strRet
    End Function

    ''' <summary>
    ''' Writes the unescaped HtmlBody to a file and passes the file path to frmDescription.
    ''' SetHtmlBody must have run first, or the file gets whatever HtmlBody held before.
    ''' </summary>
    Private Sub InitialHtmlBodyProcess()
        Try
            ' "\Temp.html" is appended to the current strPath, so the file lives under whatever
            ' folder strPath names when this runs.
            strPath += "\Temp.html"
            ' The last argument False makes WriteAllText overwrite an existing file instead of
            ' appending to it.
            My.Computer.FileSystem.WriteAllText(strPath, ReplaceChar(HtmlBody), False)
            frmDescription.Path() = strPath

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub InitialHtmlBody ", ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' A click on the grid or on any of the overlay editors raises Activated, so whoever hosts this
    ''' control learns that it has been used.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click, ComboBox_AutoComplete.Click, tbPrice.Click, tbQty.Click, tbLower.Click, tbUpper.Click, tbSellPrice.Click, tbSellQty.Click, PerProfitLossTextBox.Click
        RaiseEvent Activated()
    End Sub
    ''' <summary>
    ''' A left double-click on the Last column of a data row raises DoubleClickColumn with that
    ''' row's symbol. This happens only while the grid is in Last column mode.
    ''' </summary>
    Private Sub PictureBox1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDoubleClick
        RaiseEvent Activated()
        Try
            ' OnMouseDown hit-tests the mouse position and updates RowSel and ColSel. The branch
            ' runs only when the click lands on a cell.
            If oGridlist.OnMouseDown(e.X, e.Y) = True Then
                ' Row and column are held as Byte, so a selection index above 255 throws an
                ' OverflowException. That exception is caught and reported by the handler below.
                Dim strText As String, clickColumn As Byte, clickRow As Byte
                clickRow = oGridlist.RowSel
                clickColumn = oGridlist.ColSel

                strText = oGridlist.TextMatrix(clickRow, idx.Symbol)
                ' Rows 0 and 1 are excluded, as are rows with no symbol. Only filled data rows
                ' from row 2 onward can raise the event.
                If clickRow <= 1 Or strText = "" Then Exit Sub

                If e.Button = Windows.Forms.MouseButtons.Left Then  ''Left (Double click)
                    If eColumnType = ColType.Last Then
                        If clickColumn = idx.Last Then RaiseEvent DoubleClickColumn(strText, clickRow, clickColumn)
                    End If
                End If

            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub PictureBox1_MouseDoubleClick ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Every press first raises OpenWith("") to clear the host's current symbol. A right-click on a
    ''' data row holding a real symbol then sends that symbol. A left-press on a non-empty Symbol
    ''' cell raises Drag with the cell text and its colour.
    ''' </summary>
    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        RaiseEvent Activated()
        RaiseEvent OpenWith("")

        VisibleControl()
        Try
            ' FlagGetWs is set back to True when a web service reply completes. While it is False,
            ' presses are ignored after Activated and OpenWith("") have already been raised.
            If FlagGetWs = False Then Exit Sub
            If oGridlist Is Nothing Then Exit Sub
            If oGridlist.OnMouseDown(e.X, e.Y) = True Then
                Dim currentRow As Integer, clickColumn As Integer
                currentRow = oGridlist.RowSel
                clickColumn = oGridlist.ColSel

                If e.Button = Windows.Forms.MouseButtons.Right Then  ''Right
                    If oGridlist Is Nothing Then
                        RaiseEvent OpenWith("")
                    ElseIf currentRow > 1 Then
                        ' "Enter" is treated as a placeholder, not a symbol. Right-clicking a row
                        ' that shows it sends an empty string instead.
                        If oGridlist.TextMatrix(currentRow, idx.Symbol) <> "Enter" Then
                            RaiseEvent OpenWith(oGridlist.TextMatrix(currentRow, idx.Symbol))
                        Else
                            RaiseEvent OpenWith("")
                        End If
                    Else
                        RaiseEvent OpenWith("")
                    End If
                Else
                    RaiseEvent OpenWith("")
                End If

                ' Drag starts only from the Symbol column, and header row 1 is skipped.
                If ((currentRow = 1) OrElse (clickColumn <> idx.Symbol)) Then Exit Sub
                If e.Button = Windows.Forms.MouseButtons.Left Then  ''Left
                    ' The cell must hold text other than the "Enter" placeholder before a drag can
                    ' start.
                    If oGridlist.TextMatrix(currentRow, clickColumn) <> "" AndAlso oGridlist.TextMatrix(currentRow, clickColumn) <> "Enter" Then
                        RaiseEvent Drag(oGridlist.TextMatrix(currentRow, clickColumn), oGridlist.ForeColorMatrix(currentRow, clickColumn))
                    End If
                End If

            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub PictureBox1_MouseDown ", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Opens an in-place editor for the clicked cell on a left-button release over a data row. The
    ''' editors are the symbol combo box, or text boxes for Price, Qty, SellPrice, PerPL, Lower and
    ''' Upper. The column tests run in a fixed order. The first match sizes its control to the cell,
    ''' focuses it and returns, and each editor passed on the way is hidden. If nothing matches,
    ''' focus goes back to the grid.
    ''' </summary>
    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        Try
            ' OnMouseDown is reused here as a hit test, so RowSel and ColSel match the release
            ' point rather than the press point.
            If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
            If oGridlist.OnMouseDown(e.X, e.Y) = False Then Exit Sub
            If FlagGetWs = False Then Exit Sub

            Dim X1 As Double, Y1 As Double
            Dim Col As Double
            Col = oGridlist.ColSel
            ' intCurRow is a shared field. Later, the Enter handlers and ws_ReturnValueCompleted
            ' use it to decide which row to update.
            intCurRow = oGridlist.RowSel

            ' The symbol editor also opens on empty data rows, since that is how a new symbol is
            ' typed in. Every other editor needs a symbol already in the row.
            If Col = idx.Symbol AndAlso intCurRow > 1 Then
                Dim strText As String
                strText = oGridlist.TextMatrix(intCurRow, idx.Symbol)
                If strText = "" Then
                    ComboBox_AutoComplete.Text = ""
                Else
                    ComboBox_AutoComplete.Text = strText
                    ' The whole existing symbol is selected so that typing replaces it.
                    ComboBox_AutoComplete.SelectionLength = Len(ComboBox_AutoComplete.Text)
                End If

                X1 = oGridlist.GetCellLeft(intCurRow, Col)
                Y1 = oGridlist.GetCellTop(intCurRow, Col)
                ComboBox_AutoComplete.Left = X1
                ComboBox_AutoComplete.Top = Y1
                ComboBox_AutoComplete.Width = oGridlist.ColumnWidth(Col)
                ComboBox_AutoComplete.Visible = True
                ComboBox_AutoComplete.Focus()
                Exit Sub
            Else
                ComboBox_AutoComplete.Visible = False
            End If

            ' Price, Qty, Lower and Upper can be edited in either column mode. SellPrice and PerPL
            ' open only in Sell mode.
            If Col = idx.Price AndAlso intCurRow > 1 AndAlso oGridlist.TextMatrix(intCurRow, idx.Symbol) <> "" Then
                tbPrice.Clear()
                tbPrice.Text = oGridlist.TextMatrix(intCurRow, idx.Price)
                tbPrice.SelectionLength = Len(oGridlist.TextMatrix(intCurRow, idx.Price))
                X1 = oGridlist.GetCellLeft(intCurRow, idx.Price)
                Y1 = oGridlist.GetCellTop(intCurRow, idx.Price)
                tbPrice.Left = X1
                tbPrice.Top = Y1
                tbPrice.Width = oGridlist.ColumnWidth(idx.Price)
                tbPrice.Visible = True
                tbPrice.Focus()
                Exit Sub
            Else
                tbPrice.Visible = False
            End If

            If Col = idx.Qty AndAlso intCurRow > 1 AndAlso oGridlist.TextMatrix(intCurRow, idx.Symbol) <> "" Then
                tbQty.Clear()
                tbQty.Text = oGridlist.TextMatrix(intCurRow, idx.Qty)
                tbQty.SelectionLength = Len(oGridlist.TextMatrix(intCurRow, idx.Qty))
                X1 = oGridlist.GetCellLeft(intCurRow, idx.Qty)
                Y1 = oGridlist.GetCellTop(intCurRow, idx.Qty)
                tbQty.Left = X1
                tbQty.Top = Y1
                tbQty.Width = oGridlist.ColumnWidth(idx.Qty)
                tbQty.Visible = True
                tbQty.Focus()
                Exit Sub
            Else
                tbQty.Visible = False
            End If

            If Col = idx.SellPrice AndAlso intCurRow > 1 AndAlso oGridlist.TextMatrix(intCurRow, idx.Symbol) <> "" AndAlso eColumnType = ColType.Sell Then
                tbSellPrice.Clear()
                tbSellPrice.Text = oGridlist.TextMatrix(intCurRow, idx.SellPrice)
                tbSellPrice.SelectionLength = Len(oGridlist.TextMatrix(intCurRow, idx.SellPrice))
                X1 = oGridlist.GetCellLeft(intCurRow, idx.SellPrice)
                Y1 = oGridlist.GetCellTop(intCurRow, idx.SellPrice)
                tbSellPrice.Left = X1
                tbSellPrice.Top = Y1
                tbSellPrice.Width = oGridlist.ColumnWidth(idx.SellPrice)
                tbSellPrice.Visible = True
                tbSellPrice.Focus()
                Exit Sub
            Else
                tbSellPrice.Visible = False
            End If

            ' The percentage editor shows the cell as a plain number with two decimals. An empty
            ' or non-numeric cell shows as "0.00".
            If Col = idx.PerPL AndAlso intCurRow > 1 AndAlso oGridlist.TextMatrix(intCurRow, idx.Symbol) <> "" AndAlso eColumnType = ColType.Sell Then
                PerProfitLossTextBox.Clear()
                Dim StrGridText As String
                StrGridText = oGridlist.TextMatrix(intCurRow, idx.PerPL)
                If StrGridText = "" Then
                    StrGridText = "0.00"
                ElseIf StrGridText = "" OrElse IsNumeric(StrGridText) = False Then
                    StrGridText = "0.00"
                End If
                ' Any "%" is removed before converting, then the value is formatted with grouping.
                ' For example, a cell value of "1234.5" is shown as "1,234.50".
                StrGridText = Format(CDbl(Trim(StrGridText.Replace("%", ""))), "#,##0.00")
                PerProfitLossTextBox.Text = StrGridText
                PerProfitLossTextBox.SelectionLength = Len(StrGridText)
                X1 = oGridlist.GetCellLeft(intCurRow, Col)
                Y1 = oGridlist.GetCellTop(intCurRow, Col)
                PerProfitLossTextBox.Left = X1
                PerProfitLossTextBox.Top = Y1
                PerProfitLossTextBox.Width = oGridlist.ColumnWidth(Col)
                PerProfitLossTextBox.Visible = True
                PerProfitLossTextBox.Focus()
                Exit Sub
            Else
                PerProfitLossTextBox.Visible = False
            End If

            If Col = idx.Lower AndAlso intCurRow > 1 AndAlso oGridlist.TextMatrix(intCurRow, idx.Symbol) <> "" Then
                tbLower.Clear()
                tbLower.Text = oGridlist.TextMatrix(intCurRow, idx.Lower)
                tbLower.SelectionLength = Len(oGridlist.TextMatrix(intCurRow, idx.Lower))
                X1 = oGridlist.GetCellLeft(intCurRow, idx.Lower)
                Y1 = oGridlist.GetCellTop(intCurRow, idx.Lower)
                tbLower.Left = X1
                tbLower.Top = Y1
                tbLower.Width = oGridlist.ColumnWidth(idx.Lower)
                tbLower.Visible = True
                tbLower.Focus()
                Exit Sub
            Else
                tbLower.Visible = False
            End If

            If Col = idx.Upper AndAlso intCurRow > 1 AndAlso oGridlist.TextMatrix(intCurRow, idx.Symbol) <> "" Then
                tbUpper.Clear()
                tbUpper.Text = oGridlist.TextMatrix(intCurRow, idx.Upper)
                tbUpper.SelectionLength = Len(oGridlist.TextMatrix(intCurRow, idx.Upper))
                X1 = oGridlist.GetCellLeft(intCurRow, idx.Upper)
                Y1 = oGridlist.GetCellTop(intCurRow, idx.Upper)
                tbUpper.Left = X1
                tbUpper.Top = Y1
                tbUpper.Width = oGridlist.ColumnWidth(idx.Upper)
                tbUpper.Visible = True
                tbUpper.Focus()
                Exit Sub
            Else
                tbUpper.Visible = False
            End If

            ' No editor matched, so focus returns to the grid and keyboard input does not go to a
            ' hidden control.
            PictureBox1.Focus()

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub PictureBox1_MouseUp ", ex.Message)
        Finally
            ' FlagKeyDown is cleared on every exit path, including the early returns.
            FlagKeyDown = False
        End Try

    End Sub

    ''' <summary>
    ''' The wheel is forwarded to the grid for scrolling. Nothing happens before the grid exists.
    ''' </summary>
    Private Sub PictureBox1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseWheel
        If oGridlist Is Nothing Then Exit Sub
        oGridlist.OnMouseWheel(sender, e)
    End Sub

    ''' <summary>
    ''' Before bLoaded is set, the grid is not laid out again. After that, overlays are adjusted,
    ''' the picture box is resized and GetDC is called, all before Refresh repaints at the new size.
    ''' </summary>
    Private Sub PictureBox1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Resize
        If bLoaded Then
            VisibleControl()
            ResizePictureBox()
            GetDC()
            PictureBox1.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Opening the drop-down list clears FlagMouseWheel.
    ''' </summary>
    Private Sub ComboBox_AutoComplete_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_AutoComplete.DropDown
        FlagMouseWheel = False

    End Sub

    ''' <summary>
    ''' Commits the symbol typed in the combo box when Enter is pressed and bAutoComplete is True.
    ''' KeyPress handles the same key when the flag is False, so only one of the two acts on each
    ''' Enter. An empty entry clears the row. An unknown symbol calls CheckStepAgian. A known symbol
    ''' requests a quote through GetWebService.
    ''' </summary>
    Private Sub ComboBox_AutoComplete_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ComboBox_AutoComplete.KeyDown
        Dim strKeyCode As String
        Try
            If ComboBox_AutoComplete.Visible = False Then Exit Sub
            If e.KeyCode = Windows.Forms.Keys.Enter Then
                If bAutoComplete = True Then
                    If FlagKeyDown = False Then
                        FlagKeyDown = False
                        ' The symbol is upper-cased before the lookup, so "ptt" and "PTT" are
                        ' looked up the same way.
                        strKeyCode = ComboBox_AutoComplete.Text.ToUpper
                        If strKeyCode = "" Then
                            ClearDataInRow()
                            ' This runs before the combo box is cleared at the end of the block.
                            ' CheckRemoveLowerUpper compares the row against the combo box text,
                            ' so the order matters.
                            CheckRemoveLowerUpper(intCurRow)
                            CheckStepAgian()
                        Else
                            If CheckInAutoComplete(strKeyCode) = False Then
                                CheckStepAgian()
                            Else
                                GetWebService(strKeyCode)
                                ' If the grid row still holds the old symbol when this runs,
                                ' CheckRemoveLowerUpper removes that symbol's alerts. Re-entering
                                ' the same symbol, typed in the same case, leaves them in place.
                                CheckRemoveLowerUpper(intCurRow)
                            End If
                        End If
                        ' The combo box is emptied and hidden only after a real commit. An Enter
                        ' press that is ignored leaves the combo box as it was.
                        ComboBox_AutoComplete.Text = ""
                        ComboBox_AutoComplete.Visible = False
                    End If
                End If
            End If

            FlagKeyDown = False

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub ComboBox_AutoComplete_KeyDown ", ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Raises RemoveAlert for row R's symbol, once for the Lower bound ("&lt;=") if that cell is
    ''' set and once for the Upper bound ("&gt;=") if that cell is set. Both alerts pass the row's
    ''' Price cell as the last value and use the "Port: " prefix. Empty rows are skipped, as are
    ''' rows whose symbol equals the combo box text as currently typed (not upper-cased).
    ''' </summary>
    Private Sub CheckRemoveLowerUpper(ByVal R As Integer)
        Dim strSymbol As String, strLast As String
        If oGridlist.TextMatrix(R, idx.Symbol) = "" Then
            Exit Sub
        Else
            strSymbol = oGridlist.TextMatrix(R, idx.Symbol) : strLast = oGridlist.TextMatrix(R, idx.Price)
            If oGridlist.TextMatrix(R, idx.Symbol) = ComboBox_AutoComplete.Text Then Exit Sub
            If oGridlist.TextMatrix(R, idx.Lower) <> "" Then
                RaiseEvent RemoveAlert(strSymbol, strLast, "<=", "", "Port: ")
            End If
            If oGridlist.TextMatrix(R, idx.Upper) <> "" Then
                RaiseEvent RemoveAlert(strSymbol, strLast, ">=", "", "Port: ")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the current row from a web service quote. The reply is split on ";", and the fields
    ''' are used in this order: last, change, ceiling, floor, and optionally IPO price and previous
    ''' close. The row's cells are cleared, and a new clsSymbol is stored at list slot intCurRow -
    ''' 2, so grid row 2 maps to slot 0. The row is then seeded with zeros. Totals for cost and
    ''' profit/loss are recomputed, and the P/L cells and toolbar totals are filled from either the
    ''' last price or the sell price, depending on eColumnType.
    ''' </summary>
    Private Sub ws_ReturnValueCompleted(ByVal sender As Object, ByVal e As TorneRel.Libraries.WebService.wsRef.ReturnValueCompletedEventArgs) Handles WebService.ReturnValueCompleted
        Try
            Dim CompareColor As Color, Last As Double, Chg As Double, Ceiling As Double, Floor As Double
            Dim oSymbol As clsSymbol, PrevClose As Double, TotalCost As Double, TotalPerPLLast As Double
            Dim TotalPLLast As Double, TotalPerPLSell As Double, TotalPLSell As Double
            Try
                Dim strResult As String = e.Result : Dim i As Double
                ' An empty reply leaves the grid untouched. The Finally block below still runs, so
                ' the flags are reset and the price editor still opens.
                If strResult = "" Then
                    Exit Sub
                End If

                If oGridlist.TextMatrix(intCurRow, idx.Symbol) <> "" Then
                    ' Every non-empty cell in the row is cleared, so values from the previous
                    ' symbol do not survive.
                    For i = 1 To oGridlist.Cols
                        If oGridlist.TextMatrix(intCurRow, CInt(i)) <> "" Then
                            RefreshTextMatrix(CByte(intCurRow), CByte(i), "")
                        End If
                    Next
                End If

                oSymbol = New clsSymbol
                Dim arrReturnValue() As String, intRowIndex As Double
                intRowIndex = intCurRow - 2
                arrReturnValue = strResult.Split(";")
                Last = ChkVal(arrReturnValue(0))
                Chg = ChkVal(arrReturnValue(1))
                Ceiling = ChkVal(arrReturnValue(2))
                Floor = ChkVal(arrReturnValue(3))

                ' Fields 5 and 4 sit in their own Try block. If the reply has fewer than six
                ' fields, reading field 5 throws first, Prev and Ipo keep their defaults, and the
                ' row still loads from the first four fields.
                Try
                    PrevClose = ChkVal(arrReturnValue(5))
                    oSymbol.Prev = PrevClose
                    oSymbol.Ipo = ChkVal(arrReturnValue(4))
                Catch ex As Exception

                End Try
                ' strSymbol is a class field, not something parsed from the reply. The row shows
                ' whatever that field holds when the reply arrives.
                oSymbol.Symbol = strSymbol
                oSymbol.Last = Last
                oSymbol.Change = Chg
                oSymbol.Ceiling = Ceiling
                oSymbol.Floor = Floor
                oSymbol.PortChg = 0
                oSymbol.Row = intCurRow
                oListOfSymbols.Symbols(intRowIndex) = oSymbol

                RefreshFontColor(CByte(intCurRow), idx.PortChg, oNoChgColor)
                ' The colour is chosen in this order: a zero last price, or no previous close and
                ' no IPO price, gives the no-change colour. A last price equal to the ceiling or
                ' the floor gives that colour. Otherwise the sign of the change decides. For
                ' example, last 10.5 with ceiling 10.5 shows the ceiling colour, whatever the
                ' change is.
                If oSymbol.Last = 0 Then
                    CompareColor = oNoChgColor
                Else
                    If oSymbol.Prev = 0 AndAlso oSymbol.Ipo = 0 Then
                        CompareColor = oNoChgColor
                    Else
                        If oSymbol.Last = oSymbol.Ceiling Then
                            CompareColor = CeilingColor
                        ElseIf oSymbol.Last = oSymbol.Floor Then
                            CompareColor = oFloorColor
                        Else
                            CompareColor = GetCompareColor(0, oSymbol.Change)
                        End If
                    End If
                End If

                If eColumnType = ColType.Last Then RefreshFontColor(CByte(intCurRow), idx.Last, CompareColor)
                RefreshFontColor(CByte(intCurRow), idx.Symbol, CompareColor)
                RefreshTextMatrix(CByte(intCurRow), idx.Symbol, strSymbol)

                ' The Last cell is filled and underlined only in Last column mode. The underline
                ' matches the DoubleClickColumn action available on that column.
                If eColumnType = ColType.Last Then
                    oGridlist.TextUnderlineMatrix(intCurRow, idx.Last) = True
                    RefreshTextMatrix(CByte(intCurRow), idx.Last, CStr(Last))
                End If

                ' The new row starts with zero price, quantity, cost, change and sell price. Until
                ' the user enters a holding, its P/L comes from zero inputs.
                RefreshFontColor(CByte(intCurRow), idx.Price, oValueColor)
                RefreshTextMatrix(CByte(intCurRow), idx.Price, "0.00")

                RefreshFontColor(CByte(intCurRow), idx.Qty, oVolumeColor)
                RefreshTextMatrix(CByte(intCurRow), idx.Qty, "0")

                RefreshFontColor(CByte(intCurRow), idx.Cost, oValueColor)
                RefreshTextMatrix(CByte(intCurRow), idx.Cost, "0.00")

                RefreshFontColor(CByte(intCurRow), idx.PortChg, oNoChgColor)
                RefreshTextMatrix(CByte(intCurRow), idx.PortChg, "0.00")

                RefreshFontColor(CByte(intCurRow), idx.SellPrice, oNormalColor)
                RefreshTextMatrix(CByte(intCurRow), idx.SellPrice, "0.00")

                RefreshFontColor(CByte(intCurRow), idx.PortChg, oNoChgColor)
                RefreshTextMatrix(CByte(intCurRow), idx.PortChg, "0.00")

                ' Each Cal method has to run before its matching total property is read. Together
                ' they recompute the totals over every symbol in oListOfSymbols, not only this
                ' row.
                oListOfSymbols.CalTotalCost()
                TotalCost = CDbl(oListOfSymbols.TotalCost)

                oListOfSymbols.CalToTalPLLast()
                TotalPLLast = CDbl(oListOfSymbols.TotalPLLast)

                oListOfSymbols.CalToTalperPLLast()
                TotalPerPLLast = CDbl(oListOfSymbols.TotaPerPLLast)

                oListOfSymbols.CalToTalPLSell()
                TotalPLSell = CDbl(oListOfSymbols.TotalPLSell)

                oListOfSymbols.CalToTalperPLSell()
                TotalPerPLSell = CDbl(oListOfSymbols.TotalPerPLSell)

                ' Only the Last and Sell modes update the P/L cells and the P/L totals. The cost
                ' total below is written in any mode.
                Select Case eColumnType
                    Case ColType.Last
                        CompareColor = GetCompareColor(0, CDbl(oSymbol.ProfitLoss))
                        RefreshFontColor(CByte(oSymbol.Row), idx.PL, CompareColor)
                        RefreshTextMatrix(CByte(oSymbol.Row), idx.PL, CStr(oSymbol.ProfitLoss))

                        CompareColor = GetCompareColor(0, CDbl(oSymbol.ProfitLossPercent))
                        RefreshFontColor(CByte(oSymbol.Row), idx.PerPL, CompareColor)
                        RefreshTextMatrix(CByte(oSymbol.Row), idx.PerPL, Format(CDbl(oSymbol.ProfitLossPercent), "#,##0.00"))

                        tstxtTotalPL.Text = Format(TotalPLLast, "#,##0.00")
                        tstxtTotalPPL.Text = Format(TotalPerPLLast, "#,##0.00")

                    Case ColType.Sell
                        CompareColor = GetCompareColor(0, CDbl(oSymbol.SellPL))
                        RefreshFontColor(CByte(oSymbol.Row), idx.PL, CompareColor)
                        RefreshTextMatrix(CByte(oSymbol.Row), idx.PL, CStr(oSymbol.SellPL))

                        CompareColor = GetCompareColor(0, CDbl(oSymbol.SellPerPL))
                        RefreshFontColor(CByte(oSymbol.Row), idx.PerPL, CompareColor)
                        RefreshTextMatrix(CByte(oSymbol.Row), idx.PerPL, Format(CDbl(oSymbol.SellPerPL), "#,##0.00"))

                        tstxtTotalPL.Text = Format(TotalPLSell, "#,##0.00")
                        tstxtTotalPPL.Text = Format(TotalPerPLSell, "#,##0.00")

                End Select


                tstxtTotalCost.Text = Format(TotalCost, "#,##0.00")

                ' ItemChange reports the new row using its list index (intCurRow - 2) along with
                ' the current Vat and CostMargin values. The host can use this to keep its own
                ' copy in step.
                RaiseEvent ItemChange(0, CStr(intCurRow - 2), oSymbol.Symbol, CStr(oSymbol.Price), CStr(oSymbol.Qty), CStr(oSymbol.SellPrice), CStr(oSymbol.SellQty), oSymbol.Lower, oSymbol.Upper, CStr(Vat), CStr(CostMargin))

            Catch ex As Exception
                RaiseEvent SendErrorMsg("Sub ws_ReturnValueCompleted ", ex.Message)
            End Try

        Finally
            ' Whatever the outcome, grid clicks are re-enabled, the host is told that loading
            ' finished, and the price editor opens on the current row. Because this runs after a
            ' failure too, the user is never left locked out.
            FlagGetWs = True
            FlagKeyDown = False
            RaiseEvent LoadComplete("", "SET")
            PictureBox1.Focus()
            ShowTextBox(tbPrice, intCurRow, 2)
        End Try
    End Sub


    ''' <summary>
    ''' Handles Enter through KeyPress when bAutoComplete is False, using the same commit steps as
    ''' the KeyDown handler. Asc(e.KeyChar) compares against Keys.Enter because the Enter key
    ''' arrives as character code 13.
    ''' </summary>
    Private Sub ComboBox_AutoComplete_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ComboBox_AutoComplete.KeyPress
        Dim strKeyCode As String
        Try
            If ComboBox_AutoComplete.Visible = False Then Exit Sub
            If Asc(e.KeyChar) = Keys.Enter Then
                If bAutoComplete = False Then
                    FlagKeyDown = False
                    strKeyCode = ComboBox_AutoComplete.Text.ToUpper
                    If strKeyCode = "" Then
                        ClearDataInRow()
                        CheckRemoveLowerUpper(intCurRow)
                        CheckStepAgian()
                    Else
                        If CheckInAutoComplete(strKeyCode) = False Then
                            CheckStepAgian()
                        Else
                            GetWebService(strKeyCode)
                            CheckRemoveLowerUpper(intCurRow)
                        End If
                    End If

                    ' As in KeyDown, the combo box is cleared only after CheckRemoveLowerUpper has
                    ' compared against its text.
                    ComboBox_AutoComplete.Text = ""
                    ComboBox_AutoComplete.Visible = False
                End If
            End If

            FlagKeyDown = False

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub ComboBox_AutoComplete_KeyPress ", ex.Message)
        End Try

    End Sub


End Class

' Handles the in-grid editors of the portfolio control: an autocomplete combo for the symbol
' column, floating text boxes for buy price, quantity, upper and lower alert levels, sell price
' and sell quantity, and toolbar boxes for VAT and cost margin. The grid editors act on Enter,
' validate the text, write it to the matching clsSymbol in oListOfSymbols, and redraw the cell
' through RefreshTextMatrix and RefreshFontColor. Grid row intCurRow maps to list index intCurRow
' - 2. The price, quantity and sell quantity editors pass editing on with ShowTextBox while the
' other half of their pair is still missing a number, and totals are recalculated with whatever
' pair is present. Alert levels go out through the ItemChange, AlertSetting and RemoveAlert
' events. Exceptions inside the handlers' Try blocks are reported through SendErrorMsg instead of
' propagating.
Imports TorneRel.Libraries.StockGridView

Partial Public Class wcPortfolioSet
    Inherits System.Windows.Forms.UserControl

#Region "Column Autocomplete"

    ''' <summary>
    ''' Records whether the wheel was turned while the list was closed. In that case FlagMouseWheel
    ''' is True and the SelectedValueChanged handler below skips the commit, so scrolling through
    ''' items on a closed combo does not load each symbol it passes. With the list dropped down and
    ''' visible the flag is cleared and a selection is accepted.
    ''' </summary>
    Private Sub ComboBox_AutoComplete_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ComboBox_AutoComplete.MouseWheel

        If ComboBox_AutoComplete.DroppedDown = True And ComboBox_AutoComplete.Visible = True Then
            FlagMouseWheel = False
        Else
            FlagMouseWheel = True
        End If

    End Sub
    ''' <summary>
    ''' Commits a symbol picked in the autocomplete combo to the current row. It acts only when the
    ''' combo is shown, autocomplete is on, the last wheel turn was not on a closed list, and the
    ''' text differs from the symbol already in the row, so picking the same symbol again does
    ''' nothing.
    ''' </summary>
    Private Sub ComboBox_AutoComplete_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox_AutoComplete.SelectedValueChanged
        Try

            ' Returns at once while the combo is hidden, so value changes made while it is not
            ' being used as an editor are ignored.
            If ComboBox_AutoComplete.Visible = False Then Exit Sub
            If oGridlist.TextMatrix(intCurRow, eColumn.Symbol) <> ComboBox_AutoComplete.Text And bAutoComplete = True And FlagMouseWheel = False And ComboBox_AutoComplete.Visible = True Then

                FlagKeyDown = True
                ' Upper-cased so the lookup and the web service call see one case, e.g. "abc" is
                ' checked as "ABC".
                Dim strCurrentText As String = ComboBox_AutoComplete.Text.ToUpper

                ' A symbol not found by CheckInAutoComplete goes to CheckStepAgian; a known one is
                ' loaded through GetWebService, and then the row's upper and lower levels are
                ' checked with CheckRemoveLowerUpper.
                If CheckInAutoComplete(strCurrentText) = False Then
                    CheckStepAgian()
                Else
                    GetWebService(strCurrentText)
                    'Check Lower - Upper
                    CheckRemoveLowerUpper(intCurRow)
                End If

                ' The combo is emptied and hidden after every commit so the next row starts from a
                ' blank editor.
                ComboBox_AutoComplete.Text = ""

                ComboBox_AutoComplete.Visible = False
            End If

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub ComboBox_AutoComplete_SelectedValueChanged ", ex.Message)
        End Try
    End Sub
#End Region

#Region "Store All Symbol"
    ''' <summary>
    ''' Commits the buy price typed into tbPrice when Enter is pressed, and the outcome depends on
    ''' whether the row's Volume cell already holds a number. Without one, a valid price moves the
    ''' editor to tbQty; with one, a valid price closes both editors. Empty input becomes 0 and
    ''' invalid input falls back to the stored oSymbol.Price; both reopen tbPrice for another try.
    ''' </summary>
    Private Sub tbPrice_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbPrice.KeyPress

        Try
            ' Keys.Enter is 13, the carriage-return character code, so only Enter triggers a
            ' commit and other keys reach the text box unchanged.
            If Asc(e.KeyChar) = Keys.Enter Then
                If tbPrice.Visible = True Then

                    ' Grid rows are offset by two from the symbol list, e.g. row 2 reads
                    ' Symbols(0); a row with no symbol makes Item throw, and the Catch block
                    ' reports it.
                    Dim intIndex As Double = intCurRow - 2
                    Dim oSymbol As clsSymbol = oListOfSymbols.Symbols.Item(intIndex)

                    Dim strVolumn As String = oGridlist.TextMatrix(intCurRow, eColumn.Volume)
                    Dim strValue As String = tbPrice.Text

                    ' No volume yet, so the total below is computed with a quantity of 0.
                    If CheckCompleteNumber(strVolumn) = False Then 'lap lai de cap nhat action value
                        RefreshFontColor(intCurRow, eColumn.MatchValue, oValueColor)
                        If strValue = "" Then
                            ' Assigning the number 0 to the string gives "0", which is written to
                            ' the cell while the editor stays open on the same cell.
                            strValue = 0
                            oSymbol.Price = 0
                            RefreshTextMatrix(intCurRow, eColumn.MatchValue, strValue)
                            ShowTextBox(tbPrice, intCurRow, eColumn.MatchValue)
                        Else

                            If CheckCompleteNumber(strValue) = True Then
                                RefreshTextMatrix(intCurRow, eColumn.MatchValue, strValue)
                                ShowTextBox(tbQty, intCurRow, eColumn.Volume)
                                tbPrice.Visible = False
                            Else
                                'fixbug cai price input
                                strValue = oSymbol.Price
                                RefreshTextMatrix(intCurRow, eColumn.MatchValue, strValue)
                                ShowTextBox(tbPrice, intCurRow, eColumn.MatchValue)
                            End If

                        End If
                        ' Runs after the branches so both calls receive the final cell text, e.g.
                        ' an invalid entry with a stored price of 12.5 is computed as "12.5".
                        CheckChangeValue(intIndex, strValue)
                        CalCulateTotal(0, strValue)

                    ElseIf strValue = "" Then
                        strValue = 0
                        CheckChangeValue(intIndex, strValue)
                        CalCulateTotal(strVolumn, strValue)

                        RefreshFontColor(intCurRow, eColumn.Volume, oVolumeColor)
                        RefreshTextMatrix(intCurRow, eColumn.Volume, strVolumn)

                        RefreshFontColor(intCurRow, eColumn.MatchValue, oValueColor)
                        RefreshTextMatrix(intCurRow, eColumn.MatchValue, strValue)
                        ShowTextBox(tbPrice, intCurRow, eColumn.MatchValue)
                    Else
                        ' Invalid price with a volume present: the stored price is restored, the
                        ' total is recomputed with it, and the price editor reopens.
                        If CheckCompleteNumber(strValue) = False Then
                            'fixbug cai price input
                            strValue = oSymbol.Price
                            CheckChangeValue(intIndex, strValue)
                            CalCulateTotal(strVolumn, strValue)
                            RefreshFontColor(intCurRow, eColumn.Volume, oVolumeColor)
                            RefreshTextMatrix(intCurRow, eColumn.Volume, strVolumn)
                            RefreshFontColor(intCurRow, eColumn.MatchValue, oValueColor)
                            RefreshTextMatrix(intCurRow, eColumn.MatchValue, strValue)
                            ShowTextBox(tbPrice, intCurRow, eColumn.MatchValue)
                        Else

                            ' Both numbers are valid, so both editors close before the row is
                            ' recomputed and redrawn.
                            tbQty.Visible = False
                            tbPrice.Visible = False

                            CheckChangeValue(intIndex, strValue)
                            CalCulateTotal(strVolumn, strValue)
                            RefreshFontColor(intCurRow, eColumn.Volume, oVolumeColor)
                            RefreshTextMatrix(intCurRow, eColumn.Volume, strVolumn)
                            RefreshFontColor(intCurRow, eColumn.MatchValue, oValueColor)
                            RefreshTextMatrix(intCurRow, eColumn.MatchValue, strValue)
                        End If
                    End If

                    ' In sell layout the SellValue cell is redrawn from oSymbol.SellChg, coloured
                    ' by GetCompareColor against 0, whichever branch ran above.
                    If eColumnType = ColType.Sell Then
                        RefreshFontColor(intCurRow, eColumn.SellValue, GetCompareColor(0, oSymbol.SellChg))
                        RefreshTextMatrix(intCurRow, eColumn.SellValue, oSymbol.SellChg)
                    End If

                End If
            End If

            Exit Sub
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub tbPrice_KeyPress", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors the price handler for tbQty, driven by whether the MatchValue cell holds a number.
    ''' Without a price, an accepted quantity moves the editor to tbPrice and totals use a price of
    ''' 0. With a price, an accepted quantity closes both editors and, in sell layout, opens
    ''' tbSellPrice so the sell side is entered next. Whether a non-empty quantity is accepted is
    ''' decided by IsValidFormData on the row's symbol.
    ''' </summary>
    Private Sub tbQty_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbQty.KeyPress
        Try
            If Asc(e.KeyChar) = Keys.Enter Then
                If tbQty.Visible = True Then

                    Dim intIndex As Integer = intCurRow - 2
                    Dim oSymbol As clsSymbol = oListOfSymbols.Symbols.Item(intIndex)

                    Dim strVolumn As String = tbQty.Text
                    Dim strValue As String = oGridlist.TextMatrix(intCurRow, eColumn.MatchValue)

                    If CheckCompleteNumber(strValue) = False Then
                        RefreshFontColor(intCurRow, eColumn.Volume, oVolumeColor)
                        ' An empty quantity is stored as 0 on the symbol and the editor stays on
                        ' the Volume cell.
                        If strVolumn = "" Then
                            strVolumn = 0
                            oSymbol.Qty = 0
                            RefreshTextMatrix(intCurRow, eColumn.Volume, strVolumn)
                            ShowTextBox(tbQty, intCurRow, eColumn.Volume)
                        Else
                            If IsValidFormData(oSymbol) = True Then

                                RefreshTextMatrix(intCurRow, eColumn.Volume, strVolumn)
                                ShowTextBox(tbPrice, intCurRow, eColumn.MatchValue)
                                tbQty.Visible = False
                            Else
                                ' Rejected input falls back to the quantity already held by the
                                ' symbol.
                                strVolumn = oSymbol.Qty
                                RefreshTextMatrix(intCurRow, eColumn.Volume, strVolumn)
                                ShowTextBox(tbQty, intCurRow, eColumn.Volume)
                            End If
                        End If

                        ' The price is passed as 0 because the MatchValue cell held no number.
                        CheckChangeValue(intIndex, 0)
                        CalCulateTotal(strVolumn, 0)
                    Else
                        ' Price present: an empty quantity counts as 0, and the quantity editor
                        ' reopens after the row is redrawn.
                        If strVolumn = "" Then
                            strVolumn = 0
                            oSymbol.Qty = 0

                            CheckChangeValue(intIndex, strValue)
                            CalCulateTotal(strVolumn, strValue)
                            RefreshFontColor(intCurRow, eColumn.Volume, oVolumeColor)
                            RefreshTextMatrix(intCurRow, eColumn.Volume, strVolumn)
                            RefreshFontColor(intCurRow, eColumn.MatchValue, oValueColor)
                            RefreshTextMatrix(intCurRow, eColumn.MatchValue, strValue)
                            ShowTextBox(tbQty, intCurRow, eColumn.Volume)
                        Else
                            ' Rejected quantity: the stored oSymbol.Qty is used for the total and
                            ' the redraw, and tbQty reopens.
                            If IsValidFormData(oSymbol) = False Then
                                strVolumn = oSymbol.Qty

                                CheckChangeValue(intIndex, strValue)
                                CalCulateTotal(strVolumn, strValue)
                                RefreshFontColor(intCurRow, eColumn.Volume, oVolumeColor)
                                RefreshTextMatrix(intCurRow, eColumn.Volume, strVolumn)
                                RefreshFontColor(intCurRow, eColumn.MatchValue, oValueColor)
                                RefreshTextMatrix(intCurRow, eColumn.MatchValue, strValue)
                                ShowTextBox(tbQty, intCurRow, eColumn.Volume)
                            Else
                                tbQty.Visible = False
                                tbPrice.Visible = False

                                CheckChangeValue(intIndex, strValue)
                                CalCulateTotal(strVolumn, strValue)
                                RefreshFontColor(intCurRow, eColumn.Volume, oVolumeColor)
                                RefreshTextMatrix(intCurRow, eColumn.Volume, strVolumn)
                                RefreshFontColor(intCurRow, eColumn.MatchValue, oValueColor)
                                RefreshTextMatrix(intCurRow, eColumn.MatchValue, strValue)

                                ' Sell layout continues the entry sequence at the sell price cell.
                                If eColumnType = ColType.Sell Then
                                    ShowTextBox(tbSellPrice, intCurRow, eColumn.SellPrice)
                                End If

                            End If
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub tbQty_KeyPress ", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Commits the VAT rate from the toolbar box on Enter. A value accepted by
    ''' CheckComplateNumberVatCM is reformatted to two decimals and that rounded text sets Vat, e.g.
    ''' "10.456" shows and stores 10.46. Any other input restores the box from dblVat and leaves the
    ''' rate unchanged.
    ''' </summary>
    Private Sub tbVat_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles VatToolStripTextBox.KeyPress
        Try
            Dim strValue As String
            Dim strNewValueText As String
            If Asc(e.KeyChar) = Keys.Enter Then
                strValue = VatToolStripTextBox.Text

                If CheckComplateNumberVatCM(strValue) = True Then
                    ' Parsing the formatted text back keeps the stored value equal to what is
                    ' shown; "#,##0.00" adds group separators, e.g. 1234.5 becomes "1,234.50",
                    ' which CDbl reads back under the same current culture.
                    strNewValueText = CDbl(strValue).ToString("#,##0.00")
                    VatToolStripTextBox.Text = strNewValueText
                    Vat = CDbl(strNewValueText)
                Else
                    strNewValueText = dblVat.ToString("#,##0.00")
                    VatToolStripTextBox.Text = strNewValueText

                End If
            End If

        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub tbVat_KeyPress ", ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Commits the cost margin the same way as VAT but with four decimals: "0.15" displays as
    ''' "0.1500" and sets CostMargin to 0.15, while rejected input restores the text from dblCM.
    ''' </summary>
    Private Sub tbCM_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CostMarginToolStripTextBox.KeyPress
        Try
            Dim strValue As String
            Dim strNewValueText As String
            If Asc(e.KeyChar) = Keys.Enter Then
                strValue = CostMarginToolStripTextBox.Text

                If CheckComplateNumberVatCM(strValue) = True Then
                    strNewValueText = CDbl(strValue).ToString("#,##0.0000")
                    CostMarginToolStripTextBox.Text = strNewValueText
                    CostMargin = CDbl(strNewValueText)
                Else
                    strNewValueText = dblCM.ToString("#,##0.0000")
                    CostMarginToolStripTextBox.Text = strNewValueText
                End If
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub tbCM_KeyPress ", ex.Message)
        End Try

    End Sub
#End Region

#Region "Store All Symbol Upper Lower"

    ''' <summary>
    ''' Commits the upper alert level on Enter. A number is stored on the symbol, written back to
    ''' the list, and announced through ItemChange and through AlertSetting with the "&gt;="
    ''' condition. Anything else, empty text included, clears Upper and raises RemoveAlert for the
    ''' "&gt;=" alert. Unlike the other grid editors, no visibility check guards the commit.
    ''' </summary>
    Private Sub tbUpper_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbUpper.KeyPress
        Try
            If Asc(e.KeyChar) = Keys.Enter Then

                Dim intIndex As Double = intCurRow - 2
                Dim oSymbol As clsSymbol = oListOfSymbols.Symbols.Item(intIndex)
                Dim strValueUpper As String = tbUpper.Text
                If CheckCompleteNumber(strValueUpper) = True Then
                    tbUpper.Visible = False

                    oSymbol.Upper = strValueUpper
                    ' The updated symbol is written back before ItemChange, so the event carries
                    ' the new level together with the row's other fields and the current Vat and
                    ' CostMargin.
                    oListOfSymbols.Symbols(intIndex) = oSymbol
                    ' Every ItemChange raised in this file passes 0 as its first argument, and Row
                    ' - 2 gives the symbol's list index.
                    RaiseEvent ItemChange(0, oSymbol.Row - 2, oSymbol.Symbol, oSymbol.Price, oSymbol.Qty, oSymbol.SellPrice, oSymbol.SellQty, oSymbol.Lower, oSymbol.Upper, Vat, CostMargin)

                    RaiseEvent AlertSetting(oSymbol.Row - 2, oSymbol.Row, oSymbol.Symbol, oSymbol.Price, ">=", oSymbol.Upper, "Port: ")
                    RefreshFontColor(intCurRow, eColumn.Upper, oNormalColor)
                    RefreshTextMatrix(intCurRow, eColumn.Upper, strValueUpper)

                Else
                    tbUpper.Visible = False
                    ' Non-numeric input removes the level; the grid cell and ItemChange both
                    ' receive the empty string.
                    oSymbol.Upper = ""
                    oListOfSymbols.Symbols(intIndex) = oSymbol

                    RefreshTextMatrix(intCurRow, eColumn.Upper, "")
                    RaiseEvent ItemChange(0, oSymbol.Row - 2, oSymbol.Symbol, oSymbol.Price, oSymbol.Qty, oSymbol.SellPrice, oSymbol.SellQty, oSymbol.Lower, oSymbol.Upper, Vat, CostMargin)
                    RaiseEvent RemoveAlert(oSymbol.Symbol, oSymbol.Price, ">=", "", "Port: ")
                End If

            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub tbUpper_KeyPress", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the lower alert level in the same way as the upper level, using the "&lt;="
    ''' condition for AlertSetting and RemoveAlert, and acts only while tbLower is shown.
    ''' </summary>
    Private Sub tbLower_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbLower.KeyPress
        Try
            If Asc(e.KeyChar) = Keys.Enter Then
                If tbLower.Visible = True Then
                    Dim intIndex As Double = intCurRow - 2
                    Dim oSymbol As clsSymbol = oListOfSymbols.Symbols.Item(intIndex)
                    Dim strValueLower As String = tbLower.Text
                    If CheckCompleteNumber(strValueLower) = True Then
                        tbLower.Visible = False

                        oSymbol.Lower = (strValueLower)
                        oListOfSymbols.Symbols(intIndex) = oSymbol
                        RaiseEvent ItemChange(0, oSymbol.Row - 2, oSymbol.Symbol, oSymbol.Price, oSymbol.Qty, oSymbol.SellPrice, oSymbol.SellQty, oSymbol.Lower, oSymbol.Upper, Vat, CostMargin)

                        RaiseEvent AlertSetting(oSymbol.Row - 2, oSymbol.Row, oSymbol.Symbol, oSymbol.Price, "<=", oSymbol.Lower, "Port: ")

                        RefreshFontColor(intCurRow, eColumn.Lower, oNormalColor)
                        RefreshTextMatrix(intCurRow, eColumn.Lower, strValueLower)

                    Else
                        tbLower.Visible = False
                        oSymbol.Lower = ""
                        oListOfSymbols.Symbols(intIndex) = oSymbol

                        RefreshTextMatrix(intCurRow, eColumn.Lower, "")
                        RaiseEvent ItemChange(0, oSymbol.Row - 2, oSymbol.Symbol, oSymbol.Price, oSymbol.Qty, oSymbol.SellPrice, oSymbol.SellQty, oSymbol.Lower, oSymbol.Upper, Vat, CostMargin)
                        RaiseEvent RemoveAlert(oSymbol.Symbol, oSymbol.Price, "<=", "", "Port: ")
                    End If
                End If
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub tbLower_KeyPress", ex.Message)
        End Try
    End Sub
#End Region

#Region "Store All Symbol Sell Price "
    ''' <summary>
    ''' Commits the sell price on Enter while tbSellPrice is shown, taking the quantity from the
    ''' symbol's stored SellQty rather than from the grid. Empty input sets SellPrice to 0 and
    ''' invalid input keeps the stored SellPrice; in sell layout both cases reopen the editor. A
    ''' valid price closes both sell editors and stores the price and quantity. CalCulateTotalSell
    ''' runs in every branch.
    ''' </summary>
    Private Sub tbSellPrice_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbSellPrice.KeyPress
        Try
            If Asc(e.KeyChar) = Keys.Enter Then
                If tbSellPrice.Visible = True Then

                    Dim intIndex As Double = intCurRow - 2
                    Dim oSymbol As clsSymbol = oListOfSymbols.Symbols.Item(intIndex)

                    Dim strVolumn As String = CStr(oListOfSymbols.Symbols(intIndex).SellQty)
                    Dim strValue As String = tbSellPrice.Text
                    If strValue = "" Then
                        strValue = 0
                        oListOfSymbols.Symbols(intIndex).SellPrice = 0
                        CalCulateTotalSell(strVolumn, strValue)
                        If eColumnType = ColType.Sell Then
                            RefreshFontColor(intCurRow, eColumn.SellValue, GetCompareColor(0, oSymbol.SellChg))
                            RefreshTextMatrix(intCurRow, eColumn.SellValue, oSymbol.SellChg)
                            RefreshFontColor(intCurRow, eColumn.SellPrice, oNormalColor)
                            RefreshTextMatrix(intCurRow, eColumn.SellPrice, strValue)
                            ShowTextBox(tbSellPrice, intCurRow, eColumn.SellPrice)
                        End If
                    ElseIf CheckCompleteNumber(strValue) = False Then
                        ' The price already on the symbol is read back and stored again, so the
                        ' total is recomputed with the previous value.
                        strValue = oSymbol.SellPrice
                        oListOfSymbols.Symbols(intIndex).SellPrice = strValue
                        CalCulateTotalSell(strVolumn, strValue)
                        If eColumnType = ColType.Sell Then
                            RefreshFontColor(intCurRow, eColumn.SellValue, GetCompareColor(0, oSymbol.SellChg))
                            RefreshTextMatrix(intCurRow, eColumn.SellValue, oSymbol.SellChg)
                            RefreshFontColor(intCurRow, eColumn.SellPrice, oNormalColor)
                            RefreshTextMatrix(intCurRow, eColumn.SellPrice, strValue)
                            ShowTextBox(tbSellPrice, intCurRow, eColumn.SellPrice)
                        End If
                    Else
                        tbSellQty.Visible = False
                        tbSellPrice.Visible = False

                        'update when change volume
                        oListOfSymbols.Symbols(intIndex).SellPrice = strValue
                        oListOfSymbols.Symbols(intIndex).SellQty = strVolumn

                        CalCulateTotalSell(strVolumn, strValue)
                        If eColumnType = ColType.Sell Then
                            RefreshFontColor(intCurRow, eColumn.SellValue, GetCompareColor(0, oSymbol.SellChg))
                            RefreshTextMatrix(intCurRow, eColumn.SellValue, oSymbol.SellChg)
                            RefreshFontColor(intCurRow, eColumn.SellPrice, oNormalColor)
                            RefreshTextMatrix(intCurRow, eColumn.SellPrice, strValue)
                        End If
                    End If
                    ' Redrawn after all branches so SellValue shows oSymbol.SellChg as read once
                    ' CalCulateTotalSell has run.
                    If eColumnType = ColType.Sell Then
                        RefreshFontColor(intCurRow, eColumn.SellValue, GetCompareColor(0, oSymbol.SellChg))
                        RefreshTextMatrix(intCurRow, eColumn.SellValue, oSymbol.SellChg)
                    End If


                End If
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub tbSellPrice_KeyPress", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Commits the sell quantity on Enter while tbSellQty is shown, taking the price from the
    ''' SellPrice cell. With no price in the cell, the quantity is stored with SellPrice 0 and the
    ''' editor moves to tbSellPrice. With a price, both editors close and the symbol gets the price
    ''' together with the quantity, or with 0 when the quantity is not a number. CalCulateTotalSell
    ''' receives the same pair that was stored.
    ''' </summary>
    Private Sub tbSellQty_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbSellQty.KeyPress
        Try
            If Asc(e.KeyChar) = Keys.Enter Then
                If tbSellQty.Visible = True Then
                    Dim intIndex As Double = intCurRow - 2
                    Dim strVolumn As String = tbSellQty.Text
                    Dim strValue As String = oGridlist.TextMatrix(intCurRow, eColumn.SellPrice)

                    If CheckCompleteNumber(strValue) = False Then
                        tbSellQty.Visible = False
                        ' The editor moves to the price cell so the pair can be completed.
                        ShowTextBox(tbSellPrice, intCurRow, eColumn.SellPrice)
                        RefreshFontColor(intCurRow, eColumn.SellPrice, oNormalColor)

                        ' An invalid quantity is stored as 0, e.g. "abc" gives SellQty 0 and a
                        ' total computed from 0 and 0.
                        If CheckCompleteNumber(strVolumn) = False Then
                            strVolumn = 0
                        End If

                        Dim oSymbol As clsSymbol = oListOfSymbols.Symbols.Item(intIndex)
                        oSymbol.SellQty = strVolumn
                        oSymbol.SellPrice = 0
                        oListOfSymbols.Symbols(intIndex) = oSymbol

                        CalCulateTotalSell(strVolumn, 0)
                    Else

                        If CheckCompleteNumber(strVolumn) = False Then
                            tbSellQty.Visible = False
                            tbSellPrice.Visible = False

                            If eColumnType = ColType.Sell Then
                                RefreshFontColor(intCurRow, eColumn.SellValue, GetCompareColor(0, oListOfSymbols.Symbols(intIndex).SellChg))
                                RefreshTextMatrix(intCurRow, eColumn.SellValue, oListOfSymbols.Symbols(intIndex).SellChg)
                                RefreshFontColor(intCurRow, eColumn.SellPrice, oNormalColor)
                                RefreshTextMatrix(intCurRow, eColumn.SellPrice, strValue)
                            End If

                            ' The rejected quantity is stored as 0 alongside the cell's price.
                            Dim oSymbol As clsSymbol = oListOfSymbols.Symbols.Item(intIndex)
                            oSymbol.SellQty = 0
                            oSymbol.SellPrice = strValue
                            oListOfSymbols.Symbols(intIndex) = oSymbol

                            CalCulateTotalSell(0, strValue)
                        Else
                            tbSellQty.Visible = False
                            tbSellPrice.Visible = False

                            Dim oSymbol As clsSymbol = oListOfSymbols.Symbols.Item(intIndex)
                            oSymbol.SellQty = strVolumn
                            oSymbol.SellPrice = strValue
                            oListOfSymbols.Symbols(intIndex) = oSymbol

                            CalCulateTotalSell(strVolumn, strValue)
                            ' The cells are redrawn after the recompute, so SellValue reflects the
                            ' newly stored pair.
                            If eColumnType = ColType.Sell Then
                                RefreshFontColor(intCurRow, eColumn.SellValue, GetCompareColor(0, oListOfSymbols.Symbols(intIndex).SellChg))
                                RefreshTextMatrix(intCurRow, eColumn.SellValue, oListOfSymbols.Symbols(intIndex).SellChg)
                                RefreshFontColor(intCurRow, eColumn.SellPrice, oNormalColor)
                                RefreshTextMatrix(intCurRow, eColumn.SellPrice, strValue)
                            End If

                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub tbSellQty_KeyPress", ex.Message)
        End Try
    End Sub
#End Region

End Class

' One test a job of shared/JOBS.md, through wcPortfolioSet hosted on a Form as the example does.

Public Class JobTests

    ''' <summary>
    ''' Expects the eleven column titles in header row 1, six grid rows with rows 2 to 6 empty, and
    ''' the default rates of VAT 7.00 and CostMargin 0.2578, shown with two and four decimals.
    ''' </summary>
    <Fact>
    Public Sub Job01_LoadShowsHeadersEmptyRowsAndDefaultRates()
        Using h As New Host()
            Dim arrNames() As String = {"Symbol", "Price", "Qty", "Cost", "Last", "SellPrice", "PortChg", "P/L", "%P/L", "Lower", "Upper"}
            For c As Integer = 1 To 11
                Assert.Equal(arrNames(c - 1), h.Cell(1, c))
            Next
            Assert.Equal(6, h.Control.oGridlist.Rows)
            For r As Integer = 2 To 6
                Assert.Equal("", h.Cell(r, 1))
            Next
            Assert.Equal("7.00", h.Tool("VatToolStripTextBox").Text)
            Assert.Equal("0.2578", h.Tool("CostMarginToolStripTextBox").Text)
            Assert.Equal("0.00", h.Tool("tstxtTotalCost").Text)
            Assert.Equal("0.00", h.Tool("tstxtTotalPL").Text)
            Assert.Equal("0.00", h.Tool("tstxtTotalPPL").Text)
            Assert.Equal(0, h.Count("SendErrorMsg"))
        End Using
    End Sub

    <Fact>
    Public Sub Job02_EnteredSymbolGetsItsQuoteAndOpensThePriceEditor()
        ' The quote for PTT gives a Last of 34.5 in column 5 and turns the symbol cell Green. The
        ' price editor then opens for the buy.
        Using h As New Host()
            h.EnterSymbol(2, "PTT")
            Assert.Equal(1, h.Count("StartGetWs PTT"))
            Assert.Equal("PTT", h.Cell(2, 1))
            Assert.Equal(34.5, CDbl(h.Cell(2, 5)))
            Assert.Equal(Color.Green, h.Control.oGridlist.ForeColorMatrix(2, 1))
            Assert.True(h.Editor("tbPrice").Visible)
            Assert.Equal(0, h.Count("SendErrorMsg"))
        End Using
    End Sub
    <Fact>
    Public Sub Job03_PriceAndQuantityGiveCostPLAndTotals()
        Using h As New Host()
            h.EnterSymbol(2, "PTT")
            Host.Type(h.Editor("tbPrice"), "10")
            Assert.True(h.Editor("tbQty").Visible)
            Host.Type(h.Editor("tbQty"), "100")
            Assert.Equal(10, CDbl(h.Cell(2, 2)))
            Assert.Equal(100, CDbl(h.Cell(2, 3)))
            ' Worked cost: 10 × 100 = 1000, plus a fee of 0.2578% (2.578), plus 7% VAT on that fee
            ' (0.18046), gives 1002.75846.
            Assert.Equal(1002.75846, CDbl(h.Cell(2, 4)), 5)
            Assert.Equal(24.5, CDbl(h.Cell(2, 7)))
            ' Worked P/L at Last 34.5: 3450 less a fee of 8.89410 and its VAT of 0.62259 is
            ' 3440.48331. Less the cost of 1002.75846 that is 2437.72, and 2437.72 / 1002.76 is
            ' 243.10%. PortChg is 34.5 − 10.
            Assert.Equal(2437.72, CDbl(h.Cell(2, 8)))
            Assert.Equal(243.1, CDbl(h.Cell(2, 9)))
            Assert.Equal("1,002.76", h.Tool("tstxtTotalCost").Text)
            Assert.Equal("2,437.72", h.Tool("tstxtTotalPL").Text)
            Assert.Equal("243.10", h.Tool("tstxtTotalPPL").Text)
            ' The first field is 0 for row 2 here, and empty in the VAT-driven events of Job08.
            ' Sell price 0 and sell quantity 100 follow the bought quantity, lower and upper are
            ' empty, then VAT and CostMargin.
            Assert.Contains("ItemChange 0|PTT|10|100|0|100|||7|0.2578", h.Events)
            Assert.Equal(0, h.Count("SendErrorMsg"))
        End Using
    End Sub

    <Fact>
    Public Sub Job04_SellViewSwapsLastForSellPriceAndFollowsWithPL()
        Using h As New Host()
            h.Buy(2, "PTT", "10", "100")
            Dim g = h.Control.oGridlist
            ' Last view: SellPrice (column 6) takes no room, PortChg (column 7) does.
            Assert.Equal(g.GetCellLeft(2, 6), g.GetCellLeft(2, 7))
            Assert.True(g.GetCellLeft(2, 8) > g.GetCellLeft(2, 7))
            h.Control.ColumnType = ColType.Sell
            Assert.Equal(g.GetCellLeft(2, 5), g.GetCellLeft(2, 6))
            Assert.True(g.GetCellLeft(2, 7) > g.GetCellLeft(2, 6))
            ' In the Sell view with no sell price, PortChg, P/L and the P/L total all read zero.
            Assert.Equal(0, CDbl(h.Cell(2, 7)))
            Assert.Equal(0, CDbl(h.Cell(2, 8)))
            Assert.Equal("0.00", h.Tool("tstxtTotalPL").Text)
            ' Switching back to Last recomputes the row from the last quote, giving the Job03
            ' figures again.
            h.Control.ColumnType = ColType.Last
            Assert.Equal(34.5, CDbl(h.Cell(2, 5)))
            Assert.Equal(24.5, CDbl(h.Cell(2, 7)))
            Assert.Equal(2437.72, CDbl(h.Cell(2, 8)))
            Assert.Equal("2,437.72", h.Tool("tstxtTotalPL").Text)
        End Using
    End Sub

    <Fact>
    Public Sub Job05_SellPlanGivesSellPLAndTotals()
        Using h As New Host()
            h.Buy(2, "PTT", "10", "100")
            h.Control.ColumnType = ColType.Sell
            h.Click(2, 6)
            Host.Type(h.Editor("tbSellPrice"), "11")
            Assert.Equal(11, CDbl(h.Cell(2, 6)))
            Assert.Equal(1, CDbl(h.Cell(2, 7)))
            ' Worked sell P/L at 11: 1100 less a fee of 2.8358 and its VAT of 0.19851 is
            ' 1096.96569. Less the cost of 1002.75846 that is 94.21.
            Assert.Equal(94.21, CDbl(h.Cell(2, 8)))
            Assert.Equal(9.4, CDbl(h.Cell(2, 9)))
            Assert.Equal("94.21", h.Tool("tstxtTotalPL").Text)
            ' The sell quantity editor, shown by the host.
            h.Editor("tbSellQty").Visible = True
            Host.Type(h.Editor("tbSellQty"), "50")
            ' Selling 50 at 11: 550 less fees of 1.51715 is 548.48285. The whole buy cost of
            ' 1002.75846 is still taken, so the P/L is −454.28.
            Assert.Equal(-454.28, CDbl(h.Cell(2, 8)))
            Assert.Equal("-454.28", h.Tool("tstxtTotalPL").Text)
            ' A sell quantity that is not a number is taken as 0.
            h.Editor("tbSellQty").Visible = True
            Host.Type(h.Editor("tbSellQty"), "abc")
            Assert.Equal(0, CDbl(h.Cell(2, 8)))
            Assert.Equal("0.00", h.Tool("tstxtTotalPL").Text)
            Assert.Equal(0, h.Count("SendErrorMsg"))
        End Using
    End Sub

    <Fact>
    Public Sub Job06_TargetPercentGivesTheSellPrice()
        Using h As New Host()
            h.Buy(2, "PTT", "10", "100")
            h.Control.ColumnType = ColType.Sell
            h.Click(2, 9)
            Assert.True(h.Editor("PerProfitLossTextBox").Visible)
            Host.Type(h.Editor("PerProfitLossTextBox"), "9.41")
            ' The target percent is turned back into a price. 9.41 gives 11, close to the percent
            ' Job05 showed for a sell price of 11.
            Assert.Equal(11, CDbl(h.Cell(2, 6)))
            Assert.Equal(0, h.Count("SendErrorMsg"))
        End Using
    End Sub

    <Fact>
    Public Sub Job07_AlertLimitsAreSetAndCleared()
        Using h As New Host()
            h.EnterSymbol(2, "PTT")
            h.Click(2, 10)
            Host.Type(h.Editor("tbLower"), "30")
            h.Click(2, 11)
            Host.Type(h.Editor("tbUpper"), "40")
            ' The fields are: first field 0, row 2, symbol, the row's price (0, since no price was
            ' entered), the operator (<= for the lower limit, >= for the upper) and the limit
            ' value.
            Assert.Contains("AlertSetting 0|2|PTT|0|<=|30", h.Events)
            Assert.Contains("AlertSetting 0|2|PTT|0|>=|40", h.Events)
            Assert.Equal("40", h.Cell(2, 11))
            h.Click(2, 11)
            ' Typing −1 into the upper editor removes that alert and blanks the upper cell, while
            ' the lower limit stays.
            Host.Type(h.Editor("tbUpper"), "-1")
            Assert.Contains("RemoveAlert PTT|>=", h.Events)
            Assert.Equal("", h.Cell(2, 11))
            Assert.Equal("30", h.Cell(2, 10))
        End Using
    End Sub

    <Fact>
    Public Sub Job08_VatAndCommissionRecalculateRowsAndTotals()
        Using h As New Host()
            h.Buy(2, "PTT", "10", "100")
            Dim oVat As ToolStripTextBox = h.Tool("VatToolStripTextBox")
            oVat.Text = "10"
            Host.Raise(oVat, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
            ' With VAT 10, the 2.578 fee carries 0.2578 VAT, so the cost is 1002.8358.
            Assert.Equal(1002.8358, CDbl(h.Cell(2, 4)), 4)
            Assert.Equal("1,002.84", h.Tool("tstxtTotalCost").Text)
            Assert.Contains("ItemChange |PTT|10|100|0|100|||10|0.2578", h.Events)
            h.Control.CostMargin = 0.25
            ' With CostMargin 0.25, the fee is 2.5 plus 0.25 VAT, so the cost is 1002.75. Setting
            ' the property recalculates as typing in the rate box does.
            Assert.Equal(1002.75, CDbl(h.Cell(2, 4)), 4)
            Assert.Equal("1,002.75", h.Tool("tstxtTotalCost").Text)
            Assert.Contains("ItemChange |PTT|10|100|0|100|||10|0.25", h.Events)
        End Using
    End Sub

    <Fact>
    Public Sub Job09_LiveLastPriceUpdatesTheRowAndTotals()
        Using h As New Host()
            h.Buy(2, "PTT", "10", "100")
            ' A message starting LE for a symbol on the grid updates its Last, PortChg, P/L and
            ' totals. At 35.5: 3550 less fees of 9.79253 is 3540.20747, less the cost 1002.75846
            ' gives 2537.45.
            h.Control.DataIn("LE|PTT|35.50|1.25|34.25|0|0|0|0|44.50|24.00|0")
            Assert.Equal(35.5, CDbl(h.Cell(2, 5)))
            Assert.Equal(25.5, CDbl(h.Cell(2, 7)))
            Assert.Equal(2537.45, CDbl(h.Cell(2, 8)))
            Assert.Equal("2,537.45", h.Tool("tstxtTotalPL").Text)
            Assert.Equal(Color.Green, h.Control.oGridlist.ForeColorMatrix(2, 5))
            h.Control.DataIn("LE|PTT|44.50|10.25|34.25|0|0|0|0|44.50|24.00|0")
            ' The second message turns the Last cell DarkCyan instead of Green.
            Assert.Equal(Color.DarkCyan, h.Control.oGridlist.ForeColorMatrix(2, 5))
            Assert.Equal(0, h.Count("SendErrorMsg"))
        End Using
    End Sub

    <Fact>
    Public Sub Job10_SymbolListSavesRowsAndRates()
        Using h As New Host()
            h.Buy(2, "PTT", "10", "100")
            h.Click(2, 10)
            Host.Type(h.Editor("tbLower"), "30")
            ' '#' splits three sections. First, the symbols of rows 2 to 6 joined by ';'. Second,
            ' the rows joined by '|', each holding row;symbol;price;qty;sell price;sell
            ' qty;lower;upper. Last, VAT and CostMargin.
            Assert.Equal("PTT;;;;#2;PTT;10.00;100.00;0.00;100.00;30;|3;;0.00;0.00;0.00;0.00;;|4;;0.00;0.00;0.00;0.00;;|5;;0.00;0.00;0.00;0.00;;|6;;0.00;0.00;0.00;0.00;;#7;0.2578", h.Control.SymbolList)
        End Using
    End Sub

    ''' <summary>
    ''' Holds three rows (PTT with both limits, KBANK with no limits, and an empty row), VAT 8 and
    ''' CostMargin 0.25.
    ''' </summary>
    Private Const Saved As String = "PTT;KBANK;#2;PTT;10.00;100.00;0.00;100.00;30;40|3;KBANK;140.00;200.00;0.00;200.00;;|4;;0.00;0.00;0.00;0.00;;#8;0.25"

    Private Shared Sub AssertLoaded(ByVal h As Host)
        ' The quotes arrive asynchronously, so the test waits for KBANK's Last. A single
        ' StartGetWs means both symbols went out in one request.
        Assert.True(Host.WaitFor(Function() h.Cell(3, 5) <> ""))
        Assert.Equal(1, h.Count("StartGetWs"))
        Assert.Equal("PTT", h.Cell(2, 1))
        Assert.Equal(34.5, CDbl(h.Cell(2, 5)))
        Assert.Equal("KBANK", h.Cell(3, 1))
        Assert.Equal(200, CDbl(h.Cell(3, 3)))
        Assert.Equal(142.5, CDbl(h.Cell(3, 5)))
        ' Saved limits raise their alerts again on loading, now carrying the saved price of 10.
        Assert.Contains("AlertSetting 0|2|PTT|10|<=|30", h.Events)
        Assert.Contains("AlertSetting 0|2|PTT|10|>=|40", h.Events)
        Assert.Equal("8.00", h.Tool("VatToolStripTextBox").Text)
        Assert.Equal("0.2500", h.Tool("CostMarginToolStripTextBox").Text)
        ' The list reads back exactly as it was set, including the empty third row.
        Assert.Equal(Saved, h.Control.SymbolList)
        Assert.Equal(0, h.Count("SendErrorMsg"))
    End Sub

    <Fact>
    Public Sub Job11_SavedPortfolioLoadsAfterLoadControl()
        Using h As New Host()
            ' Setting the list after LoadControl has already run.
            h.Control.SymbolList = Saved
            AssertLoaded(h)
        End Using
    End Sub

    <Fact>
    Public Sub Job11_SavedPortfolioLoadsBeforeLoadControl()
        Using h As New Host(SymbolList:=Saved)
            AssertLoaded(h)
        End Using
    End Sub

    <Fact>
    Public Sub Job12_EmptySymbolClearsTheRow()
        Using h As New Host()
            h.Buy(2, "PTT", "10", "100")
            ' An empty symbol blanks all eleven cells and zeroes the totals. The test expects two
            ' RemoveAlert events, one for each limit, even though no limit was set.
            h.EnterSymbol(2, "")
            For c As Integer = 1 To 11
                Assert.Equal("", h.Cell(2, c))
            Next
            Assert.Contains("RemoveAlert PTT|<=", h.Events)
            Assert.Equal(2, h.Count("RemoveAlert"))
            Assert.Equal("0.00", h.Tool("tstxtTotalCost").Text)
            Assert.Equal("0.00", h.Tool("tstxtTotalPL").Text)
            Assert.Equal("", h.Control.SymbolList.Split("#"c)(0).Replace(";", ""))
        End Using
    End Sub

    <Fact>
    Public Sub Job13_ClearGridListEmptiesEveryRow()
        Using h As New Host()
            h.Buy(2, "PTT", "10", "100")
            h.EnterSymbol(3, "KBANK")
            ' ItemChange is raised for every data row (0 to 4) with an empty symbol and zero
            ' figures. The rates stay at their defaults.
            h.Control.ClearGridList()
            Assert.Equal("", h.Cell(2, 1))
            Assert.Equal("", h.Cell(3, 1))
            Assert.Equal("", h.Cell(2, 4))
            Assert.Equal("0.00", h.Tool("tstxtTotalCost").Text)
            For i As Integer = 0 To 4
                Assert.Contains("ItemChange " & i & "||0|0|0|0|||7|0.2578", h.Events)
            Next
            Assert.StartsWith(";;;;#", h.Control.SymbolList)
        End Using
    End Sub

    <Fact>
    Public Sub Job14_ReportListsTheViewWithTotals()
        Using h As New Host()
            h.Buy(2, "PTT", "10", "100")
            Dim strReport As String = h.Control.GetReport("Mine")
            Assert.Contains("[Profile:Mine - LastMode]", strReport)
            Dim arrLines() As String = strReport.Split({vbNewLine}, StringSplitOptions.None)
            Dim arrHead() As String = arrLines(2).Split(vbTab).Select(Function(s) s.Trim()).ToArray()
            Assert.Equal({"SYMBOL", "PRICE", "QTY", "COST", "LAST", "PORTCHG", "P/L(LAST)", "%P/L(LAST)", "LOWER", "UPPER", ""}, arrHead)
            Dim arrRow() As String = arrLines(4).Split(vbTab).Select(Function(s) s.Trim()).ToArray()
            Assert.Equal({"PTT", "10.00", "100.00", "1,002.76", "34.50", "24.50", "2,437.72", "243.10", "", "", ""}, arrRow)
            ' Each total sits under its column.
            Dim arrTotal() As String = arrLines.First(Function(l) l.Contains("TOTAL")).Split(vbTab).Select(Function(s) s.Trim()).ToArray()
            ' The totals row puts VAT and CostMargin under Price and Qty, and the totals under
            ' their own columns.
            Assert.Equal({"TOTAL", "VAT=7.00", "CM=0.2578", "1,002.76", "", "", "2,437.72", "243.10", "", "", ""}, arrTotal)
            ' Without a name, the report's profile is Blank.
            Assert.Contains("[Profile:Blank - LastMode]", h.Control.GetReport())
        End Using
    End Sub

    <Fact>
    Public Sub Job15_FeeButtonOpensTheFeePage()
        Using h As New Host()
            Dim strFile As String = Path.Combine(h.Folder, "Temp.html")
            ' The file is written into the host's folder after setup, so the test waits for it
            ' before clicking.
            Assert.True(Host.WaitFor(Function() File.Exists(strFile) AndAlso File.ReadAllText(strFile).Contains("Trading Fee")))
            Dim oButton As ToolStripItem = h.Control.ToolStripButtom.Items("tsbtnDetailsCM")
            oButton.PerformClick()
            Host.Pump()
            Dim oForm As frmDescription = Application.OpenForms.OfType(Of frmDescription)().Single()
            Assert.True(oForm.Visible)
            ' The form's path may use backslashes, so they are replaced before comparing.
            Assert.Equal(strFile, oForm.Path.Replace("\", "/"))
            oForm.Close()
            Assert.Equal(0, h.Count("SendErrorMsg"))
        End Using
    End Sub

    <Fact>
    Public Sub Job16_MouseEventsReachTheHost()
        Using h As New Host()
            h.EnterSymbol(2, "PTT")
            ' Clearing the list drops the loading events, so only the mouse's events are checked.
            h.Events.Clear()
            h.Mouse("MouseDown", 2, 1, MouseButtons.Right)
            Assert.Contains("OpenWith PTT", h.Events)
            h.Mouse("MouseDown", 2, 1)
            Assert.Contains("Drag PTT", h.Events)
            Host.Raise(h.Control.PictureBox, "OnClick", EventArgs.Empty)
            Assert.Contains("Activated", h.Events)
            h.Mouse("MouseDoubleClick", 2, 5, MouseButtons.Left, 2)
            Assert.Contains("DoubleClickColumn PTT|2|5", h.Events)
            ' Hovering over a header cell names its column and highlights it LightYellow. Moving
            ' onto a data row raises MouseLeaveColumn.
            h.Mouse("MouseMove", 1, 3)
            Assert.Contains("MouseOverColumn Qty", h.Events)
            Assert.Equal(Color.LightYellow, h.Control.oGridlist.BackColorMatrix(1, 3))
            h.Mouse("MouseMove", 2, 3)
            Assert.Contains("MouseLeaveColumn", h.Events)
        End Using
    End Sub

    <Fact>
    Public Sub Job17_DroppedSymbolLoadsInTheHoveredRow()
        Using h As New Host()
            ' A list holding only a symbol, with no '#' sections, is loaded into the row under the
            ' mouse on its next move: row 3 here, while row 2 stays empty.
            h.Control.SymbolList = "KBANK"
            h.Mouse("MouseMove", 3, 2)
            Assert.True(Host.WaitFor(Function() h.Cell(3, 1) = "KBANK"))
            Assert.Equal(142.5, CDbl(h.Cell(3, 5)))
            Assert.Equal("", h.Cell(2, 1))
        End Using
    End Sub

    <Fact>
    Public Sub Job18_SpaceMovesTheSymbolEditorAndEscHidesIt()
        Using h As New Host()
            Dim oCombo As ComboBox = h.Control.ComBoBox
            ' The first space shows the symbol editor on row 2, and each further space moves it
            ' down one row.
            h.Control.OnSpacebar()
            Assert.True(oCombo.Visible)
            Assert.Equal(h.Control.oGridlist.GetCellTop(2, 1), oCombo.Top)
            h.Control.OnSpacebar()
            Assert.Equal(h.Control.oGridlist.GetCellTop(3, 1), oCombo.Top)
            h.Control.OnEsc()
            Assert.False(oCombo.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub Job19_AppearanceIsAppliedAfterLoad()
        Using h As New Host()
            h.EnterSymbol(2, "PTT")
            ' Colour and font setters act on a grid that is already loaded. UpColor repaints PTT's
            ' symbol cell, which Job02 saw in Green.
            h.Control.UpColor = Color.Blue
            Assert.Equal(Color.Blue, h.Control.oGridlist.ForeColorMatrix(2, 1))
            h.Control.BgColor = Color.Ivory
            Assert.Equal(Color.Ivory, h.Control.oGridlist.BackColor)
            Assert.Equal(Color.Ivory, h.Control.PictureBox.BackColor)
            h.Control.HeaderBgColor = Color.Maroon
            Assert.Equal(Color.Maroon, h.Control.oGridlist.BackColorMatrix(1, 4))
            h.Control.FontSize = 12
            Assert.Equal(12, h.Control.oGridlist.FontSize)
            h.Control.AutoComplete = False
            Assert.Equal(ComboBoxStyle.Simple, h.Control.ComBoBox.DropDownStyle)
            Assert.Equal(0, h.Count("SendErrorMsg"))
        End Using
    End Sub
End Class

Public Class ServiceTests

    <Fact>
    Public Sub Job20_ServiceSettingsReachBothClientsAndTheirRequests()
        ' One reply for both requests: PTT, then an empty entry for the portfolio's blank row.
        Using r As New Recorder("34.50;0.25;44.50;24.00;0;34.25|"), h As New Host(Url:="http://quotes.invalid/svc")
            With h.Control
                .SetIProxy = New Net.WebProxy("http://127.0.0.1:" & r.Port & "/")
                .KeyAuth = "K-20"
                .SetMySoapVersion = Web.Services.Protocols.SoapProtocolVersion.Soap12
                .SetMyHttpVersion = Net.HttpVersion.Version10
                .SetMyKeepAlive = False
            End With
            h.EnterSymbol(2, "PTT")
            Assert.Equal(34.5, CDbl(h.Cell(2, 5)))
            h.Control.SymbolList = "PTT;#2;PTT;10.00;100.00;0.00;100.00;;|3;;0.00;0.00;0.00;0.00;;#7;0.2578"
            ' One request comes from EnterSymbol and one from the list's loading, which asks for
            ' all its symbols together.
            Assert.True(Host.WaitFor(Function() r.Requests.Count = 2))
            For Each strRequest As String In r.Requests
                ' Through a proxy, the request line carries the absolute URL. HTTP/1.0, SOAP 1.2
                ' and no keep-alive show that every setting reached both requests.
                Assert.StartsWith("POST http://quotes.invalid/svc HTTP/1.0", strRequest)
                Assert.Contains("application/soap+xml", strRequest)
                Assert.DoesNotContain("keep-alive", strRequest.ToLower())
                Assert.Contains("<key>K-20</key>", strRequest)
                Assert.Contains("<code>034</code>", strRequest)
            Next
            ' The symbol field joins the portfolio's symbols with ';', and the blank row adds the
            ' empty entry after PTT.
            Assert.Contains("<symbol>PTT;</symbol>", r.Requests.Last())
            Assert.Equal(0, h.Count("SendErrorMsg"))
        End Using
    End Sub
End Class

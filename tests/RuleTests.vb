' The rules the jobs rest on (clsSymbol, clsListOfSymbols, mdlFunctions) and the error paths the
' control checks.

Public Class RuleTests

    Private Shared Function Bought() As clsSymbol
        ' A holding of 100 at 10 with a plan to sell all 100 at 11.
        Return New clsSymbol With {.Symbol = "PTT", .Price = 10, .Qty = 100, .SellPrice = 11, .SellQty = 100}
    End Function

    <Fact>
    Public Sub SellProceedsAndTheTargetPriceAreInverse()
        Dim oSymbol As clsSymbol = Bought()
        oSymbol.CalCulateSell(0.25, 7)
        ' Cost: 1000 plus a fee of 0.25% (2.5) plus 7% VAT on it (0.175) is 1002.675. Sell: 1100 −
        ' 2.75 − 0.1925 = 1097.0575, so the P/L is 94.3825, rounded to 94.38, and 94.38 / 1002.675
        ' is 9.41%.
        Assert.Equal(1002.675D, oSymbol.Cost)
        Assert.Equal(94.38D, oSymbol.SellPL)
        Assert.Equal(9.41D, oSymbol.SellPerPL)
        Assert.Equal(11.0, Math.Round(oSymbol.CalCulateNewPrice(0.25, 7), 2))
        oSymbol.SellQty = 0
        ' With no sell quantity, the price search returns 0.
        Assert.Equal(0.0, oSymbol.CalCulateNewPrice(0.25, 7))
        ' Without a sell plan the sell figures are zero and the cost stays.
        oSymbol.CalCulateSell(0.25, 7)
        Assert.Equal(0D, oSymbol.SellPL)
        Assert.Equal(1002.675D, oSymbol.Cost)
    End Sub

    <Fact>
    Public Sub LastValuationUsesTheLastPriceAndClearsCostWithoutAHolding()
        Dim oSymbol As clsSymbol = Bought()
        oSymbol.Last = 11
        ' PortChg is Last − Price. A Last of 11 gives the same P/L as the sell plan at 11.
        Assert.Equal(1.0, oSymbol.PortChg)
        oSymbol.CalCulateLast(0.25, 7)
        Assert.Equal(1002.675D, oSymbol.Cost)
        Assert.Equal(94.38D, oSymbol.ProfitLoss)
        Assert.Equal(9.41D, oSymbol.ProfitLossPercent)
        oSymbol.Price = 12
        Assert.Equal(-1.0, oSymbol.PortChg)
        ' SellChg is SellPrice − Price, so 11 − 12 = −1.
        Assert.Equal(-1.0, oSymbol.SellChg)
        oSymbol.Qty = 0
        oSymbol.CalCulateLast(0.25, 7)
        ' With no quantity held, the cost and P/L are cleared.
        Assert.Equal(0D, oSymbol.Cost)
        Assert.Equal(0D, oSymbol.ProfitLoss)
    End Sub

    <Fact>
    Public Sub TotalsSkipRowsWithoutASymbolAndNeverDivideByZero()
        Dim oList As New clsListOfSymbols
        oList.Symbols.Add(New clsSymbol With {.Symbol = "A", .Cost = 1000, .ProfitLoss = 50, .SellPL = -20})
        oList.Symbols.Add(New clsSymbol With {.Symbol = "", .Cost = 500, .ProfitLoss = 7, .SellPL = 7})
        oList.CalTotalCost()
        oList.CalToTalPLLast()
        oList.CalToTalPLSell()
        oList.CalToTalperPLLast()
        oList.CalToTalperPLSell()
        ' The row with an empty symbol is left out, so only A's 1000 counts. The percents are 50 /
        ' 1000 = 5 and −20 / 1000 = −2.
        Assert.Equal(1000D, oList.TotalCost)
        Assert.Equal(50D, oList.TotalPLLast)
        Assert.Equal(5D, oList.TotaPerPLLast)
        Assert.Equal(-2D, oList.TotalPerPLSell)
        Dim oEmpty As New clsListOfSymbols
        oEmpty.CalToTalperPLLast()
        ' An empty list gives a 0 percent and no division.
        Assert.Equal(0D, oEmpty.TotaPerPLLast)
        Assert.Equal("", oEmpty.GetSymbol())
        Assert.False(oList.CheckSymbolInList())
        Assert.True(oList.CheckSymbolInList("A"))
    End Sub

    <Fact>
    Public Sub SaveFormatHoldsSymbolsRowsAndRates()
        Dim oList As New clsListOfSymbols With {.VatRate = 7, .CostMargin = 0.25}
        oList.Symbols.Add(New clsSymbol With {.Row = 2, .Symbol = "A", .Price = 1234.5, .Qty = 1000, .Lower = "10", .Upper = ""})
        oList.Symbols.Add(New clsSymbol With {.Row = 3})
        ' Price and quantity get thousands separators and two decimals, the limits stay as text,
        ' and a row with no symbol keeps zeros.
        Assert.Equal("A;#2;A;1,234.50;1,000.00;0.00;0.00;10;|3;;0.00;0.00;0.00;0.00;;#7;0.25", oList.GetSymbolList())
        ' With no rows, the first two sections are empty, leaving "##" before the rates.
        Assert.Equal("##7;0.25", New clsListOfSymbols With {.VatRate = 7, .CostMargin = 0.25}.GetSymbolList())
    End Sub

    <Fact>
    Public Sub NumberChecksAndFormats()
        Assert.Equal("1,234.50", SetFormat("1234.5"))
        Assert.Equal("", SetFormat("abc"))
        Assert.Equal("0.00", ChkVal(""))
        Assert.Equal("0.00", ChkVal("x"))
        Assert.Equal("12.30", ChkVal("12.3"))
        Assert.True(CheckCompleteNumber("0.5"))
        ' A complete number must be above zero, so 0.5 passes but 0 and −1 fail.
        Assert.False(CheckCompleteNumber("0"))
        Assert.False(CheckCompleteNumber("-1"))
        Assert.False(CheckCompleteNumber("abc"))
        ' The rate check takes zero and negatives but rejects an empty text.
        Assert.True(CheckComplateNumberVatCM("0"))
        Assert.True(CheckComplateNumberVatCM("-1"))
        Assert.False(CheckComplateNumberVatCM(""))
    End Sub
End Class

Public Class ErrorPathTests

    <Fact>
    Public Sub RejectedQuantityKeepsTheOldOneAndTellsTheUser()
        Using h As New Host(), oBoxes As New MessageBoxCloser
            h.Buy(2, "PTT", "10", "100")
            ' Fractional, negative and non-numeric quantities are each refused with one message
            ' box. The old quantity of 100 and the cost totals stay.
            For Each strQty As String In {"12.5", "-3", "abc"}
                h.Click(2, 3)
                Host.Type(h.Editor("tbQty"), strQty)
                Assert.Equal(100, CDbl(h.Cell(2, 3)))
            Next
            Assert.Equal(3, oBoxes.Texts.Count)
            Assert.Contains("PTT", oBoxes.Texts(0))
            Assert.Contains("not accepted", oBoxes.Texts(0))
            Assert.Equal("1,002.76", h.Tool("tstxtTotalCost").Text)
        End Using
    End Sub

    <Fact>
    Public Sub UnknownSymbolRequestsNothingAndKeyPressCommitsWithoutAutoComplete()
        Using h As New Host()
            ' An unknown symbol sends no request and leaves the cell empty. EnterSymbol waits out
            ' its timeout here.
            h.EnterSymbol(2, "NOSUCH")
            Assert.Equal(0, h.Count("StartGetWs"))
            Assert.Equal("", h.Cell(2, 1))
            h.Control.AutoComplete = False
            h.Click(3, 1)
            ' With AutoComplete off, Enter through KeyPress commits the symbol, and lowercase
            ' input is loaded as KBANK.
            Host.Type(h.Control.ComBoBox, "kbank")
            Assert.True(Host.WaitFor(Function() h.Cell(3, 1) = "KBANK"))
            Assert.Equal(1, h.Count("StartGetWs KBANK"))
            Assert.Equal(142.5, CDbl(h.Cell(3, 5)))
        End Using
    End Sub

    <Fact>
    Public Sub FailedQuoteRequestIsReportedAndTheNextOneWorks()
        Using r As New Recorder("", Silent:=True), h As New Host(Url:="http://127.0.0.1:" & r.Port & "/")
            ' The silent Recorder never answers, so the 300 ms timeout ends the call. The error is
            ' raised as SendErrorMsg and the row stays empty.
            h.Control.SetMyTimeOut = 300
            h.EnterSymbol(2, "PTT")
            Assert.Contains(h.Events, Function(e) e.StartsWith("SendErrorMsg Sub ws_ReturnValueCompleted"))
            Assert.Equal("", h.Cell(2, 1))
            ' Pointing URL at the shared server lets the next request succeed on the same control.
            h.Control.URL = Host.ServerUrl()
            h.EnterSymbol(2, "PTT")
            Assert.Equal("PTT", h.Cell(2, 1))
        End Using
    End Sub

    <Fact>
    Public Sub FeedIgnoresOtherMessagesAndSymbols()
        Using h As New Host()
            h.Buy(2, "PTT", "10", "100")
            ' Messages for symbols not on the grid, or with a prefix other than LE, change neither
            ' the Last nor the totals.
            h.Control.DataIn("LE|KBANK|150.00|7.50|142.50|0|0|0|0|185.00|100.00|0")
            h.Control.DataIn("PO|PTT|40.00|5.75|34.25|0|0|0|0|44.50|24.00|0")
            Assert.Equal(34.5, CDbl(h.Cell(2, 5)))
            Assert.Equal("2,437.72", h.Tool("tstxtTotalPL").Text)
            Assert.Equal(0, h.Count("SendErrorMsg"))
        End Using
    End Sub

    <Fact>
    Public Sub RejectedPriceAndRatesKeepTheirOldValues()
        Using h As New Host()
            h.Buy(2, "PTT", "10", "100")
            h.Click(2, 2)
            ' A non-numeric price is dropped, keeping 10 and the cost total.
            Host.Type(h.Editor("tbPrice"), "abc")
            Assert.Equal(10, CDbl(h.Cell(2, 2)))
            Assert.Equal("1,002.76", h.Tool("tstxtTotalCost").Text)
            Dim oVat As ToolStripTextBox = h.Tool("VatToolStripTextBox")
            ' A non-numeric VAT puts the box back to 7.00 and keeps Vat at 7, without an error
            ' event.
            Host.Type(oVat, "abc")
            Assert.Equal("7.00", oVat.Text)
            Assert.Equal(7.0, h.Control.Vat)
            Assert.Equal(0, h.Count("SendErrorMsg"))
        End Using
    End Sub
End Class

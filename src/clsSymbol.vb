''' <summary>
''' Holds one position: the buy side (Price, Qty), the latest price (Last) and a planned sale
''' (SellPrice, SellQty). From these it derives cost, profit/loss and percentage figures. Setting
''' Price, Last or SellPrice at once refreshes the simple differences PortChg and SellChg. The
''' fee-aware figures are only filled in when CalCulateLast or CalCulateSell runs with a cost-margin
''' and VAT percentage. CalCulateNewPrice reverses the sell formula, and several getters round their
''' value to two decimals before returning it, so later arithmetic works on rounded numbers.
''' </summary>
Public Class clsSymbol
    Dim strSymbol As String
    Dim dblPrice As Double
    Dim intQty As Integer
    Dim dblLast As Double
    Dim dblSellPrice As Double
    Dim intSellQty As Integer
    Dim strLower As String
    Dim strUpper As String
    Dim decCost As Decimal
    Dim dblPortChg As Double
    Dim decPl As Decimal
    Dim decPerPl As Decimal
    Dim intRow As Integer
    Dim decSellPl As Decimal
    Dim decSellPerPl As Decimal
    Dim dblCeiling As Double
    Dim dblFloor As Double
    Dim dblPrev As Double
    Dim dblChg As Double
    Dim dblSellChg As Double
    Dim dblIPO As Double
    Public Sub New()
        ' Default bounds; nothing in this class checks prices against them.
        dblCeiling = 99999
        dblFloor = 0.01
    End Sub
    Public Property Ipo As Double
        Get
            ' Formatting with "#,##0.00" and converting back to Double rounds the returned value
            ' to two places, while the field keeps full precision.
            Return Format(dblIPO, "#,##0.00")
        End Get
        Set(ByVal value As Double)
            dblIPO = value
        End Set
    End Property
    Public Property SellChg As Double
        Get
            Return dblSellChg
        End Get
        Set(ByVal value As Double)
            dblSellChg = value
        End Set
    End Property
    Public Property Change As Double
        Get
            Return dblChg
        End Get
        Set(ByVal value As Double)
            dblChg = value
        End Set
    End Property
    Public Property Prev As Double
        Get
            Return dblPrev
        End Get
        Set(ByVal value As Double)
            dblPrev = value
        End Set
    End Property
    Public Property Ceiling As Double
        Get
            Return dblCeiling
        End Get
        Set(ByVal value As Double)
            If dblCeiling <> value Then dblCeiling = value
        End Set
    End Property
    Public Property Floor As Double
        Get
            Return dblFloor
        End Get
        Set(ByVal value As Double)
            If dblFloor <> value Then dblFloor = value
        End Set
    End Property
    Public Property SellPerPL As Decimal
        Get
            Return Format(decSellPerPl, "#,##0.00")
        End Get
        Set(ByVal value As Decimal)
            If decSellPerPl <> value Then decSellPerPl = value
        End Set
    End Property
    Public Property SellPL As Decimal
        Get
            Return Format(decSellPl, "#,##0.00")
        End Get
        Set(ByVal value As Decimal)
            If decSellPl <> value Then decSellPl = value
        End Set
    End Property
    Public Property Row As Integer
        Get
            Return intRow
        End Get
        Set(ByVal value As Integer)
            If intRow <> value Then intRow = value
        End Set
    End Property
    Public Property Symbol As String
        Get
            Return strSymbol
        End Get
        Set(ByVal value As String)
            If strSymbol <> value Then strSymbol = value
        End Set
    End Property
    Public Property Price As Double
        Get
            Return Format(dblPrice, "#,##0.00")
        End Get
        Set(ByVal value As Double)
            If dblPrice <> value Then
                dblPrice = value
                ' Price feeds both PortChg and SellChg, so both are refreshed whenever it changes.
                CalPortChg()
                ' SellChg is only set when both prices are positive and is 0 otherwise; Price 10
                ' with SellPrice 11 gives 1.
                If dblSellPrice > 0 AndAlso dblPrice > 0 Then
                    SellChg = (dblSellPrice - dblPrice)
                Else
                    SellChg = 0
                End If

            End If
        End Set
    End Property
    Public Property Qty As Integer
        Get
            Return intQty
        End Get
        Set(ByVal value As Integer)
            If intQty <> value Then intQty = value
        End Set
    End Property
    Public Property Last As Double
        Get
            Return dblLast
        End Get
        Set(ByVal value As Double)
            If dblLast <> value Then
                dblLast = value
                ' Only PortChg follows Last; ProfitLoss waits for CalCulateLast.
                CalPortChg()
            End If
        End Set
    End Property
    Public Property SellPrice As Double
        Get
            Return Format(dblSellPrice, "#,##0.00")
        End Get
        Set(ByVal value As Double)
            If dblSellPrice <> value Then
                dblSellPrice = value
                ' Same rule as the Price setter, so SellChg comes out the same whichever price is
                ' set last.
                If dblSellPrice > 0 AndAlso dblPrice > 0 Then
                    SellChg = (dblSellPrice - dblPrice)
                Else
                    SellChg = 0
                End If
            End If
        End Set
    End Property
    Public Property SellQty As Integer
        Get
            Return intSellQty
        End Get
        Set(ByVal value As Integer)
            If intSellQty <> value Then intSellQty = value
        End Set
    End Property
    Public Property Lower As String
        Get
            Return strLower
        End Get
        Set(ByVal value As String)
            If strLower <> value Then strLower = value
        End Set
    End Property
    Public Property Upper As String
        Get
            Return strUpper
        End Get
        Set(ByVal value As String)
            If strUpper <> value Then strUpper = value
        End Set
    End Property
    Public Property Cost As Decimal
        Get
            Return decCost
        End Get
        Set(ByVal value As Decimal)
            If decCost <> value Then decCost = value
        End Set
    End Property
    Public Property PortChg As Double
        Get
            Return Format(dblPortChg, "#,##0.00")
        End Get
        Set(ByVal value As Double)
            If dblPortChg <> value Then dblPortChg = value
        End Set
    End Property
    Public Property ProfitLoss As Decimal
        Get
            Return Format(decPl, "#,##0.00")
        End Get
        Set(ByVal value As Decimal)
            If decPl <> value Then decPl = value
        End Set
    End Property
    Public Property ProfitLossPercent As Decimal
        Get
            Return Format(decPerPl, "#,##0.00")
        End Get
        Set(ByVal value As Decimal)
            If decPerPl <> value Then decPerPl = value
        End Set
    End Property
	Public Function CalCulateNewPrice(dblCM As Double, dblVat As Double) As Double
        Try
            If SellQty <> 0 Then
                ' Solves CalCulateSell's formula for the sale amount, amount = Cost*(1 + pct/100)
                ' / (1 - cm/100 - cm*vat/10000), then divides by SellQty. Cost 1000, SellPerPL 10,
                ' cm 0.25 and vat 7 give 1100 / 0.997325 ≈ 1102.95, or about 11.03 per unit for
                ' 100 units. With SellQty 0 the function returns 0.
                CalCulateNewPrice = ((((SellPerPL * Cost) / 100) + Cost) / (1 - (dblCM / 100) - (dblCM * dblVat / 10000))) / SellQty
            End If
        Catch ex As Exception

        End Try
    End Function
    Public Sub CalCulateSell(dblCM As Double, dblVat As Double)
        Try
            Dim dContAmount As Double
            Dim dVat As Double
            Dim dTotal As Double
            Dim dUnitDelivery As Double
            Dim dUnitPrice As Double
            Dim dTotalAmount As Double
            Dim dCostVat As Double
            Dim dPL As Double
            ' Cost is price times quantity plus the margin fee and VAT on that fee, and the sale
            ' amount loses the same fee and VAT. With cm 0.25 and vat 7, Price 10 and Qty 100 give
            ' Cost 1002.675, and selling 100 at 11 gives 1100 - 2.75 - 0.1925 - 1002.675 =
            ' 94.3825.
            If SellPrice > 0 AndAlso SellQty > 0 Then
                dContAmount = (Price * Qty)
                dUnitDelivery = (dContAmount * (dblCM / 100))
                dCostVat = (dUnitDelivery * (dblVat / 100))
                dTotal = (dContAmount + dUnitDelivery + dCostVat)
                Cost = dTotal
                dTotalAmount = (SellQty * SellPrice)
                dUnitPrice = (dTotalAmount * dblCM) / 100
                dVat = (dUnitPrice * dblVat) / 100
                dPL = (dTotalAmount - (dUnitPrice + dVat)) - dTotal
                SellPL = dPL
                If dTotal <= 0 Then
                    SellPerPL = 0
                Else
                    ' Reads back the rounded SellPL, so the example gives 94.38 * 100 / 1002.675 ≈
                    ' 9.41.
                    SellPerPL = ((SellPL * 100) / dTotal)
                End If
            Else
                ' Both sell figures are zeroed, but Cost keeps whatever it last held.
                SellPL = 0
                SellPerPL = 0
            End If
        Catch ex As Exception
            ' The original message becomes the second constructor argument, which
            ' ArgumentException treats as the parameter name; no inner exception is passed.
            Throw New ArgumentException("Sub CalCulateSell ", ex.Message)
        End Try
    End Sub
    Private Sub CalPortChg()
        Try
            ' Uses the rounded Price getter, so Last 10.5 against Price 10 gives 0.5, and a zero
            ' Price leaves 0.
            If Price <> 0 Then
                PortChg = Last - Price
            Else
                PortChg = 0
            End If
        Catch ex As Exception
            Throw New ArgumentException("Sub CalPortChg ", ex.Message)
        End Try
    End Sub
    Public Sub CalCulateLast(dblCM As Double, dblVat As Double)
        Try
            Dim dContAmount As Double
            Dim dVat As Double
            Dim dTotal As Double
            Dim dUnitDelivery As Double
            Dim dUnitPrice As Double
            Dim dTotalAmount As Double
            Dim dCostVat As Double
            Dim dPL As Double
            ' Same cost formula as CalCulateSell, but it values the whole Qty at Last. With the
            ' earlier numbers and Last 10.5 this gives 1050 - 2.625 - 0.18375 - 1002.675 =
            ' 44.51625.
            If Price > 0 AndAlso Qty > 0 Then
                dContAmount = (Price * Qty)
                dUnitDelivery = (dContAmount * (dblCM / 100))
                dCostVat = (dUnitDelivery * (dblVat / 100))
                dTotal = (dContAmount + dUnitDelivery + dCostVat)
                Cost = dTotal
                dTotalAmount = (Qty * Last)
                dUnitPrice = (dTotalAmount * dblCM) / 100
                dVat = (dUnitPrice * dblVat) / 100
                dPL = (dTotalAmount - (dUnitPrice + dVat)) - dTotal
                ProfitLoss = dPL
                If dTotal <= 0 Then
                    ProfitLossPercent = 0
                Else
                    ' Uses the rounded ProfitLoss, so 44.52 * 100 / 1002.675 ≈ 4.44.
                    ProfitLossPercent = ((ProfitLoss * 100) / dTotal)
                End If
            Else
                ProfitLoss = 0
                ProfitLossPercent = 0
                ' Unlike the sell path, Cost is cleared here too, so a later CalTotalCost adds
                ' nothing for this record.
                Cost = 0
            End If
        Catch ex As Exception
            Throw New ArgumentException("Sub CalCulateLast ", ex.Message)
        End Try
    End Sub
End Class

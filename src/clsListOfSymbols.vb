''' <summary>
''' Keeps a list of clsSymbol records with portfolio-wide totals, a VAT rate and a cost margin. It
''' can turn the list into a delimited string, test whether a symbol is present, and add up each
''' record's Cost, ProfitLoss and SellPL. The percentage routines read the stored total fields
''' directly, so CalTotalCost and the matching CalToTalPL routine must run before CalToTalperPLLast
''' or CalToTalperPLSell. Otherwise those routines divide stale values. Records with an empty Symbol
''' are left out of every sum.
''' </summary>
Public Class clsListOfSymbols
    Dim decTotalPlLast As Decimal
    Dim decTotalPlSell As Decimal
    Dim decTotalPerPlLast As Decimal
    Dim decTotalPerPlSell As Decimal
    Dim decTotalCost As Decimal
    Dim oSymbols As New List(Of clsSymbol)
    ''' <summary>
    ''' Both are percentages, defaulting to 7 and 0.25, and they form the last section of
    ''' GetSymbolList's output.
    ''' </summary>
    Dim dblVat As Double = 7
    Dim dblCM As Double = 0.25
    Public Sub New()
    End Sub
    Public Property Symbols As List(Of clsSymbol)
        Set(ByVal value As List(Of clsSymbol))
            oSymbols = value
        End Set
        Get
            Return oSymbols
        End Get
    End Property
    Public Property TotalCost As Decimal
        Get
            Return decTotalCost
        End Get
        Set(ByVal value As Decimal)
            If decTotalCost <> value Then decTotalCost = value
        End Set
    End Property
    Public Property TotalPLLast As Decimal
        Get
            Return decTotalPlLast
        End Get
        Set(ByVal value As Decimal)
            If decTotalPlLast <> value Then decTotalPlLast = value
        End Set
    End Property
    Public Property TotalPLSell As Decimal
        Get
            Return decTotalPlSell
        End Get
        Set(ByVal value As Decimal)
            If decTotalPlSell <> value Then decTotalPlSell = value
        End Set
    End Property
    Public Property TotaPerPLLast As Decimal
        Get
            Return decTotalPerPlLast
        End Get
        Set(ByVal value As Decimal)
            If decTotalPerPlLast <> value Then decTotalPerPlLast = value
        End Set
    End Property
    Public Property TotalPerPLSell As Decimal
        Get
            Return decTotalPerPlSell
        End Get
        Set(ByVal value As Decimal)
            If decTotalPerPlSell <> value Then decTotalPerPlSell = value
        End Set
    End Property
    Public Property VatRate As Double
        Get
            Return dblVat
        End Get
        Set(ByVal value As Double)
            dblVat = value
        End Set
    End Property
    Public Property CostMargin As Double
        Get
            Return dblCM
        End Get
        Set(ByVal value As Double)
            dblCM = value
        End Set
    End Property
    Public Function GetSymbol() As String
        Dim s As String = ""
        ' With an empty list s stays empty, and the Substring call below throws on a length of -1;
        ' the empty Catch then returns an empty string.
        Try
            For Each oRec As clsSymbol In Symbols
                s &= oRec.Symbol & ";"
            Next
            'remove trailing separator
            s = s.Substring(0, s.Length - 1)
        Catch ex As Exception

        End Try
        Return s
    End Function
    Public Function GetSymbolList() As String
        Dim s As String = ""
        Dim oRec As clsSymbol
        Dim strSymbol As String
        Dim strSymbolList As String
        Dim strSringConcat As String
        Dim i As Integer
        Try
            strSymbol = ""
            strSymbolList = ""
            strSringConcat = ""
            oRec = Nothing
            ' The plain symbol list becomes the first section of the result.
            strSymbol = GetSymbol()
            For i = 0 To Symbols.Count - 1
                oRec = Symbols.Item(i)
                ' Each row has eight ;-separated fields in a fixed order: Row, Symbol, Price, Qty,
                ' SellPrice, SellQty, Lower, Upper, with the numeric ones passed through
                ' SetFormat.
                strSymbolList = oRec.Row & ";" & oRec.Symbol & ";" & SetFormat(oRec.Price) & ";" & SetFormat(oRec.Qty) & ";" & SetFormat(oRec.SellPrice) & ";" & SetFormat(oRec.SellQty) & ";" & oRec.Lower & ";" & oRec.Upper
                ' Rows are joined with | so that nothing comes before the first row.
                If strSringConcat <> "" Then
                    strSringConcat = strSringConcat & "|" & strSymbolList
                Else
                    strSringConcat = strSymbolList
                End If
            Next i
            ' The result has three #-separated sections: symbols, rows, then VatRate;CostMargin,
            ' so symbols A and B give the shape A;B#row1|row2#vat;margin.
            s = s & strSymbol & "#" & strSringConcat & "#" & VatRate & ";" & CostMargin
        Catch ex As Exception

        End Try
        Return s
    End Function
    Public Function CheckSymbolInList(Optional ByVal Symbol As String = "") As Boolean
        ' An empty argument, or no exact match, returns False; the first match returns True at
        ' once.
        CheckSymbolInList = False
        Try
            If Symbol <> "" Then
                For Each oRec As clsSymbol In Symbols
                    If oRec.Symbol = Symbol Then CheckSymbolInList = True : Exit Function
                Next
            End If
        Catch ex As Exception

        End Try
    End Function
    Public Sub CalTotalCost()
        Try
            ' Reset before summing so that repeated calls do not accumulate.
            TotalCost = 0
            For Each oRec As clsSymbol In Symbols
                ' In VB a Nothing string compares equal to "", so records with a null Symbol are
                ' skipped as well.
                If oRec.Symbol <> "" Then TotalCost += oRec.Cost
            Next
        Catch ex As Exception

        End Try
    End Sub
    Public Sub CalToTalPLLast()
        Try
            TotalPLLast = 0
            For Each oRec As clsSymbol In Symbols
                If oRec.Symbol <> "" Then TotalPLLast += oRec.ProfitLoss
            Next
        Catch ex As Exception

        End Try
    End Sub
    Public Sub CalToTalPLSell()
        Try
            TotalPLSell = 0
            For Each oRec As clsSymbol In Symbols
                If oRec.Symbol <> "" Then TotalPLSell += oRec.SellPL
            Next
        Catch ex As Exception

        End Try
    End Sub
    Public Sub CalToTalperPLLast()
        Try
            TotaPerPLLast = 0
            ' Reads the stored totals, so CalTotalCost and CalToTalPLLast must run first;
            ' TotalPLLast 50 over TotalCost 1000 gives 5, and a zero cost yields 0 instead of a
            ' division error.
            If decTotalCost <> 0 Then
                TotaPerPLLast = (decTotalPlLast / decTotalCost) * 100
            Else
                TotaPerPLLast = 0
            End If
        Catch ex As Exception

        End Try
    End Sub
    Public Sub CalToTalperPLSell()
        Try
            TotalPerPLSell = 0
            ' Same rule over TotalPLSell, so CalToTalPLSell must run first.
            If decTotalCost <> 0 Then
                TotalPerPLSell = (decTotalPlSell / decTotalCost) * 100
            Else
                TotalPerPLSell = 0
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class

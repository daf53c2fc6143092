' Example host of wcPortfolioSet: a Form with the control docked, its quotes from the quote
' service at URL, its live prices from standard input (one feed line a line), its events printed
' to standard output.
'
' Usage: Example.exe [URL] [PORTFOLIO FILE]   (URL defaults to http://127.0.0.1:8080/)

Public Module Program

    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to whatever control is assigned here. Main
    ''' assigns it once, before Application.Run, and the feed thread and key handler read it after
    ''' that.
    ''' </summary>
    Private WithEvents oPortfolio As wcPortfolioSet

    Public Sub Main(ByVal args() As String)
        Dim strUrl As String = If(args.Length > 0, args(0), "http://127.0.0.1:8080/")
        ' An empty file argument turns off both loading at start and saving on close.
        Dim strFile As String = If(args.Length > 1, args(1), "")
        Dim oForm As New Form With {.Text = "Portfolio SET", .Width = 1100, .Height = 600}
        oPortfolio = New wcPortfolioSet With {.Dock = DockStyle.Fill}
        oForm.Controls.Add(oPortfolio)

        ' The settings are assigned before LoadControl is called, and the saved symbol list is
        ' applied only after it: 20 rows, with the temp folder as Path.
        SetUp(oPortfolio, strUrl, 20, Path.GetTempPath())
        oPortfolio.LoadControl()
        ' A missing file leaves the list as LoadControl left it. The close handler checks only
        ' that a name was given, so the file is written on close anyway.
        If strFile <> "" AndAlso File.Exists(strFile) Then oPortfolio.SymbolList = File.ReadAllText(strFile).Trim()

        AddHandler oForm.KeyDown, AddressOf Form_KeyDown
        ' KeyPreview lets the form see KeyDown before the focused child does, which is how
        ' Form_KeyDown can take Space and Esc.
        oForm.KeyPreview = True
        ' The symbol list is saved before the report is printed.
        AddHandler oForm.FormClosing,
            Sub()
                If strFile <> "" Then File.WriteAllText(strFile, oPortfolio.SymbolList)
                Console.WriteLine(oPortfolio.GetReport("Example"))
            End Sub
        ' The feed starts on Shown, when the form's handle exists, because BeginInvoke needs one.
        AddHandler oForm.Shown, Sub() StartFeed(oForm)
        Application.Run(oForm)
    End Sub

    ''' <summary>
    ''' The host's settings: service, rows, fonts, colours, and the symbols the control accepts.
    ''' </summary>
    Public Sub SetUp(ByVal oControl As wcPortfolioSet, ByVal Url As String, ByVal Rows As Integer, ByVal Folder As String)
        With oControl
            .URL = Url
            .KeyAuth = "EXAMPLE"
            .Rows = Rows
            .FontName = "Tahoma"
            .FontSize = 9
            .UpColor = Color.Green
            .DownColor = Color.Red
            .NoChgColor = Color.Goldenrod
            .CeilingColor = Color.DarkCyan
            .FloorColor = Color.DeepPink
            .NormalColor = Color.Black
            .ValueColor = Color.Navy
            .VolumeColor = Color.Teal
            .HeaderBgColor = Color.SteelBlue
            .FontHeaderColor = Color.White
            .BgColor = Color.White
            .GridColor = Color.Silver
            .FlashColor = Color.Yellow
            .BgLinkColor = Color.LightYellow
            .AutoComplete = True
            .Flash = True
            .ToolTip = True
            .Path = Folder
            ' The control accepts only symbols that the quote service lists.
            Dim strQuotes As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "quotes.txt")
            ' quotes.txt must sit beside the executable, or ReadAllLines throws. Each line
            ' containing ";" adds the text before its first ";", so a line A;B adds A. Lines
            ' without ";" are skipped.
            .ComBoBox.AutoCompleteCustomSource.AddRange(File.ReadAllLines(strQuotes).Where(Function(l) l.Contains(";")).Select(Function(l) l.Split(";"c)(0)).ToArray())
        End With
    End Sub

    ''' <summary>
    ''' Hands each line of standard input to DataIn on the UI thread.
    ''' </summary>
    Private Sub StartFeed(ByVal oForm As Form)
        Dim oReader As New Threading.Thread(
            Sub()
                Dim strLine As String = Console.ReadLine()
                While strLine IsNot Nothing
                    ' Each iteration gets its own strMsg. If the lambda captured strLine instead,
                    ' a queued call could see a later line.
                    Dim strMsg As String = strLine
                    ' BeginInvoke queues DataIn on the UI thread without making the reader wait.
                    ' The loop ends when ReadLine returns Nothing at the end of input.
                    oForm.BeginInvoke(Sub() oPortfolio.DataIn(strMsg))
                    strLine = Console.ReadLine()
                End While
            End Sub)
        ' A background thread blocked in ReadLine does not keep the process alive after the form
        ' closes.
        oReader.IsBackground = True
        oReader.Start()
    End Sub

    ''' <summary>
    ''' Space and Esc go to the control when no cell editor has focus.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' The keys pass through untouched while a text box is the form's active control or the
        ' combo box has focus, so typing in an editor is not taken as a command.
        If TypeOf CType(sender, Form).ActiveControl Is TextBoxBase OrElse oPortfolio.ComBoBox.Focused Then Exit Sub
        If e.KeyCode = Keys.Space Then
            oPortfolio.OnSpacebar()
            e.Handled = True
        ElseIf e.KeyCode = Keys.Escape Then
            oPortfolio.OnEsc()
            e.Handled = True
        End If
    End Sub

    Private Sub Print(ByVal strText As String)
        Console.WriteLine(strText)
    End Sub

    Private Sub oPortfolio_SendErrorMsg(SubName As String, ErrorMsg As String) Handles oPortfolio.SendErrorMsg
        ' The control's handler names can end with a space, as in "Sub tbQty_KeyPress ", so Trim
        ' keeps the colon next to the name.
        Print("SendErrorMsg " & SubName.Trim() & ": " & ErrorMsg)
    End Sub
    Private Sub oPortfolio_ItemChange(Page As Byte, index As String, Symbol As String, Price As String, Qty As String, SellPrice As String, SellQty As String, Lower As String, Upper As String, Vat As String, CM As String) Handles oPortfolio.ItemChange
        ' Page is not printed. index arrives as the symbol's grid row minus 2, as the editor
        ' handlers raise it.
        Print(String.Join(" ", "ItemChange", index, Symbol, Price, Qty, SellPrice, SellQty, Lower, Upper, Vat, CM))
    End Sub
    Private Sub oPortfolio_AlertSetting(Index As Byte, Row As Byte, Symbol As String, Price As String, UserOperator As String, strVal As String, Memo As String) Handles oPortfolio.AlertSetting
        ' The editor handlers pass ">=" or "<=" as UserOperator and "Port: " as Memo.
        Print(String.Join(" ", "AlertSetting", Index, Row, Symbol, Price, UserOperator, strVal, Memo))
    End Sub
    Private Sub oPortfolio_RemoveAlert(Symbol As String, Price As String, UserOperator As String, strVal As String, Memo As String) Handles oPortfolio.RemoveAlert
        ' When raised by the limit editors, strVal is always empty.
        Print(String.Join(" ", "RemoveAlert", Symbol, Price, UserOperator, strVal, Memo))
    End Sub
    Private Sub oPortfolio_StartGetWs(Symbol As String, TypeSymbol As String) Handles oPortfolio.StartGetWs
        Print("StartGetWs " & Symbol & " " & TypeSymbol)
    End Sub
    Private Sub oPortfolio_LoadComplete(Symbol As String, TypeSymbol As String) Handles oPortfolio.LoadComplete
        Print("LoadComplete " & Symbol & " " & TypeSymbol)
    End Sub
    Private Sub oPortfolio_OpenWith(Symbol As String) Handles oPortfolio.OpenWith
        Print("OpenWith " & Symbol)
    End Sub
    Private Sub oPortfolio_Drag(Symbol As String, Color As Color) Handles oPortfolio.Drag
        ' The Color argument is not printed.
        Print("Drag " & Symbol)
    End Sub
    Private Sub oPortfolio_DoubleClickColumn(Symbol As String, Row As Integer, Col As Integer) Handles oPortfolio.DoubleClickColumn
        ' String.Join converts Row and Col to text with ToString.
        Print(String.Join(" ", "DoubleClickColumn", Symbol, Row, Col))
    End Sub
    Private Sub oPortfolio_Activated() Handles oPortfolio.Activated
        Print("Activated")
    End Sub
    Private Sub oPortfolio_MouseOverColumn(strColumn As String) Handles oPortfolio.MouseOverColumn
        Print("MouseOverColumn " & strColumn)
    End Sub
End Module

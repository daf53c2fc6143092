' Stand-in for the maker's quote service, which can't be had. It serves the SOAP web method
' ReturnValue(key, code, symbol) that TorneRel.Libraries.WebService.wsRef.Service calls, over
' HTTP on 127.0.0.1 at the port given on the command line, in SOAP 1.1 or 1.2 as asked.
' Quotes come from a data file, one line a symbol: SYMBOL;last;change;ceiling;floor;ipo;prev.
'
' Usage: QuoteServer.exe PORT [DATAFILE]   (DATAFILE defaults to quotes.txt beside the program)
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.Xml

Public Module QuoteServer

    Public Const ServiceNamespace As String = "http://tempuri.org/"
    Private Const Soap11 As String = "http://schemas.xmlsoap.org/soap/envelope/"

    Public Function Main(ByVal args() As String) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("Usage: QuoteServer.exe PORT [DATAFILE]")
            Return 2
        End If
        Dim strFile As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "quotes.txt"))
        Start(CInt(args(0)), strFile)
        Console.WriteLine("Quote server on http://127.0.0.1:" & args(0) & "/")
        Thread.Sleep(Timeout.Infinite)
        Return 0
    End Function

    ''' <summary>
    ''' Starts serving on a background thread; Stop the listener to end it.
    ''' </summary>
    Public Function Start(ByVal Port As Integer, ByVal DataFile As String) As HttpListener
        Dim oQuotes As Dictionary(Of String, String) = LoadQuotes(DataFile)
        Dim oListener As New HttpListener
        oListener.Prefixes.Add("http://127.0.0.1:" & Port & "/")
        oListener.Start()
        Dim oWorker As New Thread(Sub() Serve(oListener, oQuotes))
        oWorker.IsBackground = True
        oWorker.Start()
        Return oListener
    End Function

    Public Function LoadQuotes(ByVal DataFile As String) As Dictionary(Of String, String)
        Dim oQuotes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each strLine As String In File.ReadAllLines(DataFile)
            Dim intCut As Integer = strLine.IndexOf(";"c)
            If intCut > 0 Then oQuotes(strLine.Substring(0, intCut).Trim()) = strLine.Substring(intCut + 1).Trim()
        Next
        Return oQuotes
    End Function

    ''' <summary>
    ''' Code "034": one "last;change;ceiling;floor;ipo;prev" entry per ";"-separated symbol, in
    ''' order, joined by "|", and an empty entry for a blank or unknown symbol. Other codes: "".
    ''' </summary>
    Public Function Quote(ByVal Quotes As Dictionary(Of String, String), ByVal Code As String, ByVal Symbols As String) As String
        If Code <> "034" Then Return ""
        Return String.Join("|", (If(Symbols, "")).Split(";"c).Select(Function(s) If(Quotes.ContainsKey(s.Trim()), Quotes(s.Trim()), "")))
    End Function

    Private Sub Serve(ByVal Listener As HttpListener, ByVal Quotes As Dictionary(Of String, String))
        While Listener.IsListening
            Dim oContext As HttpListenerContext
            Try
                oContext = Listener.GetContext()
            Catch ex As Exception
                Exit While
            End Try
            Try
                Answer(oContext, Quotes)
            Catch ex As Exception
                Console.Error.WriteLine("Bad request: " & ex.Message)
                oContext.Response.StatusCode = 400
            Finally
                oContext.Response.Close()
            End Try
        End While
    End Sub

    Private Sub Answer(ByVal Context As HttpListenerContext, ByVal Quotes As Dictionary(Of String, String))
        Dim oRequest As New XmlDocument
        oRequest.Load(Context.Request.InputStream)
        Dim strEnvelope As String = oRequest.DocumentElement.NamespaceURI
        Dim oCall As XmlElement = CType(oRequest.GetElementsByTagName("ReturnValue", ServiceNamespace)(0), XmlElement)
        If oCall Is Nothing Then Throw New InvalidDataException("no ReturnValue call")
        Dim arrBody() As Byte = Reply(strEnvelope, Quote(Quotes, Field(oCall, "code"), Field(oCall, "symbol")))
        Context.Response.ContentType = If(strEnvelope = Soap11, "text/xml; charset=utf-8", "application/soap+xml; charset=utf-8")
        Context.Response.ContentLength64 = arrBody.Length
        Context.Response.OutputStream.Write(arrBody, 0, arrBody.Length)
    End Sub

    ''' <summary>
    ''' The ReturnValue response holding Result, in the SOAP envelope of namespace Envelope.
    ''' </summary>
    Public Function Reply(ByVal Envelope As String, ByVal Result As String) As Byte()
        Dim oBody As New MemoryStream
        Using oWriter As XmlWriter = XmlWriter.Create(oBody, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False)})
            oWriter.WriteStartElement("soap", "Envelope", Envelope)
            oWriter.WriteStartElement("Body", Envelope)
            oWriter.WriteStartElement("ReturnValueResponse", ServiceNamespace)
            oWriter.WriteElementString("ReturnValueResult", ServiceNamespace, Result)
            oWriter.WriteEndElement()
            oWriter.WriteEndElement()
            oWriter.WriteEndElement()
        End Using
        Return oBody.ToArray()
    End Function

    Private Function Field(ByVal oCall As XmlElement, ByVal Name As String) As String
        Dim oNode As XmlNode = oCall.Item(Name, ServiceNamespace)
        Return If(oNode Is Nothing, "", oNode.InnerText)
    End Function
End Module

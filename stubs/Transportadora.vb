' Stand-in for the carrier's REST API, which can't be had here: an HttpListener on 127.0.0.1 that
' answers the three calls enovo makes (token, shipment, label), each answer computed from the request.
' Start it with: mono stubs.exe <port> <client id> <secret> <user name> <password>
Imports System.Globalization
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Public Class Transportadora
    Private ReadOnly ouvinte As New HttpListener
    Private ReadOnly credenciais As String()
    Private ReadOnly tokens As New HashSet(Of String)

    ''' <summary>The shipments accepted, and the labels built, by tracking code.</summary>
    Public ReadOnly Envios As New Dictionary(Of String, JObject)
    Public ReadOnly Etiquetas As New Dictionary(Of String, Byte())

    Public Shared Sub Main(ByVal args As String())
        Dim api As New Transportadora(args(0), args(1), args(2), args(3), args(4))
        Console.WriteLine("Carrier stand-in on http://127.0.0.1:" & args(0) & "/")
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Shared Sub New()
        GlobalFontSettings.FontResolver = New Fontes
    End Sub

    Public Sub New(ByVal iPorta As Integer, ByVal sClientId As String, ByVal sSecret As String, ByVal sUser As String, ByVal sPassword As String)
        credenciais = {"password", sClientId, sSecret, sUser, sPassword}
        ouvinte.Prefixes.Add("http://127.0.0.1:" & iPorta & "/")
        ouvinte.Start()
        Call New Thread(AddressOf Servir) With {.IsBackground = True}.Start()
    End Sub

    Private Sub Servir()
        Do
            Dim ctx As HttpListenerContext = ouvinte.GetContext()
            Dim iEstado As Integer = 200
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(Responder(ctx.Request, iEstado)))
            ctx.Response.StatusCode = iEstado
            ctx.Response.ContentType = "application/json"
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        Loop
    End Sub

    Private Function Responder(ByVal pedido As HttpListenerRequest, ByRef iEstado As Integer) As Object
        Dim corpo As JObject = If(pedido.HasEntityBody, JObject.Parse(New StreamReader(pedido.InputStream).ReadToEnd()), New JObject)

        If pedido.HttpMethod = "POST" AndAlso pedido.Url.AbsolutePath = "/oauth/token" Then
            Dim dados As String() = {corpo.Value(Of String)("grant_type"), corpo.Value(Of String)("client_id"), corpo.Value(Of String)("client_secret"), corpo.Value(Of String)("username"), corpo.Value(Of String)("password")}
            If Not dados.SequenceEqual(credenciais) Then
                iEstado = 401
                Return New With {.error = "invalid_client", .hint = "Client authentication failed"}
            End If
            Dim sToken As String = Guid.NewGuid().ToString("N")
            tokens.Add(sToken)
            Return New With {.token_type = "Bearer", .expires_in = 3600, .access_token = sToken, .refresh_token = Guid.NewGuid().ToString("N")}
        End If

        Dim sAutorizacao As String = pedido.Headers("Authorization")
        If sAutorizacao Is Nothing OrElse Not sAutorizacao.StartsWith("Bearer ") OrElse Not tokens.Contains(sAutorizacao.Substring(7)) Then
            iEstado = 401
            Return New With {.error = "unauthenticated", .hint = "A valid bearer token is required"}
        End If

        If pedido.HttpMethod = "POST" AndAlso pedido.Url.AbsolutePath = "/v1/shipments/store" Then
            Dim sPais As String = corpo.Value(Of String)("recipient_country")
            If Not Conhecido(sPais) Then
                iEstado = 422
                Return New With {.error = "validation_error", .message = New With {.recipient_country = {"The recipient country '" & sPais & "' is not an ISO 3166 country code."}}}
            End If
            Dim dPeso As Double
            If Not Double.TryParse(corpo.Value(Of String)("weight"), NumberStyles.Float, CultureInfo.InvariantCulture, dPeso) Then
                iEstado = 422
                Return New With {.error = "validation_error", .message = New With {.weight = {"The weight must be a number."}}}
            End If
            Dim sTracking As String = Guid.NewGuid().ToString("N").Substring(0, 16).ToUpper()
            Envios(sTracking) = corpo
            Return New With {.message = "Shipment stored", .tracking_code = sTracking}
        End If

        Dim m As Match = Regex.Match(pedido.Url.AbsolutePath, "^/v1/shipments/([^/]+)/labels$")
        If pedido.HttpMethod = "GET" AndAlso m.Success AndAlso Envios.ContainsKey(m.Groups(1).Value) Then
            Dim sTracking As String = m.Groups(1).Value
            Etiquetas(sTracking) = Etiqueta(sTracking, Envios(sTracking))
            Return New With {.content = "application/pdf", .label = Convert.ToBase64String(Etiquetas(sTracking))}
        End If

        iEstado = 404
        Return New With {.error = "not_found", .hint = pedido.HttpMethod & " " & pedido.Url.AbsolutePath & " is not known"}
    End Function

    ''' <summary>
    ''' Two letters that name a region the framework knows, as ISO 3166 alpha-2 codes do.
    ''' </summary>
    Private Shared Function Conhecido(ByVal sPais As String) As Boolean
        If Len(sPais) <> 2 Then Return False
        Try
            Dim regiao As New RegionInfo(sPais)
            Return True
        Catch ex As ArgumentException
            Return False
        End Try
    End Function

    Private Shared Function Etiqueta(ByVal sTracking As String, ByVal envio As JObject) As Byte()
        Dim linhas As String() = {
            "Tracking: " & sTracking,
            envio.Value(Of String)("recipient_name"),
            envio.Value(Of String)("recipient_address"),
            envio.Value(Of String)("recipient_zip_code") & " " & envio.Value(Of String)("recipient_city"),
            envio.Value(Of String)("recipient_country"),
            "Volumes: " & envio.Value(Of String)("volumes") & "   Peso: " & envio.Value(Of String)("weight"),
            "Ref: " & envio.Value(Of String)("reference")}
        Dim doc As New PdfDocument
        Dim gfx As XGraphics = XGraphics.FromPdfPage(doc.AddPage())
        Dim fonte As New XFont("DejaVu Sans", 14)
        For i As Integer = 0 To linhas.Length - 1
            gfx.DrawString(linhas(i), fonte, XBrushes.Black, 40, 60 + 24 * i)
        Next
        Using ms As New MemoryStream
            doc.Save(ms)
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Gives PDFsharp the system's DejaVu Sans (Debian's fonts-dejavu-core) for every face.
    ''' </summary>
    Private Class Fontes
        Implements IFontResolver

        Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Return New FontResolverInfo("DejaVuSans")
        End Function

        Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
            Return File.ReadAllBytes("/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf")
        End Function
    End Class
End Class

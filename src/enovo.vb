' Prints a shipping label for one order through the carrier's web API. Etiqueta_Obter drives the
' sequence: LerInfo loads credentials, sender details, folders and the connection string from the
' INI file, and LerDoc then loads the order's header and line rows. Token_Request obtains an
' access token, Pedido_Criar builds the shipment with GetCarga and posts it, and Etiqueta_Get
' downloads the label PDF and shows it. These steps share state only through private fields, so
' LerInfo must run before LerDoc, LerDoc before GetCarga, and Token_Request before both API calls.
Imports System.IO
Imports System.Net
Imports Newtonsoft.Json


Public Class enovo
    Private Const sEnderecoTransportadora As String = "https://api.tct-transportes.com"
    ''' <summary>
    ''' Starts at the carrier's address, but LerInfo reassigns it on every run from the Endereco
    ''' entry.
    ''' </summary>
    Private sEnderecoBase As String = sEnderecoTransportadora

    ''' <summary>
    ''' Filled by Token_Request and read by Pedido_Criar and Etiqueta_Get for their Bearer header,
    ''' so it is Nothing until a token request succeeds.
    ''' </summary>
    Private Token As Token_Response
    Private iClient_id As Integer = 0
    Private sSegredo As String = String.Empty
    Private sUser As String = String.Empty
    Private sPassword As String = String.Empty
    Private sFicheiroIni As String = String.Empty

    Private sService As String = String.Empty
    Private sSender_name As String = String.Empty
    Private sSender_address As String = String.Empty
    Private sSender_zip_code As String = String.Empty
    Private sSender_city As String = String.Empty
    Private sSender_country As String = String.Empty
    Private sSender_phone As String = String.Empty

    Private sTmpFolder As String = String.Empty
    Private sPrinterName As String = String.Empty

    Private cConnectionString As String = String.Empty

    ' Error replies differ in shape (message as text, a page that is not JSON); what doesn't fit
    ' Error_Response is left out instead of throwing.
    Private Shared ReadOnly oLerErro As New JsonSerializerSettings With {.Error = Sub(s, e) e.ErrorContext.Handled = True}

    ''' <summary>
    ''' Filled by LerDoc; GetCarga reads only Rows(0), so when several headers share a UserId only
    ''' the first is shipped.
    ''' </summary>
    Private dt_cab As DataTable
    ''' <summary>
    ''' One row per item of the order; GetCarga turns each row into one Dimensoes entry.
    ''' </summary>
    Private dt_Lin As DataTable

    Public WriteOnly Property FicheiroIni As String
        Set(value As String)
            sFicheiroIni = value
        End Set
    End Property

#Region "Classes"
    Public Class Token_Ask
        Public Property grant_type As String
        Public Property client_id As String
        Public Property client_secret As String
        Public Property username As String
        Public Property password As String
    End Class
    Public Class Token_Response
        Public Property token_type As String
        Public Property expires_in As Integer
        Public Property access_token As String
        Public Property refresh_token As String
    End Class

    Public Class Error_Response
        Public Property [error] As String
        Public Property message As ErrorDetails
        Public Property hint As String
    End Class

    Public Class ErrorDetails
        Public Property recipient_country As String()
    End Class
    Public Class Carga
        Public Property [date] As String
        Public Property [service] As String
        Public Property sender_name As String
        Public Property sender_address As String
        Public Property sender_zip_code As String
        Public Property sender_city As String
        Public Property sender_country As String
        Public Property sender_phone As String
        Public Property recipient_name As String
        Public Property recipient_address As String
        Public Property recipient_zip_code As String
        Public Property recipient_city As String
        Public Property recipient_country As String
        Public Property recipient_phone As String
        Public Property recipient_attn As String
        Public Property volumes As String
        Public Property weight As String
        ''' <summary>
        ''' Created with the object so GetCarga can Add entries straight away.
        ''' </summary>
        Public Property dimensions As List(Of Dimensoes) = New List(Of Dimensoes)()
        Public Property email As String
        Public Property reference As String
    End Class

    Public Class Dimensoes
        Public Property width As Double
        Public Property height As Double
        Public Property length As Double
        Public Property description As String
    End Class

    Public Class Carga_Resposta
        Public Property [error] As String
        Public Property message As String
        ''' <summary>
        ''' Empty or Nothing whenever creation fails, which is how Etiqueta_Obter decides to skip
        ''' the label request.
        ''' </summary>
        Public Property tracking_code As String
    End Class

    Public Class Etiqueta_Response
        Public Property content As String
        Public Property label As String
    End Class

#End Region
    ''' <summary>
    ''' The order code is matched against the UserId column.
    ''' </summary>
    Public Function Etiqueta_Obter(ByVal sCodigo As String) As Boolean
        LerInfo()
        If LerDoc(sCodigo) Then

            'Obtem token

            If Token_Request() Then
                ' Needs dt_cab, dt_Lin and Token, all set by the calls above.
                Dim respCarga As Carga_Resposta = Pedido_Criar()

                ' VB compares a Nothing string as "", so both a missing and an empty tracking code
                ' fail this test, while any non-empty code such as "AB1" passes.
                If respCarga.tracking_code > "" Then
                    Return Etiqueta_Get(respCarga.tracking_code)
                End If
                Return False
            Else
                Return False
            End If

        End If
        Return True
    End Function
    Private Function LerInfo() As Boolean

        Dim ini As New INFisi_21_ini.ini
        ini.FicheiroIni = sFicheiroIni

        ' Client_Id is converted to Integer here and later serialized as a JSON string, so an
        ' entry of 7 is sent as "7".
        iClient_id = ini.Ler("Enova", "Client_Id")
        sSegredo = ini.Ler("Enova", "Secret")
        sUser = ini.Ler("Enova", "UserName")
        sPassword = ini.Ler("Enova", "Password")

        sService = ini.Ler("Enova", "Servico")
        sSender_name = ini.Ler("Enova", "Nome")
        sSender_address = ini.Ler("Enova", "Morada")
        sSender_zip_code = ini.Ler("Enova", "CodPostal")
        sSender_city = ini.Ler("Enova", "LocPostal")
        sSender_country = ini.Ler("Enova", "Pais")
        sSender_phone = ini.Ler("Enova", "Telefone")

        sTmpFolder = ini.Ler("Enova", "Pasta")
        sPrinterName = ini.Ler("Enova", "Impressora")

        ' The API's address; without the Endereco entry the carrier's own.
        sEnderecoBase = ini.Ler("Enova", "Endereco")
        If sEnderecoBase = "" Then sEnderecoBase = sEnderecoTransportadora

        ' LerDoc opens the database with this, so LerInfo must run first.
        cConnectionString = ini.Get_ConnectionString("Ligação")

        Return True
    End Function
    Private Function Token_Request() As Boolean

        ' The token request uses the same base address as the shipment calls, so an Endereco
        ' override moves all three endpoints together.
        Dim requestToken As HttpWebRequest = WebRequest.Create(New Uri(sEnderecoBase & "/oauth/token"))
        requestToken.ContentType = "application/json"
        requestToken.Method = "POST"

        Dim ask As New Token_Ask()
        ask.grant_type = "password"
        ask.client_id = iClient_id
        ask.client_secret = sSegredo
        ask.username = sUser
        ask.password = sPassword

        Dim bytes As Byte() = New System.Text.UTF8Encoding().GetBytes(JsonConvert.SerializeObject(ask))
        requestToken.ContentLength = bytes.Length
        Dim responseToken As HttpWebResponse
        Try
            Dim stream As Stream = requestToken.GetRequestStream()
            stream.Write(bytes, 0, bytes.Length)
            stream.Close()

            responseToken = requestToken.GetResponse()
        Catch ex As WebException
            ' GetResponse throws WebException for HTTP error statuses as well as network failures,
            ' and ex.Response carries the server's reply in the first case.
            responseToken = ex.Response
            ' No reply at all (the API unreachable, a timeout): no token.
            If responseToken Is Nothing Then Return False
        End Try

        ' Only 200 counts as success, so any other status, including another 2xx, is handled as a
        ' refusal.
        Select Case responseToken.StatusCode
            Case HttpStatusCode.OK
                Dim responseContentToken As String = New StreamReader(responseToken.GetResponseStream()).ReadToEnd()
                Token = JsonConvert.DeserializeObject(Of Token_Response)(responseContentToken)
                Return True
            Case Else
                Dim responseContentToken As String = New StreamReader(responseToken.GetResponseStream()).ReadToEnd()
                Dim errToken As Error_Response = JsonConvert.DeserializeObject(Of Error_Response)(responseContentToken, oLerErro)
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Posts one shipment built from the loaded order and never throws on an HTTP failure: every
    ''' path returns a Carga_Resposta, either parsed from a 200 reply or a new one with no tracking
    ''' code.
    ''' </summary>
    Private Function Pedido_Criar() As Carga_Resposta
        Dim request As HttpWebRequest = WebRequest.Create(New Uri(sEnderecoBase & "/v1/shipments/store"))
        request.Accept = "application/json"
        request.Headers.Add(HttpRequestHeader.Authorization, "Bearer " & Token.access_token)
        request.Method = "POST"

        request.ContentType = "application/json"

        Dim oCarga As Carga = GetCarga()

        Dim bytes As Byte() = New System.Text.UTF8Encoding().GetBytes(JsonConvert.SerializeObject(oCarga))
        request.ContentLength = bytes.Length
        Dim response As HttpWebResponse
        Try
            Dim stream As Stream = request.GetRequestStream()
            stream.Write(bytes, 0, bytes.Length)
            stream.Close()

            response = request.GetResponse()
        Catch ex As WebException
            response = ex.Response
            If response Is Nothing Then Return New Carga_Resposta
        End Try

        Select Case response.StatusCode
            Case HttpStatusCode.OK
                Return JsonConvert.DeserializeObject(Of Carga_Resposta)(New StreamReader(response.GetResponseStream()).ReadToEnd())
            Case Else
                Dim sResposta As String = New StreamReader(response.GetResponseStream()).ReadToEnd()
                Dim erro As Error_Response = JsonConvert.DeserializeObject(Of Error_Response)(sResposta, oLerErro)
                ' Only a refused recipient country is shown; any other refusal just prints no label.
                If erro?.message?.recipient_country IsNot Nothing Then MsgBox(erro.message.recipient_country(0), MsgBoxStyle.Critical)
                ' A reply with no tracking_code, so Etiqueta_Obter skips the label.
                Return New Carga_Resposta With {.[error] = erro?.[error]}
        End Select
    End Function

    Private Function GetCarga() As Carga
        Dim oCarga As New Carga()

        With oCarga

            ' The shipment date is today's local date, with a four-digit year and two-digit month
            ' and day.
            .[date] = DateTime.Now.ToString("yyyy-MM-dd")
            .[service] = sService
            .sender_name = sSender_name
            .sender_address = sSender_address
            .sender_zip_code = sSender_zip_code
            .sender_city = sSender_city
            .sender_country = sSender_country
            .sender_phone = sSender_phone
            ' Columns are assigned through late binding, so a DBNull in Nome, Morada, DesPostal or
            ' AoCuidado throws here instead of sending an empty field.
            .recipient_name = dt_cab.Rows(0)("Nome")
            .recipient_address = dt_cab.Rows(0)("Morada")
            ' Left keeps at most 10 characters, so a 12-character postal code loses its last two.
            .recipient_zip_code = Left(dt_cab.Rows(0)("CodPostal"), 10)
            .recipient_city = dt_cab.Rows(0)("DesPostal")

            ' ToString turns DBNull into "", so a null or empty country both default to PT, and
            ' other values are cut to 4 characters.
            If dt_cab.Rows(0)("Pais").ToString() = "" Then
                .recipient_country = "PT"
            Else
                .recipient_country = Left(dt_cab.Rows(0)("Pais"), 4)
            End If

            ' Phone and reference are capped at 255 characters.
            .recipient_phone = Left(dt_cab.Rows(0)("Telefone"), 255)
            .recipient_attn = dt_cab.Rows(0)("AoCuidado")

            .reference = Left(dt_cab.Rows(0)("Doc"), 255)
            .volumes = dt_cab.Rows(0)("QuantasEtiquetas")
            ' A decimal comma becomes a point, so a weight of 12,5 is sent as 12.5.
            .weight = Replace(dt_cab.Rows(0)("Peso"), ",", ".")


            Dim dLinha As DataRow
            Dim eDimensoes As Dimensoes
            ' Each line row adds one entry with fixed 0.01 sizes and the row's Nome as
            ' description, so an order with three lines sends three dimension entries.
            For Each dLinha In dt_Lin.Rows
                eDimensoes = New Dimensoes
                eDimensoes.width = 0.01
                eDimensoes.height = 0.01
                eDimensoes.length = 0.01
                eDimensoes.description = dLinha("Nome")

                .dimensions.Add(eDimensoes)
            Next


            ' Null, blank or whitespace-only addresses fall back to the fixed dispatch address.
            If Trim(dt_cab.Rows(0)("email").ToString()) = "" Then
                .email = "expedicao@empresa.example"
            Else
                .email = dt_cab.Rows(0)("email")
            End If

        End With
        Return oCarga

    End Function
    Private Function Etiqueta_Get(ByVal sTracking As String) As Boolean


        ' The tracking code goes into the path unchanged, so it must already be valid in a URL
        ' segment.
        Dim request As HttpWebRequest = WebRequest.Create(New Uri(sEnderecoBase & "/v1/shipments/" & sTracking & "/labels"))
        request.Accept = "application/json"
        request.Headers.Add(HttpRequestHeader.Authorization, "Bearer " & Token.access_token)
        request.Method = "GET"
        Dim response As HttpWebResponse
        Try
            response = request.GetResponse()
        Catch ex As WebException
            response = ex.Response
            If response Is Nothing Then Return False
        End Try

        Select Case response.StatusCode
            Case HttpStatusCode.OK
                Dim EtiqPDF As Etiqueta_Response = JsonConvert.DeserializeObject(Of Etiqueta_Response)(New StreamReader(response.GetResponseStream()).ReadToEnd())

                ' The label arrives Base64-encoded; Convert.FromBase64String throws
                ' FormatException if it is not valid Base64.
                Dim bytes As Byte() = Convert.FromBase64String(EtiqPDF.label)

                ' FileMode.Create overwrites any earlier file, so every label is written to the
                ' same Etiqueta.pdf and replaces the previous one.
                Dim Ficheiro As New FileStream(sTmpFolder & "\Etiqueta.pdf", FileMode.Create)
                Ficheiro.Write(bytes, 0, bytes.Length)
                Ficheiro.Close()

                Dim visu As New frmVisu
                visu.Impressora = sPrinterName
                visu.Ficheiro = sTmpFolder & "\Etiqueta.pdf"

                ' ShowDialog blocks, so Etiqueta_Obter returns only after the viewer window is
                ' closed.
                visu.ShowDialog()
                Return True
            Case Else
                Dim sResposta As String = New StreamReader(response.GetResponseStream()).ReadToEnd()
                Dim erro As Error_Response = JsonConvert.DeserializeObject(Of Error_Response)(sResposta, oLerErro)
                Return False
        End Select
    End Function


    Private Function Etiqueta_Print() As Boolean
        Return True
    End Function

    Private Function LerDoc(ByVal sCodigo As String) As Boolean

        Dim dbc As New INFisi_21_bd.AcessoDados With {
            .ConectionString = cConnectionString
        }

        ' Doubling each single quote keeps the code inside the N'...' literal, so O'Neil is
        ' written as O''Neil.
        Dim sCodigoSql As String = Replace(sCodigo, "'", "''")

        Dim cComando As String = "SELECT Id, UserId, Nome, Morada, CodPostal, DesPostal, Pais, Telefone, AoCuidado, QuantasEtiquetas, Peso, email, Doc
                                     FROM isi_GA_EnovaCab
                                    WHERE (UserId = N'" & sCodigoSql & "')"

        dt_cab = dbc.DataTable_Get(cComando)

        ' With no header row the method returns before any line query or API request is made.
        If dt_cab.Rows.Count = 0 Then
            Return False
        End If

        ' The lines are matched by the header's Id and by the same UserId, so only lines belonging
        ' to that first header row are read.
        cComando = "SELECT Comprimento, Altura, Largura, Nome FROM isi_GA_EnovaLin WHERE (Id =" & dt_cab.Rows(0)("Id").ToString & ") AND (UserId = N'" & sCodigoSql & "')"
        dt_Lin = dbc.DataTable_Get(cComando)

        dbc = Nothing

        Return True
    End Function

End Class

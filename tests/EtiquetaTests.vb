Imports MySqlConnector
Imports Newtonsoft.Json.Linq

''' <summary>
''' The label run as the host calls it, against MariaDB and the carrier stand-in.
''' </summary>
Public Class EtiquetaTests
    ''' <summary>
    ''' Ini writes this string into the [Ligação] section one key per line, and the INI reader joins
    ''' those keys back with ";", so the code under test reads the same database that Executar
    ''' fills.
    ''' </summary>
    Private Const sLigacao As String = "Server=127.0.0.1;Database=selritra;User ID=selritra;Password=selritra"
    ''' <summary>
    ''' This is shared, so one listener on port 18765 serves every test in the class, while xUnit
    ''' builds a fresh instance, folder and printer name for each test. These credentials must match
    ''' what Ini writes, or no token is issued.
    ''' </summary>
    Private Shared ReadOnly api As New Transportadora(18765, "7", "segredo", "utilizador", "senha")

    ''' <summary>
    ''' A new folder and printer name per test keep one test's Etiqueta.pdf and printed files out of
    ''' another test's assertions.
    ''' </summary>
    Private ReadOnly sPasta As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
    Private ReadOnly sImpressora As String = Guid.NewGuid().ToString("N")
    Private ReadOnly wrap As New isiWrap_Enovo

    ''' <summary>
    ''' A secret other than "segredo" makes the token request fail with 401. A port other than 18765
    ''' points the code at an address where nothing listens.
    ''' </summary>
    Private Function Ini(ByVal sSecret As String, Optional ByVal iPorta As Integer = 18765) As String
        Dim sFicheiro As String = Path.Combine(sPasta, "enovo.ini")
        File.WriteAllText(sFicheiro, "[Enova]" & vbLf & "Client_Id=7" & vbLf & "Secret=" & sSecret & vbLf & "UserName=utilizador" & vbLf & "Password=senha" & vbLf &
                          "Servico=24H" & vbLf & "Nome=Empresa" & vbLf & "Pais=PT" & vbLf & "Pasta=" & sPasta & vbLf & "Impressora=" & sImpressora & vbLf &
                          "Endereco=http://127.0.0.1:" & iPorta & vbLf & "[Ligação]" & vbLf & sLigacao.Replace(";", vbLf))
        Return sFicheiro
    End Function

    Private Shared Function Executar(ByVal sSql As String, ParamArray valores As Object()) As Long
        Using con As New MySqlConnection(sLigacao)
            con.Open()
            Dim cmd As New MySqlCommand(sSql, con)
            For i As Integer = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, valores(i))
            Next
            cmd.ExecuteNonQuery()
            Return cmd.LastInsertedId
        End Using
    End Function

    ''' <summary>
    ''' One order with two lines and no email; its code is also its Doc.
    ''' </summary>
    Private Shared Function Encomenda(ByVal sPais As String, Optional ByVal sPeso As String = "2,5") As String
        ' @p0 fills both UserId and Doc, so the fresh GUID is the order code and also the
        ' reference that the success test searches the stored shipments for.
        Dim sCodigo As String = Guid.NewGuid().ToString("N")
        Dim iId As Long = Executar("INSERT INTO isi_GA_EnovaCab (UserId, Nome, Morada, CodPostal, DesPostal, Pais, Telefone, AoCuidado, QuantasEtiquetas, Peso, email, Doc) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p0)",
                                   sCodigo, "João Simões", "Rua A 1", "1000-001 LIS", "Lisboa", sPais, "210000000", "Ana", 1, sPeso, DBNull.Value)
        For Each sNome As String In {"Caixa 1", "Caixa 2"}
            Executar("INSERT INTO isi_GA_EnovaLin (Id, UserId, Comprimento, Altura, Largura, Nome) VALUES (@p0, @p1, 1, 1, 1, @p2)", iId, sCodigo, sNome)
        Next
        Return sCodigo
    End Function

    <Fact>
    Public Sub ImprimeEtiqueta_ShipsTheOrderAndPrintsItsLabel()
        ' The country is left empty, yet "PT" is expected, which is the Pais value that Ini
        ' writes. The postcode "1000-001 LIS" is expected cut to "1000-001 L", the null email is
        ' expected to become the fixed address, and "2,5" is expected to be sent as "2.5".
        Dim sCodigo As String = Encomenda("")
        Using caixas As New MsgBoxes
            Assert.True(wrap.ImprimeEtiqueta(sCodigo, Ini("segredo")))
            Assert.Empty(caixas.Textos)
        End Using

        Dim envio As KeyValuePair(Of String, JObject) = api.Envios.Single(Function(e) e.Value.Value(Of String)("reference") = sCodigo)
        Assert.Equal("João Simões", envio.Value("recipient_name").ToString())
        Assert.Equal("1000-001 L", envio.Value("recipient_zip_code").ToString())
        Assert.Equal("PT", envio.Value("recipient_country").ToString())
        Assert.Equal("expedicao@empresa.example", envio.Value("email").ToString())
        Assert.Equal("2.5", envio.Value("weight").ToString())
        Assert.Equal({"Caixa 1", "Caixa 2"}, envio.Value("dimensions").Select(Function(d) d.Value(Of String)("description")))

        ' The label the carrier built must equal, byte for byte, both Etiqueta.pdf in the INI
        ' folder and the only file printed.
        Dim etiqueta As Byte() = api.Etiquetas(envio.Key)
        Assert.Equal(etiqueta, File.ReadAllBytes(Path.Combine(sPasta, "Etiqueta.pdf")))
        Assert.Equal(etiqueta, File.ReadAllBytes(Directory.GetFiles(Impressoras.Pasta(sImpressora)).Single()))
    End Sub

    <Fact>
    Public Sub ImprimeEtiqueta_WrongSecretNoCarrierMissingOrderOrRefusedShipment_PrintsNoLabel()
        ' A wrong secret, a port with no listener and an unknown order code must each leave the
        ' number of stored shipments unchanged. For the unknown code, only this count is checked,
        ' not the result.
        Dim iEnvios As Integer = api.Envios.Count
        Using caixas As New MsgBoxes
            Assert.False(wrap.ImprimeEtiqueta(Encomenda("PT"), Ini("errado")))
            Assert.False(wrap.ImprimeEtiqueta(Encomenda("PT"), Ini("segredo", 18766)))
            wrap.ImprimeEtiqueta("sem encomenda", Ini("segredo"))
            Assert.Equal(iEnvios, api.Envios.Count)

            ' The carrier refuses "Portugal" with 422. The text is expected to quote 'Port', and
            ' Single requires that this is the only message box shown since the block began.
            Assert.False(wrap.ImprimeEtiqueta(Encomenda("Portugal"), Ini("segredo")))
            Assert.Contains("'Port'", caixas.Textos.Single())

            Assert.False(wrap.ImprimeEtiqueta(Encomenda("PT", "2 kg"), Ini("segredo")))
            Assert.Equal(iEnvios, api.Envios.Count)
        End Using
        ' None of the failures may save a label or print anything.
        Assert.False(File.Exists(Path.Combine(sPasta, "Etiqueta.pdf")))
        Assert.False(Directory.Exists(Impressoras.Pasta(sImpressora)))
    End Sub
End Class

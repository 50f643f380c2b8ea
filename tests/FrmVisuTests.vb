''' <summary>
''' Runs frmVisu against a small file that starts like a PDF and ends with a random GUID, so what is
''' printed can be matched byte for byte. Each test gets its own temporary file and printer name,
''' and Impresso reads the single file the printer folder must then hold. ShowDialog should print
''' and return with the form no longer visible. Imprimir should confirm with "Pode fechar", or, for
''' a missing file, show an error naming it and print nothing.
''' </summary>
Public Class FrmVisuTests
    Private ReadOnly sFicheiro As String = Path.GetTempFileName()
    Private ReadOnly sImpressora As String = Guid.NewGuid().ToString("N")

    Public Sub New()
        File.WriteAllText(sFicheiro, "%PDF-1.4 " & Guid.NewGuid().ToString())
    End Sub

    Private Function Impresso() As Byte()
        Return File.ReadAllBytes(Directory.GetFiles(Impressoras.Pasta(sImpressora)).Single())
    End Function

    <Fact>
    Public Sub ShowDialog_PrintsTheFileOnThePrinterAndCloses()
        Dim visu As New frmVisu With {.Ficheiro = sFicheiro, .Impressora = sImpressora}
        visu.ShowDialog()
        Assert.False(visu.Visible)
        Assert.Equal(File.ReadAllBytes(sFicheiro), Impresso())
    End Sub

    <Fact>
    Public Sub Imprimir_PrintsTheFileAndSaysSo()
        Using caixas As New MsgBoxes
            Call New frmVisu().Imprimir(sFicheiro, sImpressora)
            Assert.Equal(File.ReadAllBytes(sFicheiro), Impresso())
            Assert.Equal({"Pode fechar"}, caixas.Textos)
        End Using
    End Sub

    <Fact>
    Public Sub Imprimir_ShowsTheErrorForAMissingFileAndPrintsNothing()
        Dim sFalta As String = sFicheiro & ".falta"
        Using caixas As New MsgBoxes
            Call New frmVisu().Imprimir(sFalta, sImpressora)
            Assert.Contains(sFalta, caixas.Textos.Single())
        End Using
        Assert.False(Directory.Exists(Impressoras.Pasta(sImpressora)))
    End Sub
End Class

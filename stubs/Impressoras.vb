' Stand-in for the printers, as this machine has none: each printed document is kept, byte for byte,
' as a new file in the folder printers/<printer name> under the system's temporary folder.
Public Class Impressoras
    Public Shared Function Pasta(ByVal sImpressora As String) As String
        Return Path.Combine(Path.GetTempPath(), "printers", sImpressora)
    End Function

    Public Shared Sub Imprimir(ByVal sImpressora As String, ByVal documento As Byte())
        Directory.CreateDirectory(Pasta(sImpressora))
        File.WriteAllBytes(Path.Combine(Pasta(sImpressora), DateTime.Now.ToString("yyyyMMdd-HHmmss-") & Guid.NewGuid().ToString("N") & ".pdf"), documento)
    End Sub
End Class

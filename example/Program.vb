' The COM host's part: creates isiWrap_Enovo as the ERP does and prints one order's label.
' Usage: mono example.exe <order code> <INI file>
Module Program
    Sub Main(ByVal args As String())
        Dim oWrap As Object = CreateObject("selriTra.isiWrap_Enovo")
        Console.WriteLine(oWrap.ImprimeEtiqueta(args(0), args(1)))
    End Sub
End Module

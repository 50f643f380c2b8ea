' Stand-in for the maker's INI reader (INFisi_21_ini), which can't be had: it reads a real INI file,
' UTF-8, with [section] headers and key=value entries.
Namespace INFisi_21_ini
    Public Class ini
        Private sFicheiro As String = String.Empty

        Public WriteOnly Property FicheiroIni As String
            Set(value As String)
                sFicheiro = value
            End Set
        End Property

        ''' <summary>
        ''' The entries of one section, in the order of the file; section and key names ignore case.
        ''' </summary>
        Private Function Seccao(ByVal sSeccao As String) As Dictionary(Of String, String)
            Dim entradas As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim sAtual As String = Nothing
            For Each sLinha As String In File.ReadAllLines(sFicheiro)
                sLinha = sLinha.Trim()
                If sLinha.StartsWith("[") AndAlso sLinha.EndsWith("]") Then
                    sAtual = sLinha.Substring(1, sLinha.Length - 2).Trim()
                ElseIf String.Equals(sAtual, sSeccao, StringComparison.OrdinalIgnoreCase) AndAlso sLinha.Contains("=") Then
                    Dim i As Integer = sLinha.IndexOf("=")
                    entradas(sLinha.Substring(0, i).Trim()) = sLinha.Substring(i + 1).Trim()
                End If
            Next
            Return entradas
        End Function

        ''' <summary>
        ''' The value of one entry; an empty string when the section or key is missing.
        ''' </summary>
        Public Function Ler(ByVal sSeccao As String, ByVal sChave As String) As String
            Dim sValor As String = String.Empty
            Seccao(sSeccao).TryGetValue(sChave, sValor)
            Return sValor
        End Function

        ''' <summary>
        ''' Every entry of the section joined as key=value pairs, e.g. Server=...;Database=...
        ''' </summary>
        Public Function Get_ConnectionString(ByVal sSeccao As String) As String
            Dim partes As New List(Of String)
            For Each entrada As KeyValuePair(Of String, String) In Seccao(sSeccao)
                partes.Add(entrada.Key & "=" & entrada.Value)
            Next
            Return String.Join(";", partes)
        End Function
    End Class
End Namespace

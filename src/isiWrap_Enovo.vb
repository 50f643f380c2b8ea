<ComClass(isiWrap_Enovo.ClassId, isiWrap_Enovo.InterfaceId, isiWrap_Enovo.EventsId)>
Public Class isiWrap_Enovo

#Region "Identifiers"

    ' These GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.

    Public Const ClassId As String = "8a008ea3-8b4a-4bfb-aad7-9c9b28277322"
    Public Const InterfaceId As String = "8fd29e73-2250-49ba-a1b0-dc048480ad00"
    Public Const EventsId As String = "d3090493-47f9-4ff7-99e6-142813088355"

#End Region

    Private sFicheiroIni As String = String.Empty
    ''' <summary>
    ''' One enovo instance per wrapper, reused across calls.
    ''' </summary>
    Private oEtiq As New enovo

    ''' <summary>
    ''' COM entry point. The INI path is set again on every call before the label run.
    ''' </summary>
    Public Function ImprimeEtiqueta(ByVal sCodigo As String, ByVal sFicheiroIni As String) As Boolean
        ' Writes both arguments to the debug output; nothing waits for a user.
        Diagnostics.Debug.Print("Scodigo = " & sCodigo & vbCrLf & " Ini =" & sFicheiroIni)
        oEtiq.FicheiroIni = sFicheiroIni
        Return oEtiq.Etiqueta_Obter(sCodigo)

    End Function

End Class

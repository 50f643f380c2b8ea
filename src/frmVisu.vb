' Prints a PDF file to a named printer. The file path and printer name are set through the
' write-only properties before the form is shown; loading the form then prints the file, and the
' end of printing closes it. Imprimir prints any file with its own temporary viewer.
Imports Syncfusion.Windows.Forms.PdfViewer


Public Class frmVisu
    'Variaveis Privados usado nas procedimento de imprimir
    Private sFicheiro As String = String.Empty
    Private sImpressora As String = String.Empty

#Region "Properties"
    Public WriteOnly Property Impressora As String
        Set(value As String)
            sImpressora = value
        End Set
    End Property

    Public WriteOnly Property Ficheiro As String
        Set(value As String)
            sFicheiro = value
        End Set
    End Property
#End Region

#Region "Funções"
    Public Sub Imprimir(sFile As String, sPrinterName As String)

        Try
            ' The temporary viewer is disposed once Print returns.
            Using pdfView2 As PdfViewerControl = New PdfViewerControl()
                pdfView2.Load(sFile)
                pdfView2.Print(sPrinterName)
            End Using

            ' Shown only when Load and Print raise no exception.
            MsgBox("Pode fechar")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

#End Region

#Region "Funções Control"
    Private Sub PdfView_BeginPrint(sender As Object, e As Syncfusion.Windows.Forms.PdfViewer.BeginPrintEventArgs) Handles PdfView.BeginPrint

    End Sub

    Private Sub PdfView_EndPrint(sender As Object, e As Syncfusion.Windows.Forms.PdfViewer.EndPrintEventArgs) Handles PdfView.EndPrint
        Me.Close()

    End Sub

    Private Sub frmVisu_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.PdfView.Load(sFicheiro)
        Me.PdfView.Print(sImpressora)

    End Sub
#End Region


End Class

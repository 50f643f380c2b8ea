' Stand-in for the Syncfusion PDF viewer, which needs a paid licence key and is not used: a plain
' control with only the members that frmVisu and its designer use. It renders nothing; Print hands
' the loaded document to the stand-in printer (Impressoras).
Imports System.Drawing
Imports System.Windows.Forms

Namespace Syncfusion.Windows.PdfViewer
    Public Enum PdfViewerPrintOrientation
        Portrait
    End Enum

    Public Enum PdfViewerPrintSize
        [Default]
    End Enum

    Public Class PdfViewerPrinterSettings
        Public Property PageOrientation As PdfViewerPrintOrientation
        Public Property PageSize As PdfViewerPrintSize
        Public Property PrintLocation As PointF
    End Class
End Namespace

Namespace Syncfusion.Windows.Forms.PdfViewer
    Public Enum VisualStyle
        Metro
    End Enum

    Public Enum ZoomMode
        FitPage
    End Enum

    Public Class TextSearchSettings
        Public Property CurrentInstanceColor As Color
        Public Property HighlightAllInstance As Boolean
        Public Property OtherInstanceColor As Color
    End Class

    Public Class BeginPrintEventArgs
        Inherits EventArgs
    End Class

    Public Class EndPrintEventArgs
        Inherits EventArgs
    End Class

    Public Class PdfDocumentView
        Inherits Panel

        Private documento As Byte()

        Public Property EnableContextMenu As Boolean
        Public Property HorizontalScrollOffset As Integer
        Public Property PageBorderThickness As Integer
        Public Property PrinterSettings As Global.Syncfusion.Windows.PdfViewer.PdfViewerPrinterSettings
        Public Property ScrollDisplacementValue As Integer
        Public Property ShowHorizontalScrollBar As Boolean
        Public Property ShowVerticalScrollBar As Boolean
        Public Property SpaceBetweenPages As Integer
        Public Property TextSearchSettings As TextSearchSettings
        Public Property VerticalScrollOffset As Integer
        Public Property VisualStyle As VisualStyle
        Public Property ZoomMode As ZoomMode

        Public Event BeginPrint(sender As Object, e As BeginPrintEventArgs)
        Public Event EndPrint(sender As Object, e As EndPrintEventArgs)

        ''' <summary>
        ''' Reads the document; a missing file throws as File.ReadAllBytes does.
        ''' </summary>
        Public Sub Load(ByVal sFile As String)
            documento = File.ReadAllBytes(sFile)
        End Sub

        Public Sub Print(ByVal sPrinterName As String)
            RaiseEvent BeginPrint(Me, New BeginPrintEventArgs)
            Impressoras.Imprimir(sPrinterName, documento)
            RaiseEvent EndPrint(Me, New EndPrintEventArgs)
        End Sub
    End Class

    Public Class PdfViewerControl
        Inherits PdfDocumentView
    End Class
End Namespace

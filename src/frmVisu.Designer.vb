<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVisu
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim PdfViewerPrinterSettings1 As Syncfusion.Windows.PdfViewer.PdfViewerPrinterSettings = New Syncfusion.Windows.PdfViewer.PdfViewerPrinterSettings()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVisu))
        Dim TextSearchSettings1 As Syncfusion.Windows.Forms.PdfViewer.TextSearchSettings = New Syncfusion.Windows.Forms.PdfViewer.TextSearchSettings()
        Me.PdfView = New Syncfusion.Windows.Forms.PdfViewer.PdfDocumentView()
        Me.SuspendLayout()
        '
        'PdfView
        '
        Me.PdfView.AutoScroll = True
        Me.PdfView.AutoSize = True
        Me.PdfView.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PdfView.BackColor = System.Drawing.Color.FromArgb(CType(CType(237, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.PdfView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PdfView.EnableContextMenu = True
        Me.PdfView.HorizontalScrollOffset = 0
        Me.PdfView.Location = New System.Drawing.Point(0, 0)
        Me.PdfView.Name = "PdfView"
        Me.PdfView.PageBorderThickness = 1
        PdfViewerPrinterSettings1.PageOrientation = Syncfusion.Windows.PdfViewer.PdfViewerPrintOrientation.Portrait
        PdfViewerPrinterSettings1.PageSize = Syncfusion.Windows.PdfViewer.PdfViewerPrintSize.Default
        PdfViewerPrinterSettings1.PrintLocation = CType(resources.GetObject("PdfViewerPrinterSettings1.PrintLocation"), System.Drawing.PointF)
        Me.PdfView.PrinterSettings = PdfViewerPrinterSettings1
        Me.PdfView.ScrollDisplacementValue = 0
        Me.PdfView.ShowHorizontalScrollBar = True
        Me.PdfView.ShowVerticalScrollBar = True
        Me.PdfView.Size = New System.Drawing.Size(120, 80)
        Me.PdfView.SpaceBetweenPages = 8
        Me.PdfView.TabIndex = 0
        TextSearchSettings1.CurrentInstanceColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(171, Byte), Integer), CType(CType(64, Byte), Integer))
        TextSearchSettings1.HighlightAllInstance = True
        TextSearchSettings1.OtherInstanceColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(254, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PdfView.TextSearchSettings = TextSearchSettings1
        Me.PdfView.VerticalScrollOffset = 0
        Me.PdfView.VisualStyle = Syncfusion.Windows.Forms.PdfViewer.VisualStyle.Metro
        Me.PdfView.ZoomMode = Syncfusion.Windows.Forms.PdfViewer.ZoomMode.FitPage
        '
        'frmVisu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(120, 80)
        Me.Controls.Add(Me.PdfView)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmVisu"
        Me.Opacity = 0R
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "visu"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PdfView As Syncfusion.Windows.Forms.PdfViewer.PdfDocumentView
End Class

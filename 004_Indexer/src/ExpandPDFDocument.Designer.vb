<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExpandPDFDocument
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Me.components IsNot Nothing Then
            Me.components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExpandPDFDocument))
        Me.UiButtonCancel = New DataDynamics.SharpUI.Input.UiButton
        Me.UiSlider1 = New DataDynamics.SharpUI.Input.UiSlider
        Me.UiZoomLabel = New DataDynamics.SharpUI.Input.UiLabel
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.AxgtPDFViewerX1 = New AxPDFtoolkitX.AxgtPDFViewerX
        Me.AxgtPDFDocumentX1 = New AxPDFtoolkitX.AxgtPDFDocumentX
        Me.PDFViewerPanel = New System.Windows.Forms.Panel
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.BottomPanel = New System.Windows.Forms.Panel
        Me.UiRadioButtonFitWindow = New DataDynamics.SharpUI.Input.UiRadioButton
        Me.UiRadioButtonFitWidth = New DataDynamics.SharpUI.Input.UiRadioButton
        Me.UiRadioButtonActualSize = New DataDynamics.SharpUI.Input.UiRadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.ColumnFields = New System.Windows.Forms.ColumnHeader
        Me.ColumnValues = New System.Windows.Forms.ColumnHeader
        Me.AxgtPDFSearchPanelX1 = New AxPDFtoolkitX.AxgtPDFSearchPanelX
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.UiButtonNextPage = New DataDynamics.SharpUI.Input.UiButton
        Me.UiButtonPreviousPage = New DataDynamics.SharpUI.Input.UiButton
        Me.DetailsListView = New System.Windows.Forms.ListView
        Me.UiButtonPrintPDF = New DataDynamics.SharpUI.Input.UiButton
        Me.AxgtPDFPrinterX1 = New AxPDFtoolkitX.AxgtPDFPrinterX
        Me.PDFViewerPanel.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.BottomPanel.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'UiButtonCancel
        '
        Me.UiButtonCancel.Font = New System.Drawing.Font("Verdana", 9.75!)
        Me.UiButtonCancel.Glow = False
        Me.UiButtonCancel.Location = New System.Drawing.Point(410, 672)
        Me.UiButtonCancel.Name = "UiButtonCancel"
        Me.UiButtonCancel.Size = New System.Drawing.Size(76, 22)
        Me.UiButtonCancel.TabIndex = 9
        Me.UiButtonCancel.Text = "Cancel"
        Me.UiButtonCancel.Tooltip = ""
        Me.UiButtonCancel.Transparent = True
        Me.UiButtonCancel.UseVisualStyleBackColor = True
        Me.UiButtonCancel.Visible = False
        '
        'UiSlider1
        '
        Me.UiSlider1.BeginColor = System.Drawing.SystemColors.Control
        Me.UiSlider1.BoxColor = System.Drawing.SystemColors.Control
        Me.UiSlider1.EndColor = System.Drawing.Color.DarkGray
        Me.UiSlider1.Location = New System.Drawing.Point(849, 675)
        Me.UiSlider1.Maximum = 30
        Me.UiSlider1.Name = "UiSlider1"
        Me.UiSlider1.Size = New System.Drawing.Size(127, 20)
        Me.UiSlider1.TabIndex = 6
        Me.UiSlider1.ToolTip = Me.ToolTip1
        Me.UiSlider1.Value = 0
        Me.UiSlider1.Visible = False
        '
        'UiZoomLabel
        '
        Me.UiZoomLabel.ForeColor = System.Drawing.Color.White
        Me.UiZoomLabel.Location = New System.Drawing.Point(767, 677)
        Me.UiZoomLabel.Name = "UiZoomLabel"
        Me.UiZoomLabel.Size = New System.Drawing.Size(93, 23)
        Me.UiZoomLabel.TabIndex = 7
        Me.UiZoomLabel.Text = "UiLabel1"
        Me.UiZoomLabel.Visible = False
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 5000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        '
        'AxgtPDFViewerX1
        '
        Me.AxgtPDFViewerX1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AxgtPDFViewerX1.Location = New System.Drawing.Point(0, 0)
        Me.AxgtPDFViewerX1.Name = "AxgtPDFViewerX1"
        Me.AxgtPDFViewerX1.Size = New System.Drawing.Size(661, 702)
        Me.AxgtPDFViewerX1.TabIndex = 11
        '
        'AxgtPDFDocumentX1
        '
        Me.AxgtPDFDocumentX1.Location = New System.Drawing.Point(729, 672)
        Me.AxgtPDFDocumentX1.Name = "AxgtPDFDocumentX1"
        Me.AxgtPDFDocumentX1.OcxState = CType(resources.GetObject("AxgtPDFDocumentX1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxgtPDFDocumentX1.Size = New System.Drawing.Size(38, 34)
        Me.AxgtPDFDocumentX1.TabIndex = 12
        '
        'PDFViewerPanel
        '
        Me.PDFViewerPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PDFViewerPanel.Controls.Add(Me.AxgtPDFViewerX1)
        Me.PDFViewerPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PDFViewerPanel.Location = New System.Drawing.Point(0, 0)
        Me.PDFViewerPanel.Name = "PDFViewerPanel"
        Me.PDFViewerPanel.Size = New System.Drawing.Size(665, 706)
        Me.PDFViewerPanel.TabIndex = 13
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.BottomPanel)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox1.Location = New System.Drawing.Point(0, 706)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(665, 48)
        Me.GroupBox1.TabIndex = 14
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Zoom Controls"
        '
        'BottomPanel
        '
        Me.BottomPanel.Controls.Add(Me.UiRadioButtonFitWindow)
        Me.BottomPanel.Controls.Add(Me.UiRadioButtonFitWidth)
        Me.BottomPanel.Controls.Add(Me.UiRadioButtonActualSize)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BottomPanel.Location = New System.Drawing.Point(3, 16)
        Me.BottomPanel.Name = "BottomPanel"
        Me.BottomPanel.Size = New System.Drawing.Size(659, 29)
        Me.BottomPanel.TabIndex = 0
        '
        'UiRadioButtonFitWindow
        '
        Me.UiRadioButtonFitWindow.Font = New System.Drawing.Font("Verdana", 9.75!)
        Me.UiRadioButtonFitWindow.Location = New System.Drawing.Point(344, 2)
        Me.UiRadioButtonFitWindow.Name = "UiRadioButtonFitWindow"
        Me.UiRadioButtonFitWindow.Size = New System.Drawing.Size(96, 20)
        Me.UiRadioButtonFitWindow.TabIndex = 2
        Me.UiRadioButtonFitWindow.Text = "Fit To Window"
        '
        'UiRadioButtonFitWidth
        '
        Me.UiRadioButtonFitWidth.Font = New System.Drawing.Font("Verdana", 9.75!)
        Me.UiRadioButtonFitWidth.Location = New System.Drawing.Point(183, 3)
        Me.UiRadioButtonFitWidth.Name = "UiRadioButtonFitWidth"
        Me.UiRadioButtonFitWidth.Size = New System.Drawing.Size(90, 20)
        Me.UiRadioButtonFitWidth.TabIndex = 1
        Me.UiRadioButtonFitWidth.Text = "Fit To Width"
        '
        'UiRadioButtonActualSize
        '
        Me.UiRadioButtonActualSize.Checked = True
        Me.UiRadioButtonActualSize.Font = New System.Drawing.Font("Verdana", 9.75!)
        Me.UiRadioButtonActualSize.Location = New System.Drawing.Point(30, 2)
        Me.UiRadioButtonActualSize.Name = "UiRadioButtonActualSize"
        Me.UiRadioButtonActualSize.Size = New System.Drawing.Size(105, 20)
        Me.UiRadioButtonActualSize.TabIndex = 0
        Me.UiRadioButtonActualSize.Text = "Actual Size"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.DetailsListView)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox2.Location = New System.Drawing.Point(5, 302)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(166, 236)
        Me.GroupBox2.TabIndex = 16
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Documents Fields"
        '
        'ColumnFields
        '
        Me.ColumnFields.Text = "Fields"
        Me.ColumnFields.Width = 200
        '
        'ColumnValues
        '
        Me.ColumnValues.Text = "Values"
        '
        'AxgtPDFSearchPanelX1
        '
        Me.AxgtPDFSearchPanelX1.Dock = System.Windows.Forms.DockStyle.Top
        Me.AxgtPDFSearchPanelX1.Enabled = False
        Me.AxgtPDFSearchPanelX1.Location = New System.Drawing.Point(5, 202)
        Me.AxgtPDFSearchPanelX1.Name = "AxgtPDFSearchPanelX1"
        Me.AxgtPDFSearchPanelX1.Size = New System.Drawing.Size(166, 100)
        Me.AxgtPDFSearchPanelX1.TabIndex = 17
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GroupBox3)
        Me.Panel1.Controls.Add(Me.AxgtPDFSearchPanelX1)
        Me.Panel1.Controls.Add(Me.GroupBox2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(171, 706)
        Me.Panel1.TabIndex = 18
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.UiButtonNextPage)
        Me.GroupBox3.Controls.Add(Me.UiButtonPreviousPage)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox3.Location = New System.Drawing.Point(5, 0)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(166, 100)
        Me.GroupBox3.TabIndex = 18
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Page Controls"
        '
        'UiButtonNextPage
        '
        Me.UiButtonNextPage.AutoHeight = True
        Me.UiButtonNextPage.Glow = False
        Me.UiButtonNextPage.Location = New System.Drawing.Point(72, 71)
        Me.UiButtonNextPage.Name = "UiButtonNextPage"
        Me.UiButtonNextPage.Size = New System.Drawing.Size(77, 22)
        Me.UiButtonNextPage.TabIndex = 13
        Me.UiButtonNextPage.Text = "Next >"
        Me.UiButtonNextPage.Tooltip = ""
        Me.UiButtonNextPage.Transparent = True
        Me.UiButtonNextPage.UseVisualStyleBackColor = True
        '
        'UiButtonPreviousPage
        '
        Me.UiButtonPreviousPage.AutoHeight = True
        Me.UiButtonPreviousPage.Glow = False
        Me.UiButtonPreviousPage.Location = New System.Drawing.Point(13, 71)
        Me.UiButtonPreviousPage.Name = "UiButtonPreviousPage"
        Me.UiButtonPreviousPage.Size = New System.Drawing.Size(77, 22)
        Me.UiButtonPreviousPage.TabIndex = 12
        Me.UiButtonPreviousPage.Text = "< Previous"
        Me.UiButtonPreviousPage.Tooltip = ""
        Me.UiButtonPreviousPage.Transparent = True
        Me.UiButtonPreviousPage.UseVisualStyleBackColor = True
        '
        'DetailsListView
        '
        Me.DetailsListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnFields, Me.ColumnValues})
        Me.DetailsListView.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.DetailsListView.LabelWrap = False
        Me.DetailsListView.Location = New System.Drawing.Point(3, 16)
        Me.DetailsListView.Name = "DetailsListView"
        Me.DetailsListView.Size = New System.Drawing.Size(156, 212)
        Me.DetailsListView.TabIndex = 0
        Me.DetailsListView.UseCompatibleStateImageBehavior = False
        Me.DetailsListView.View = System.Windows.Forms.View.Details
        '
        'UiButtonPrintPDF
        '
        Me.UiButtonPrintPDF.AutoHeight = True
        Me.UiButtonPrintPDF.Font = New System.Drawing.Font("Verdana", 9.75!)
        Me.UiButtonPrintPDF.Glow = False
        Me.UiButtonPrintPDF.Location = New System.Drawing.Point(381, 115)
        Me.UiButtonPrintPDF.Name = "UiButtonPrintPDF"
        Me.UiButtonPrintPDF.Size = New System.Drawing.Size(77, 22)
        Me.UiButtonPrintPDF.TabIndex = 19
        Me.UiButtonPrintPDF.Text = "Print Me"
        Me.UiButtonPrintPDF.Tooltip = ""
        Me.UiButtonPrintPDF.Transparent = True
        Me.UiButtonPrintPDF.UseVisualStyleBackColor = True
        '
        'AxgtPDFPrinterX1
        '
        Me.AxgtPDFPrinterX1.Location = New System.Drawing.Point(707, 650)
        Me.AxgtPDFPrinterX1.Name = "AxgtPDFPrinterX1"
        Me.AxgtPDFPrinterX1.OcxState = CType(resources.GetObject("AxgtPDFPrinterX1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxgtPDFPrinterX1.Size = New System.Drawing.Size(100, 50)
        Me.AxgtPDFPrinterX1.TabIndex = 20
        Me.AxgtPDFPrinterX1.Visible = False
        '
        'ExpandPDFDocument
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(665, 754)
        Me.Controls.Add(Me.AxgtPDFPrinterX1)
        Me.Controls.Add(Me.UiButtonPrintPDF)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.PDFViewerPanel)
        Me.Controls.Add(Me.GroupBox1)
        Me.KeyPreview = True
        Me.Name = "ExpandPDFDocument"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ExpandPDFDocument"
        Me.PDFViewerPanel.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.BottomPanel.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UiButtonCancel As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents UiSlider1 As DataDynamics.SharpUI.Input.UiSlider
    Friend WithEvents UiZoomLabel As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents AxgtPDFViewerX1 As AxPDFtoolkitX.AxgtPDFViewerX
    Friend WithEvents AxgtPDFDocumentX1 As AxPDFtoolkitX.AxgtPDFDocumentX
    Friend WithEvents PDFViewerPanel As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents BottomPanel As System.Windows.Forms.Panel
    Friend WithEvents UiRadioButtonFitWindow As DataDynamics.SharpUI.Input.UiRadioButton
    Friend WithEvents UiRadioButtonFitWidth As DataDynamics.SharpUI.Input.UiRadioButton
    Friend WithEvents UiRadioButtonActualSize As DataDynamics.SharpUI.Input.UiRadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents ColumnFields As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnValues As System.Windows.Forms.ColumnHeader
    Friend WithEvents AxgtPDFSearchPanelX1 As AxPDFtoolkitX.AxgtPDFSearchPanelX
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents UiButtonNextPage As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents UiButtonPreviousPage As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents DetailsListView As System.Windows.Forms.ListView
    Friend WithEvents UiButtonPrintPDF As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents AxgtPDFPrinterX1 As AxPDFtoolkitX.AxgtPDFPrinterX
End Class

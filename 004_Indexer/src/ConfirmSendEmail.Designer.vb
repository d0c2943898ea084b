<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfirmSendEmail
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConfirmSendEmail))
        Me.UiLabel1 = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiButtonYes = New DataDynamics.SharpUI.Input.UiButton
        Me.UiButtonNo = New DataDynamics.SharpUI.Input.UiButton
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'UiLabel1
        '
        Me.UiLabel1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold)
        Me.UiLabel1.Location = New System.Drawing.Point(224, 8)
        Me.UiLabel1.Name = "UiLabel1"
        Me.UiLabel1.Size = New System.Drawing.Size(120, 17)
        Me.UiLabel1.TabIndex = 27
        Me.UiLabel1.Text = "Email selected results ?"
        '
        'UiButtonYes
        '
        Me.UiButtonYes.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.UiButtonYes.ForeColor = System.Drawing.Color.Black
        Me.UiButtonYes.Image = Nothing
        Me.UiButtonYes.ImageAlign = DataDynamics.Shared.ImageAlignment.MiddleLeft
        Me.UiButtonYes.Location = New System.Drawing.Point(8, 88)
        Me.UiButtonYes.Name = "UiButtonYes"
        Me.UiButtonYes.Size = New System.Drawing.Size(88, 24)
        Me.UiButtonYes.TabIndex = 30
        Me.UiButtonYes.Text = "&Yes"
        '
        'UiButtonNo
        '
        Me.UiButtonNo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.UiButtonNo.ForeColor = System.Drawing.Color.Black
        Me.UiButtonNo.Image = Nothing
        Me.UiButtonNo.ImageAlign = DataDynamics.Shared.ImageAlignment.MiddleLeft
        Me.UiButtonNo.Location = New System.Drawing.Point(256, 88)
        Me.UiButtonNo.Name = "UiButtonNo"
        Me.UiButtonNo.Size = New System.Drawing.Size(88, 24)
        Me.UiButtonNo.TabIndex = 31
        Me.UiButtonNo.Text = "&No"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.White
        Me.ImageList1.Images.SetKeyName(0, "")
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(80, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(256, 56)
        Me.Label1.TabIndex = 32
        Me.Label1.Text = "The OBROTRO Indexing System will open the selected results in your e-mail application" & _
            " for you to send as attachment(s)."
        '
        'ConfirmSendEmail
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(348, 120)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.UiButtonNo)
        Me.Controls.Add(Me.UiButtonYes)
        Me.Controls.Add(Me.UiLabel1)
        Me.Name = "ConfirmSendEmail"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Email search results"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UiLabel1 As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiButtonYes As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents UiButtonNo As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class

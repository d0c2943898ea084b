#Region " Option Statements "

Option Explicit On
Option Strict On

#End Region

#Region " Imports "

Imports Infralution.Licensing

#End Region

Partial Class Splash
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'Splash
        '
        Me.ClientSize = New System.Drawing.Size(292, 266)
    End Sub

End Class

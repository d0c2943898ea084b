' Prints one file's details as a report. ReportStart copies the file name from CurrentRecord into
' mstrFilename, checks the printer and sets the margins, and then each section's Format event
' fills its controls. ReportHeader_Format writes the date and the collection's title and location.
' PageHeader_Format reuses that title, and Detail_Format reads the first matching tblImageDetail
' row through the shared VistaDB connection. Both rely on earlier steps having left state behind.
#Region " Option Statements "

Option Explicit On
Option Strict On

#End Region

#Region " Imports "

Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document
Imports Infralution.Licensing
Imports System.IO
Imports System.Data.OleDb

#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class ReportWithoutImages
    Inherits DataDynamics.ActiveReports.ActiveReport3

#Region " Web Form Designer Generated Code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Required by the Winforms designer.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Detail As DataDynamics.ActiveReports.Detail
    Friend WithEvents Label1 As DataDynamics.ActiveReports.Label
    Friend WithEvents Comment As DataDynamics.ActiveReports.TextBox
    Friend WithEvents UserFieldA As DataDynamics.ActiveReports.TextBox
    Friend WithEvents Filename As DataDynamics.ActiveReports.TextBox
    Friend WithEvents UserFieldB As DataDynamics.ActiveReports.TextBox
    Friend WithEvents UserFieldC As DataDynamics.ActiveReports.TextBox
    Friend WithEvents Year As DataDynamics.ActiveReports.TextBox
    Friend WithEvents Label9 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents Label11 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents Label10 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents Label12 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents Label13 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents Label14 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents FileSize As DataDynamics.ActiveReports.TextBox
    Friend WithEvents FileCreated As DataDynamics.ActiveReports.TextBox
    Friend WithEvents TextBox5 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents TextBox6 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents Label18 As DataDynamics.ActiveReports.Label
    Friend WithEvents ReportHeader As DataDynamics.ActiveReports.ReportHeader
    Friend WithEvents TitleLabel As DataDynamics.ActiveReports.Label
    Friend WithEvents DateNowLabel As DataDynamics.ActiveReports.Label
    Friend WithEvents TextBox4 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents PageHeaderText As DataDynamics.ActiveReports.TextBox
    Friend WithEvents ReportFooter As DataDynamics.ActiveReports.ReportFooter
    Friend WithEvents PageHeader As DataDynamics.ActiveReports.PageHeader
    Friend WithEvents PageFooter As DataDynamics.ActiveReports.PageFooter
    Friend WithEvents Label15 As DataDynamics.ActiveReports.Label
    Friend WithEvents TextBox2 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents Label17 As DataDynamics.ActiveReports.Label
    Friend WithEvents TextBox3 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents Line1 As DataDynamics.ActiveReports.Line

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Leave this sub as it is.
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Required by the Winforms designer.
    ''' </summary>
    ''' <remarks>
    ''' Do not modify this method's contents with the code editor.
    ''' </remarks>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ReportHeader = New DataDynamics.ActiveReports.ReportHeader
        Me.PageHeader = New DataDynamics.ActiveReports.PageHeader
        Me.Detail = New DataDynamics.ActiveReports.Detail
        Me.PageFooter = New DataDynamics.ActiveReports.PageFooter
        Me.ReportFooter = New DataDynamics.ActiveReports.ReportFooter
        Me.TitleLabel = New DataDynamics.ActiveReports.Label
        Me.DateNowLabel = New DataDynamics.ActiveReports.Label
        Me.TextBox4 = New DataDynamics.ActiveReports.TextBox
        Me.PageHeaderText = New DataDynamics.ActiveReports.TextBox
        Me.Filename = New DataDynamics.ActiveReports.TextBox
        Me.UserFieldA = New DataDynamics.ActiveReports.TextBox
        Me.UserFieldB = New DataDynamics.ActiveReports.TextBox
        Me.UserFieldC = New DataDynamics.ActiveReports.TextBox
        Me.Year = New DataDynamics.ActiveReports.TextBox
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
    End Sub

#End Region

    ''' <summary>
    ''' Points per centimetre, fixed when the report is constructed; CInt rounds the conversion to a
    ''' whole number, so any fraction is lost.
    ''' </summary>
    Private m_intCentiToPoints As Integer = CInt(CentimetersToPoints(1))
    Dim m_intCounterX As Integer

    ''' <summary>
    ''' Starts empty, is filled in ReportStart, and is the match value in the Detail_Format query.
    ''' </summary>
    Private mstrFilename As String = ""

#Region " Public Methods "
#End Region

#Region " Private Methods "
#End Region

#Region " Event Procedures "

    ''' <summary>
    ''' Runs before any section is formatted, so the file name and page settings are in place for
    ''' the Format handlers.
    ''' </summary>
    Private Sub ReportWithoutImages_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

        ' The file whose details the report prints: the current record's.
        mstrFilename = CurrentRecord.Filename

        ' Only InvalidPrinterException is caught: a warning is shown and the margin settings below
        ' still run, so the report goes on.
        Try
            Me.Document.Printer.PrinterName = ""
        Catch exp As System.Drawing.Printing.InvalidPrinterException
            ShowWarningDialog("Printer Setup - No default Windows printer is set. Please set up a default printer in Window's Devices & Printers list.", "Printer Problem")
        End Try

        ' All four margins get the same 0.25 in the report's page units.
        Me.PageSettings.Margins.Left = 0.25F
        Me.PageSettings.Margins.Right = 0.25F
        Me.PageSettings.Margins.Top = 0.25F
        Me.PageSettings.Margins.Bottom = 0.25F

    End Sub

    Private Sub ReportWithoutImages_ReportEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportEnd

    End Sub

    Private Sub ReportWithoutImages_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport3.FetchEventArgs) Handles Me.FetchData

    End Sub

    ''' <summary>
    ''' Re-queries the database on every format pass; when no row matches, the text boxes keep
    ''' whatever text they already held.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

        Dim reader As VistaDB.IVistaDBDataReader

        ' Single quotes are doubled so the name stays one SQL literal, e.g. O'Neil.mpg becomes
        ' 'O''Neil.mpg'. Top 1 returns at most one row, and RecordID <> 0 leaves out rows whose
        ' RecordID is zero.
        Dim commandString As String = "SELECT Top 1 Filename, UserFieldA, UserFieldB, UserFieldC, Year FROM tblImageDetail WHERE Filename Like '" + mstrFilename.Replace("'", "''") + "' AND RecordID <> 0"
        Dim command As VistaDB.IVistaDBCommand


        command = VistaDB.VistaDBConnectionManager.Connection.CreateCommand(commandString)
        command.Parameters.Add("VistaDB.ForceRowCount", VistaDB.VistaDBType.Int64, 10)
        reader = command.ExecuteReader(False)


        'Get the first row that contains the mpg file name; with none, the detail stays empty
        If reader.Read() Then

            ' Ordinals 0 to 4 follow the SELECT column order, so reordering the query's columns
            ' means changing these indexes too.
            Filename.Text = reader.GetString(0)
            ' Each user field prints its value, a space and then the caption from NGet, e.g. 12
            ' with caption Reels prints 12 Reels.
            UserFieldA.Text = reader.GetString(1) + " " + NGet("UserFieldA", "Caption")
            UserFieldB.Text = reader.GetString(2) + " " + NGet("UserFieldB", "Caption")
            UserFieldC.Text = reader.GetString(3) + " " + NGet("UserFieldC", "Caption")
            Year.Text = reader.GetString(4)
        End If

        ' The reader is released before the command that produced it, whether or not a row was
        ' found.
        reader.Close()
        reader.Dispose()

        command.Dispose()

    End Sub

    Private Sub ReportHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportHeader.Format

        ' Now is read when the header is formatted, and ToLongDateString uses the current
        ' culture's long date pattern.
        Me.DateNowLabel.Text = System.DateTime.Now.ToLongDateString

        Me.TextBox4.Text = CurrentCollection.PhysicalLocation
        Me.TitleLabel.Text = CurrentCollection.CollTitle

    End Sub

    Private Sub PageHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageHeader.Format
        ' Depends on ReportHeader_Format having set TitleLabel first, e.g. Summer Archive gives
        ' Summer Archive Cont.
        Me.PageHeaderText.Text = TitleLabel.Text + " Cont."
    End Sub

    Private Sub ReportFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportFooter.Format

    End Sub


#End Region

End Class

Imports System.Configuration

''' <summary>
''' The main window: conversion options, one button per conversion and the run log.
''' </summary>
Public Class frmMain
    Inherits Form

    Friend WithEvents CheckBoxCencel As New CheckBox With {.Text = "Cancel", .AutoSize = True}
    Friend WithEvents txtSrcImages As New TextBox With {.Width = 400}
    ''' <summary>
    ''' The three copy options act as one group. A conversion reads Move first, then Copy (skip
    ''' existing), and treats anything else as copy with overwrite, so the default Copy choice means
    ''' overwrite.
    ''' </summary>
    Friend WithEvents radCopy As New RadioButton With {.Text = "Copy", .AutoSize = True, .Checked = True}
    Friend WithEvents radCopySkip As New RadioButton With {.Text = "Copy (skip existing)", .AutoSize = True}
    Friend WithEvents radMove As New RadioButton With {.Text = "Move", .AutoSize = True}
    ''' <summary>
    ''' A conversion reads this box once, before its row loop starts, so ticking it during a run has
    ''' no effect until the next run.
    ''' </summary>
    Friend WithEvents chkConvVitalImages As New CheckBox With {.Text = "Convert vital images", .AutoSize = True}
    Friend WithEvents radAddDocs As New RadioButton With {.Text = "Add documents", .AutoSize = True, .Checked = True}
    Friend WithEvents radUpdateDocs As New RadioButton With {.Text = "Update documents", .AutoSize = True}
    Friend WithEvents cboDepartments As New ComboBox With {.Width = 110}
    Friend WithEvents lstLog As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
    Friend pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}

    ''' <summary>
    ''' Each name is used as the button text, as the button Tag and as a Select Case key in
    ''' RunConversion. A name that matches no Case is thrown as an unknown conversion and logged as
    ''' a failure.
    ''' </summary>
    Private ReadOnly conversionNames As String() = {
        "ConvertInstruments", "ConvertDocuments", "ConvertMailback", "ConvertDocumentParties",
        "ConvertDocumentLegals", "ConvertImages", "ConvertBirth", "ConvertDeath", "ConvertBrands",
        "ConvertBrandParties", "ConvertBrandLegals", "ConvertMarriageLicenses", "ConvertSubdivisions",
        "ConvertCustomers", "ConvertBookVault", "ConvertHistoricalIndex"}

    Public Sub New()
        Text = "RenlaNia data conversion"
        ClientSize = New Size(800, 560)

        Dim pnlOptions As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        Dim grpCopy As New FlowLayoutPanel With {.AutoSize = True, .BorderStyle = BorderStyle.FixedSingle}
        grpCopy.Controls.AddRange(New Control() {radCopy, radCopySkip, radMove})
        Dim grpDocs As New FlowLayoutPanel With {.AutoSize = True, .BorderStyle = BorderStyle.FixedSingle}
        grpDocs.Controls.AddRange(New Control() {radAddDocs, radUpdateDocs})
        cboDepartments.Items.AddRange(New Object() {"Real Property", "Brands", "Birth", "Death", "Marriage"})
        pnlOptions.Controls.AddRange(New Control() {
            New Label With {.Text = "Source images:", .AutoSize = True, .Margin = New Padding(3, 6, 3, 3)},
            txtSrcImages, grpCopy, chkConvVitalImages, grpDocs,
            New Label With {.Text = "Department:", .AutoSize = True, .Margin = New Padding(3, 6, 3, 3)},
            cboDepartments, CheckBoxCencel})

        ' Every button shares one Click handler. The Tag carries the conversion name back to
        ' RunConversion.
        For Each name As String In conversionNames
            Dim btn As New Button With {.Text = name, .Tag = name, .Width = 190}
            AddHandler btn.Click, AddressOf ConversionButton_Click
            pnlButtons.Controls.Add(btn)
        Next

        ' Fill is added first so the docked panels above take their room before it.
        Controls.Add(lstLog)
        Controls.Add(pnlButtons)
        Controls.Add(pnlOptions)
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The conversions build their image source path from this box, adding a trailing backslash
        ' when one is missing.
        txtSrcImages.Text = ConfigurationManager.AppSettings("ImageSourcePath")
    End Sub

    Private Sub ConversionButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        RunConversion(CStr(CType(sender, Button).Tag))
    End Sub

    ''' <summary>
    ''' Appends a line to the log and keeps the last line visible.
    ''' </summary>
    Public Sub WriteLogEntry(ByVal text As String)
        lstLog.Items.Add(text)
        ' Setting TopIndex to the last index scrolls the newest entry into view. For example,
        ' after the first entry the count is 1 and TopIndex becomes 0.
        lstLog.TopIndex = lstLog.Items.Count - 1
    End Sub

    ''' <summary>
    ''' Opens the connections from the settings and runs one conversion by its name. A failure is
    ''' written to the log; the window stays up.
    ''' </summary>
    Public Sub RunConversion(ByVal name As String)
        Dim settings = ConfigurationManager.AppSettings
        Dim conSrc As Odbc.OdbcConnection = Nothing
        Dim conIndex As OleDb.OleDbConnection = Nothing
        Dim conDest As SqlClient.SqlConnection = Nothing

        WriteLogEntry("Starting " & name)
        ' The progress window pumps messages while a job runs, so a click could start a second
        ' conversion inside the first. Disabling the buttons prevents that.
        pnlButtons.Enabled = False
        Try
            conDest = New SqlClient.SqlConnection(settings("DestinationConnection"))
            conDest.Open()
            ' The storage providers get the same destination connection string, so their writes go
            ' to the same database as conDest.
            ConversionStorage.DataController.DataConnection.ConnectionString = settings("DestinationConnection")

            ' OleDb is opened only for the historical index: the other jobs never use it.
            If name = "ConvertHistoricalIndex" Then
                conIndex = New OleDb.OleDbConnection(settings("HistoricalIndexConnection"))
                conIndex.Open()
                ConvertHistoricalIndex(conIndex, conDest)
            Else
                ' Every conversion except the historical index reads from the ODBC source.
                conSrc = New Odbc.OdbcConnection(settings("SourceConnection"))
                conSrc.Open()
                Select Case name
                    Case "ConvertInstruments" : ConvertInstruments(conSrc, conDest)
                    Case "ConvertDocuments" : ConvertDocuments(Nothing, conSrc, conDest)
                    Case "ConvertMailback" : ConvertMailback(Nothing, conSrc, conDest)
                    Case "ConvertDocumentParties" : ConvertDocumentParties(conSrc, conDest)
                    Case "ConvertDocumentLegals" : ConvertDocumentLegals(conSrc, conDest)
                    Case "ConvertImages" : ConvertImages(conSrc, conDest)
                    Case "ConvertBirth" : ConvertBirth(conSrc, conDest)
                    Case "ConvertDeath" : ConvertDeath(conSrc, conDest)
                    Case "ConvertBrands" : ConvertBrands(conSrc, conDest)
                    Case "ConvertBrandParties" : ConvertBrandParties(conSrc, conDest)
                    Case "ConvertBrandLegals" : ConvertBrandLegals(conSrc, conDest)
                    Case "ConvertMarriageLicenses" : ConvertMarriageLicenses(conSrc, conDest)
                    Case "ConvertSubdivisions" : ConvertSubdivisions(conSrc, conDest)
                    Case "ConvertCustomers" : ConvertCustomers(conSrc, conDest)
                    Case "ConvertBookVault" : ConvertBookVault(conSrc, conDest)
                    ' This exception is caught below like any other, so an unknown name only adds
                    ' a failure line to the log.
                    Case Else : Throw New ArgumentException("Unknown conversion " & name)
                End Select
            End If
            WriteLogEntry(name & " finished")
        Catch ex As Exception
            ' Connection failures land here as well, and in that case the "finished" line is
            ' skipped.
            WriteLogEntry(name & " failed: " & ex.Message)
        Finally
            ' Each close is guarded because a failure can happen before a later connection is
            ' created.
            If conSrc IsNot Nothing Then conSrc.Close()
            If conIndex IsNot Nothing Then conIndex.Close()
            If conDest IsNot Nothing Then conDest.Close()
            ' The conversions never close their progress window: close any left open.
            For Each frm As Form In Application.OpenForms.OfType(Of Status)().ToList()
                frm.Close()
            Next
            ' Re-enabling in Finally brings the buttons back after both success and failure.
            pnlButtons.Enabled = True
        End Try
    End Sub
End Class

Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            ' The main form is the default instance of frmMain. The conversions and the progress
            ' window reach that same instance through frmMain for options, cancel and logging.
            Me.MainForm = Global.RenlaNia.frmMain
        End Sub
    End Class
End Namespace

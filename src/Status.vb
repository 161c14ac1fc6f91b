''' <summary>
''' The progress window of a conversion. Each call lets the message loop run, so the main window
''' stays responsive and its cancel box can be ticked. The main window closes it when a run ends.
''' </summary>
Public Class Status
    Inherits Form

    Private lblStatus As New Label With {.Dock = DockStyle.Top, .Height = 24}
    Private lblMessage As New Label With {.Dock = DockStyle.Top, .Height = 24}
    Private pbProgress As New ProgressBar With {.Dock = DockStyle.Top}

    Public Sub New(ByVal total As Integer)
        Text = "Status"
        ClientSize = New Size(520, 90)
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        StartPosition = FormStartPosition.CenterScreen
        pbProgress.Maximum = Math.Max(total, 1)
        Controls.Add(pbProgress)
        Controls.Add(lblMessage)
        Controls.Add(lblStatus)
        Show()
        Application.DoEvents()
    End Sub

    Public Sub incrementCount()
        If pbProgress.Value < pbProgress.Maximum Then pbProgress.Value += 1
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Shows the current row. When log is True the text also goes to the main window's log.
    ''' </summary>
    Public Sub UpdateStatus(ByVal text As String, ByVal log As Boolean)
        lblStatus.Text = text
        If log Then frmMain.WriteLogEntry(text)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Shows a message (e.g. "Cancelled"). When log is True the text also goes to the main
    ''' window's log.
    ''' </summary>
    Public Sub UpdateMessage(ByVal text As String, ByVal log As Boolean)
        lblMessage.Text = text
        If log Then frmMain.WriteLogEntry(text)
        Application.DoEvents()
    End Sub
End Class

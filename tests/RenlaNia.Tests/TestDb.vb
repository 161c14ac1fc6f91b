Imports System.Data.Odbc

''' <summary>
''' Makes the files the test App.config points at anew: a destination from the schema, a source
''' export from the given files, and an empty image folder; then reads the destination back.
''' </summary>
Public Class TestDb
    Public Const Work As String = "/tmp/renlania-tests"
    Public Const Images As String = Work & "/images"

    ''' <summary>files: file name (as the export names it) and its comma-separated text, header first.</summary>
    Public Shared Sub Reset(ByVal ParamArray files As String())
        If Directory.Exists(Work) Then Directory.Delete(Work, True)
        Directory.CreateDirectory(Images)
        Dim export As String = Path.Combine(Work, "export")
        Directory.CreateDirectory(export)
        For i As Integer = 0 To files.Length - 1 Step 2
            File.WriteAllText(Path.Combine(export, files(i)), files(i + 1).Replace("|", vbCrLf))
        Next
        Run("create-destination.sh", Work & "/dest.db", Work & "/resources")
        If files.Length > 0 Then Run("load-export.sh", export, Work & "/source.db")
        Dim main = Form
        main.CheckBoxCencel.Checked = False
        main.radAddDocs.Checked = True
        main.radCopy.Checked = True
        main.chkConvVitalImages.Checked = False
        main.cboDepartments.Text = ""
        main.txtSrcImages.Text = Images
    End Sub

    Public Shared ReadOnly Property Form As RenlaNia.frmMain
        Get
            Return RenlaNia.My.MyProject.Forms.frmMain
        End Get
    End Property

    ''' <summary>Runs a conversion as its button does and returns what it wrote to the window's log.</summary>
    Public Shared Function RunJob(ByVal name As String) As String
        Dim before As Integer = Form.lstLog.Items.Count
        Form.RunConversion(name)
        Return String.Join(vbLf, Form.lstLog.Items.Cast(Of Object).Skip(before))
    End Function

    Public Shared Sub Run(ByVal script As String, ByVal ParamArray args As String())
        Dim repo As String = Environment.GetEnvironmentVariable("RENLANIA_REPO")
        Dim psi As New ProcessStartInfo("bash", """" & repo & "/stubs/" & script & """ " & String.Join(" ", args.Select(Function(a) """" & a & """"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p As Process = Process.Start(psi)
            Dim err As String = p.StandardError.ReadToEnd() & p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception(script & " failed: " & err)
        End Using
    End Sub

    ''' <summary>Rows of a destination query, each row's values joined by "|".</summary>
    Public Shared Function Rows(ByVal sql As String) As List(Of String)
        Dim result As New List(Of String)
        Using con As New OdbcConnection("Driver=SQLite3;Database=" & Work & "/dest.db")
            con.Open()
            Using cmd As New OdbcCommand(sql, con), dr = cmd.ExecuteReader()
                While dr.Read()
                    result.Add(String.Join("|", Enumerable.Range(0, dr.FieldCount).Select(Function(i) Text(dr.GetValue(i)))))
                End While
            End Using
        End Using
        Return result
    End Function

    Private Shared Function Text(ByVal value As Object) As String
        If TypeOf value Is Date Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss")
        Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Shared Function Scalar(ByVal sql As String) As String
        Return Rows(sql).FirstOrDefault()
    End Function

    ''' <summary>A one-page blank file where the code looks for a page image.</summary>
    Public Shared Sub AddImage(ByVal relativePath As String)
        Dim full As String = Path.Combine(Images, relativePath)
        Directory.CreateDirectory(Path.GetDirectoryName(full))
        File.WriteAllBytes(full, New Byte() {73, 73, 42, 0})
    End Sub
End Class

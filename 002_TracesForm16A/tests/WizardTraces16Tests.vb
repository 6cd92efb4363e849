Imports System.Reflection
Imports Traces_Form16A

' B1: the command line run (a separate process, since the program ends with End). B2: the window
' without arguments. Run with `xvfb-run -a dotnet test` under Mono.
Public Class WizardTraces16Tests
    Implements IDisposable
    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), "tf16a_" & Guid.NewGuid().ToString("N"))
    Private Shared ReadOnly ExeDir As String = Path.GetDirectoryName(New Uri(GetType(WizardTraces16).Assembly.CodeBase).LocalPath)

    ' Makes a zip with `zip -P secret` and runs the README command with it; returns TAN_FY_PartA.
    Private Function RunSilent(fy As String, password As String) As String
        Directory.CreateDirectory(Path.Combine(work, "out"))
        Dim header(32) As String
        header(14) = "MUMA12345B" : header(15) = "2024" : header(26) = "20240401" : header(27) = "20240630"
        File.WriteAllText(Path.Combine(work, "MUMA12345B_Q1.txt"), String.Join("^", header) & vbLf &
            "SP^ABCDE1234F^RAMESH KUMAR^194C^15000" & vbLf & "SP^ABCDE1234F^RAMESH KUMAR^194J^20000" & vbLf &
            "SP^PQRST6789K^SUNITA SHARMA^194H^5000" & vbLf)
        Run("zip", "-P secret form.zip MUMA12345B_Q1.txt", work)
        Run("mono", String.Format("""{0}"" ""{1}/form.zip~{2}~{1}/out~MUMA12345B~{3}~eTDSWizard""",
            Path.Combine(ExeDir, "TracesForm16A.exe"), work, password, fy), work)
        Return Path.Combine(work, "out", "MUMA12345B_" & fy & "_PartA")
    End Function

    Private Shared Function Run(file As String, args As String, dir As String) As String
        Dim psi As New ProcessStartInfo(file, args) With {.UseShellExecute = False, .WorkingDirectory = dir, .RedirectStandardOutput = True}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Process.Start(psi)
            Dim output = p.StandardOutput.ReadToEndAsync()
            If Not p.WaitForExit(120000) Then p.Kill()
            Assert.True(p.HasExited AndAlso p.ExitCode = 0, file & " " & args)
            Return output.Result
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(work) Then Directory.Delete(work, True)
    End Sub

    <Fact>
    Public Sub B1_CommandLine_WritesOnePdfPerPanAndSuccess()
        Dim folder = RunSilent("2023-2024", "secret")
        Assert.True(File.Exists(Path.Combine(folder, "MUMA12345B_Q1.txt")))
        Assert.True(File.Exists(Path.Combine(folder, "txtSuccess.txt")))
        Assert.Equal(2, Directory.GetFiles(folder, "*.pdf").Length)
        For Each pan In {"ABCDE1234F RAMESH KUMAR", "PQRST6789K SUNITA SHARMA"}
            Dim text = Run("java", "-cp /usr/share/java/pdfbox.jar:/usr/share/java/fontbox.jar:/usr/share/java/commons-logging.jar " &
                "org.apache.pdfbox.ExtractText -console " & pan.Substring(0, 10) & "_Q1_2024-25.pdf", folder)
            Assert.Contains("PAN of the deductee: " & pan.Substring(0, 10), text)
            Assert.Contains("Name of the deductee: " & pan.Substring(11), text)
        Next
    End Sub

    <Theory>
    <InlineData("2022-2023", "secret", "Financial year or TAN is not match")>
    <InlineData("2023-2024", "wrong", "The password did not match.")>
    Public Sub B1_Errors_WriteFail(fy As String, password As String, failure As String)
        Dim folder = RunSilent(fy, password)
        Assert.Equal(failure, File.ReadAllText(Path.Combine(folder, "txtFail.txt")))
        Assert.False(File.Exists(Path.Combine(folder, "txtSuccess.txt")))
    End Sub

    <Fact>
    Public Sub B2_NoArguments_MessageThenWindow()
        Dim messages As New List(Of String)
        Using form As New WizardTraces16(), timer As New System.Windows.Forms.Timer With {.Interval = 200}
            AddHandler timer.Tick,
                Sub()
                    For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(other) other IsNot form).ToList() ' Mono's MessageBox is a modal form
                        messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                        f.Close()
                    Next
                End Sub
            timer.Start()
            form.Show()
            Assert.Equal({"Please send six arugments"}, messages)
            Dim shown As New List(Of String)
            For Each name In {"btnZipBrowse", "txtFIleName", "txtPassword", "rdDefault", "rdCustom", "btnBrowse", "txtCustomBrowse", "btnExp16A", "btnExit"}
                Dim c = form.Controls.Find(name, True).Single()
                If c.Visible Then shown.Add(name & ":" & c.Text)
            Next
            Assert.Equal({"btnZipBrowse:Browse", "txtFIleName:", "txtPassword:", "rdDefault:Default", "rdCustom:Custom",
                          "btnBrowse:Browse", "txtCustomBrowse:", "btnExp16A:Generate Certificate", "btnExit:Exit"}, shown)
        End Using
    End Sub
End Class

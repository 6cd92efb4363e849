Imports System.Reflection
Imports Traces_Form16A

' The command line run (a separate process, since the program ends with End) and the window without
' arguments. Run with `xvfb-run -a dotnet test` under Mono.
Public Class WizardTraces16Tests
    Implements IDisposable
    ''' <summary>
    ''' Each test gets its own temporary folder under the system temp path, named with a fresh GUID,
    ''' and Dispose deletes it with everything inside.
    ''' </summary>
    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), "tf16a_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' This is the folder that the assembly holding WizardTraces16 was loaded from, so RunSilent
    ''' starts the TracesForm16A.exe found there unless a test passes another folder.
    ''' </summary>
    Private Shared ReadOnly ExeDir As String = Path.GetDirectoryName(New Uri(GetType(WizardTraces16).Assembly.CodeBase).LocalPath)

    ' Makes a zip with `zip -P secret` and runs the README command with it; returns TAN_FY_PartA.
    Private Function RunSilent(fy As String, password As String, Optional fields As Integer = 33, Optional exeDir As String = Nothing) As String
        MakeZip(fields)
        ' The program gets one quoted argument of six fields joined by "~": zip path, password,
        ' output folder, TAN, FY and the literal eTDSWizard.
        Run("mono", String.Format("""{0}"" ""{1}/form.zip~{2}~{1}/out~MUMA12345B~{3}~eTDSWizard""",
            Path.Combine(If(exeDir, WizardTraces16Tests.ExeDir), "TracesForm16A.exe"), work, password, fy), work)
        ' This is the folder the run is expected to fill, for example
        ' out/MUMA12345B_2023-2024_PartA when fy is "2023-2024".
        Return Path.Combine(work, "out", "MUMA12345B_" & fy & "_PartA")
    End Function

    Private Function MakeZip(fields As Integer) As String
        Directory.CreateDirectory(Path.Combine(work, "out"))
        ' Entries that are not set stay Nothing and are joined as empty text, so 33 fields give a
        ' header of 32 carets; the theory expects 34 to be reported as an invalid file.
        Dim header(fields - 1) As String
        header(14) = "MUMA12345B" : header(15) = "2024" : header(26) = "20240401" : header(27) = "20240630"
        ' There are three deductee lines but only two PANs, since the first two share a PAN, which
        ' is why the test expects exactly two PDFs.
        File.WriteAllText(Path.Combine(work, "MUMA12345B_Q1.txt"), String.Join("^", header) & vbLf &
            "SP^ABCDE1234F^RAMESH KUMAR^194C^15000" & vbLf & "SP^ABCDE1234F^RAMESH KUMAR^194J^20000" & vbLf &
            "SP^PQRST6789K^SUNITA SHARMA^194H^5000" & vbLf)
        ' The entry name is relative because Run starts zip with the work folder as its working
        ' directory.
        Run("zip", "-P secret form.zip MUMA12345B_Q1.txt", work)
        Return Path.Combine(work, "form.zip")
    End Function

    Private Shared Function Run(file As String, args As String, dir As String) As String
        Dim psi As New ProcessStartInfo(file, args) With {.UseShellExecute = False, .WorkingDirectory = dir, .RedirectStandardOutput = True}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Process.Start(psi)
            ' Reading starts before the wait so that a child that fills the output pipe can't
            ' block while nothing drains it.
            Dim output = p.StandardOutput.ReadToEndAsync()
            ' The wait is capped at 120000 ms, two minutes, before the process is killed.
            If Not p.WaitForExit(120000) Then p.Kill()
            ' Every command must exit with 0, including program runs that report an error, so
            ' failures show up only through txtFail.txt.
            Assert.True(p.HasExited AndAlso p.ExitCode = 0, file & " " & args)
            Return output.Result
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(work) Then Directory.Delete(work, True)
        ' The window test shows that choosing Default creates ExtractFile_secret in the program's
        ' folder, which lies outside work and must be removed separately.
        If Directory.Exists(Path.Combine(Application.StartupPath, "ExtractFile_secret")) Then Directory.Delete(Path.Combine(Application.StartupPath, "ExtractFile_secret"), True)
    End Sub

    <Fact>
    Public Sub CommandLine_WritesOnePdfPerPanAndSuccess()
        Dim folder = RunSilent("2023-2024", "secret")
        Assert.True(File.Exists(Path.Combine(folder, "MUMA12345B_Q1.txt")))
        Assert.True(File.Exists(Path.Combine(folder, "txtSuccess.txt")))
        Assert.Equal(2, Directory.GetFiles(folder, "*.pdf").Length)
        For Each pan In {"ABCDE1234F RAMESH KUMAR", "PQRST6789K SUNITA SHARMA"}
            ' ExtractText with -console prints the PDF text to standard output, which Run returns;
            ' the first 10 characters of each entry are the PAN and the rest after the space is
            ' the name.
            Dim text = Run("java", "-cp /usr/share/java/pdfbox.jar:/usr/share/java/fontbox.jar:/usr/share/java/commons-logging.jar " &
                "org.apache.pdfbox.ExtractText -console " & pan.Substring(0, 10) & "_Q1_2024-25.pdf", folder)
            Assert.Contains("PAN of the deductee: " & pan.Substring(0, 10), text)
            Assert.Contains("Name of the deductee: " & pan.Substring(11), text)
        Next

        ' Run again: the certificates are made anew without a question, and another TAN/FY's stay.
        Dim other = Path.Combine(work, "out", "MUMA12345B_2022-2023_PartA", "ABCDE1234F_Q1_2023-24.pdf")
        Directory.CreateDirectory(Path.GetDirectoryName(other))
        File.WriteAllText(other, "kept")
        ' The same arguments again must still give exactly two PDFs, so existing certificates are
        ' replaced rather than added to.
        RunSilent("2023-2024", "secret")
        Assert.True(File.Exists(Path.Combine(folder, "txtSuccess.txt")))
        Assert.Equal(2, Directory.GetFiles(folder, "*.pdf").Length)
        Assert.True(File.Exists(other))
    End Sub

    ''' <summary>
    ''' The cases cover a FY that doesn't match, a wrong zip password, a header with one field too
    ''' many, and a program folder without the converter jar.
    ''' </summary>
    <Theory>
    <InlineData("2022-2023", "secret", 33, "Financial year or TAN is not match")>
    <InlineData("2023-2024", "wrong", 33, "The password did not match.")>
    <InlineData("2023-2024", "secret", 34, "Selected file is invalid")>
    <InlineData("2023-2024", "secret", 33, "PDF converter failed with exit code 1", True)>
    Public Sub CommandLineErrors_WriteFail(fy As String, password As String, fields As Integer, failure As String, Optional withoutConverter As Boolean = False)
        Dim exeDir As String = Nothing
        If withoutConverter Then ' the program's folder without the converter jar
            exeDir = Directory.CreateDirectory(Path.Combine(work, "bin")).FullName
            ' Everything in the program's folder is copied except files ending in .jar.
            For Each file In Directory.GetFiles(WizardTraces16Tests.ExeDir).Where(Function(f) Not f.EndsWith(".jar"))
                IO.File.Copy(file, Path.Combine(exeDir, Path.GetFileName(file)))
            Next
        End If
        Dim folder = RunSilent(fy, password, fields, exeDir)
        ' The file text must equal the message exactly, with nothing around it.
        Assert.Equal(failure, File.ReadAllText(Path.Combine(folder, "txtFail.txt")))
        Assert.False(File.Exists(Path.Combine(folder, "txtSuccess.txt")))
    End Sub

    <Fact>
    Public Sub NoArguments_MessageThenWindow()
        Dim messages As New List(Of String)
        ' A Windows Forms timer ticks on the UI thread, so it also runs inside the modal loops of
        ' message boxes and dialogs and can close them.
        Using form As New WizardTraces16(), timer As New System.Windows.Forms.Timer With {.Interval = 200}
            AddHandler timer.Tick,
                Sub()
                    For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(other) other IsNot form).ToList() ' Mono's MessageBox is a modal form
                        ' Only forms that have this private field are message boxes; any other
                        ' form is just closed.
                        Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        If text IsNot Nothing Then messages.Add(CStr(text.GetValue(f)))
                        f.Close() ' a file dialog is cancelled
                    Next
                End Sub
            timer.Start()
            ' Show returns only after the timer has closed the message the window shows when it
            ' starts without arguments.
            form.Show()
            Assert.Equal({"Please send six arugments"}, messages)
            Dim shown As New List(Of String)
            For Each name In {"btnZipBrowse", "txtFIleName", "txtPassword", "rdDefault", "rdCustom", "btnBrowse", "txtCustomBrowse", "btnExp16A", "btnExit"}
                ' Single throws if a name is missing or matches more than one control.
                Dim c = form.Controls.Find(name, True).Single()
                If c.Visible Then shown.Add(name & ":" & c.Text)
            Next
            Assert.Equal({"btnZipBrowse:Browse", "txtFIleName:", "txtPassword:", "rdDefault:Default", "rdCustom:Custom",
                          "btnBrowse:Browse", "txtCustomBrowse:", "btnExp16A:Generate Certificate", "btnExit:Exit"}, shown)

            ' A zip, its password and a custom folder start a run, which stops at the FY/TAN check
            ' that a window without arguments can't pass.
            Dim find = Function(name As String) form.Controls.Find(name, True).Single()
            find("txtFIleName").Text = MakeZip(33)
            find("txtPassword").Text = "secret"
            find("txtCustomBrowse").Text = Path.Combine(work, "out")
            ' Default runs into the program's folder.
            DirectCast(find("rdDefault"), RadioButton).Checked = True
            Assert.Equal(Application.StartupPath, find("txtCustomBrowse").Text)
            Assert.True(Directory.Exists(Path.Combine(Application.StartupPath, "ExtractFile_secret")))
            ' Browse ZIP, cancelled, starts nothing.
            DirectCast(find("rdCustom"), RadioButton).Checked = True
            find("txtCustomBrowse").Text = Path.Combine(work, "out")
            DirectCast(find("btnZipBrowse"), Button).PerformClick()
            ' After the first message there must be exactly three more, each the FY/TAN one, so
            ' the cancelled browse adds none.
            Assert.Equal(Enumerable.Repeat("Financial Year/TAN  not matching", 3), messages.Skip(1))
        End Using
    End Sub
End Class

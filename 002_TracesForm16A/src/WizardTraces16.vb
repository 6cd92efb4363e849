' Turns a password-protected zip into per-party PDF certificates and lists the parties in a grid.
' Form load reads six "~"-separated command-line fields (zip path, password, output folder, TAN,
' FY, product) and sets the output folder last, which starts MyExtract through TextChanged.
' MyExtract extracts the zip into a scratch folder and checks the first file's header with
' CheckFyAndTANIsMatch and getData. It then extracts again into TAN_FY_PartA, runs a Java
' converter there and fills dtCD from "SP" records. blnCancelEvent suppresses runs while fields
' are reset, and blnHideMessage makes errors go to txtFail.txt and end the process.
Imports System.IO
Imports Ionic.Zip

Public Class WizardTraces16
    ''' <summary>
    ''' FillData only fills rows for a table with this exact name, so renaming it leaves rows empty.
    ''' </summary>
    Public dtCD As New System.Data.DataTable("ChallanDetails")
    Public dr As DataRow
    Public strFilePath As String
    Public strLine As String
    ''' <summary>
    ''' Holds the top-level files of the scratch folder. Element 0 is the header file read by
    ''' CheckFyAndTANIsMatch, getData and the SP loop.
    ''' </summary>
    Private Shared arrExtractedFiles() As String
    Private TotalFiles As Integer
    Private arrDetails() As String
    Private strTargetRootPath As String
    Public lnk As New DataGridViewLinkColumn
    ''' <summary>
    ''' TAN and FY come only from the command line and name the TAN_FY_PartA output folder.
    ''' CheckFyAndTANIsMatch compares the zip header against them.
    ''' </summary>
    Private cmdArgFY As String = ""
    Private cmdArgTAN As String = ""
    Private cmdArgProductName As String = ""
    ''' <summary>
    ''' Set when the product field matches one of two names. Every failure path then writes
    ''' txtFail.txt and ends the process instead of showing a dialog.
    ''' </summary>
    Private blnHideMessage As Boolean = False
    Private inputFileFY As String = ""
    Private inputFileTAN As String = ""
    ''' <summary>
    ''' While True, txtCustomBrowse_TextChanged does not call MyExtract. Code that rewrites
    ''' txtCustomBrowse sets this first.
    ''' </summary>
    Private blnCancelEvent As Boolean = False

    Private Sub btnZipBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZipBrowse.Click
        Try
            ' The resets below start no run; choosing a folder afterwards does.
            blnCancelEvent = True
            btnExp16A.Enabled = True
            txtPassword.Text = ""
            txtCustomBrowse.Text = Application.StartupPath
            rdDefault.Checked = True
            lblDefaultPath.Visible = True
            Me.dtCD.Clear()
            Me.DataGridView1.Columns.Clear()
            ' Dropping the columns lets MyExtract add PartyName and PAN again on the next run
            ' without a duplicate-column error.
            Me.dtCD.Columns.Clear()
            blnCancelEvent = False
            Dim ofile As New OpenFileDialog
            ofile.Filter = "ZIP files (*.zip)|*.zip"
            ofile.ShowDialog()
            ' A cancelled dialog leaves the file box empty, and the next run then fails inside
            ' ZipFile.Read.
            txtFIleName.Text = ofile.FileName
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try
    End Sub

    Private Sub MyExtract()

        Try

            ' Marker files from an earlier run are removed up front, so a caller polling the
            ' folder never sees a stale result.
            Dim strTargetPath As String = txtCustomBrowse.Text + "\" + cmdArgTAN + "_" + cmdArgFY + "_" + "PartA"

            If IO.Directory.Exists(strTargetPath) Then
                If IO.File.Exists(strTargetPath & "/txtSuccess.txt") Then
                    IO.File.Delete(strTargetPath & "/txtSuccess.txt")
                End If
                If IO.File.Exists(strTargetPath & "/txtFail.txt") Then
                    IO.File.Delete(strTargetPath & "/txtFail.txt")
                End If
            End If

            Me.TotalFiles = 1

            ' The scratch folder is removed first so leftover files cannot come first in
            ' arrExtractedFiles.
            If System.IO.Directory.Exists(txtCustomBrowse.Text & "\" & "ExtractFile_" & txtPassword.Text) Then
                System.IO.Directory.Delete(txtCustomBrowse.Text & "\" & "ExtractFile_" & txtPassword.Text, True)
            End If

            Using zip As ZipFile = ZipFile.Read(txtFIleName.Text)

                ' The password is set before any entry is extracted, so every entry is decrypted
                ' with it.
                zip.Password = txtPassword.Text()
                For Each entry As ZipEntry In zip

                    ExtractEntry(entry, txtCustomBrowse.Text & "\" & "ExtractFile_" & txtPassword.Text)

                    strTargetRootPath = txtCustomBrowse.Text & "\" & "ExtractFile_" & txtPassword.Text

                Next

                ' Only top-level files are listed. An archive with none makes
                ' arrExtractedFiles(0) throw.
                arrExtractedFiles = Directory.GetFiles(txtCustomBrowse.Text & "\" & "ExtractFile_" & txtPassword.Text)

                'Check financial year and TAN  is Matching or not

                If Not CheckFyAndTANIsMatch() Then
                    If blnHideMessage Then
                        CreateErrorFile("Financial year or TAN is not match")
                        End
                    Else
                        MessageBox.Show("Financial Year/TAN  not matching", "TRACES Form 16 / 16A", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If

                ' Read the csv for data Reading our CSV for the desired data

                Try
                    getData()
                Catch ex As Exception
                    If blnHideMessage Then
                        CreateErrorFile(ex.Message)
                        End
                    Else
                        MessageBox.Show(ex.Message, "TRACES Form 16 / 16A", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End Try

                For Each entry As ZipEntry In zip

                    ' ltrFY.Text equals cmdArgFY here because the match check passed for a numeric
                    ' field 15. This second extraction therefore fills the same folder that
                    ' strTargetRootPath names below.
                    ExtractEntry(entry, txtCustomBrowse.Text & "\" & cmdArgTAN & "_" + ltrFY.Text + "_" + "PartA")
                Next


            End Using
            strTargetRootPath = txtCustomBrowse.Text + "\" + cmdArgTAN + "_" + cmdArgFY + "_" + "PartA"
            ' In interactive mode this only warns and the run continues.
            If Not System.IO.Directory.Exists(txtCustomBrowse.Text) Then
                If blnHideMessage Then
                    CreateErrorFile("Invalid target path.")
                    End
                End If

                MessageBox.Show("Invalid target path.", "TRACES Form 16 / 16A", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            Dim thePDFFiles() As String

            ' The folder exists because the second extraction created it, so GetFiles does not
            ' fail on a missing path.
            thePDFFiles = IO.Directory.GetFiles(strTargetRootPath, "*.pdf")
            If thePDFFiles.Length > 0 Then
                ' In silent mode the certificates are regenerated without asking.
                If blnHideMessage OrElse MessageBox.Show("Directory already contains certificates.Do you want to delete and regenerate certificates?", "TRACES Form 16 / 16A", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    Dim objPath As System.IO.DirectoryInfo = New IO.DirectoryInfo(txtCustomBrowse.Text)
                    Dim subDirs() As System.IO.DirectoryInfo = objPath.GetDirectories
                    Dim i As Integer = 0

                    For i = 0 To subDirs.Length - 1
                        ' Only the current TAN_FY_PartA is deleted; other results stay.
                        If subDirs(i).Name = cmdArgTAN + "_" + cmdArgFY + "_" + "PartA" Then
                            subDirs(i).Delete(True)
                        End If
                    Next

                    ' Deleting the folder also removed the second extraction's copy of the files.
                    ' arrExtractedFiles still points to the scratch folder, so reading it below
                    ' still works.
                    System.IO.Directory.CreateDirectory(strTargetRootPath)

                    lblWait.Visible = True
                    Timer1.Enabled = True
                    btnExp16A.Enabled = False
                    ' Java is started by name, so it must be found through the search path.
                    ' Quoting each argument keeps spaces in paths and passwords intact.
                    Dim cmdStartInfo As ProcessStartInfo = New ProcessStartInfo("java")
                    cmdStartInfo.WindowStyle = ProcessWindowStyle.Hidden

                    cmdStartInfo.Arguments = "-jar " & QuoteArgument(IO.Path.Combine(Application.StartupPath, "TRACES-PDF-CONVERTERV1.3L.jar")) & " " & QuoteArgument(txtFIleName.Text) & " " & QuoteArgument(txtPassword.Text) & " " & QuoteArgument(strTargetRootPath)


                    ' This blocks the UI thread until the converter exits. A failed converter ends
                    ' the run as an error.
                    Dim converter As Process = Process.Start(cmdStartInfo)
                    converter.WaitForExit()
                    lblWait.Visible = False
                    ' A nonzero exit is thrown to the outer handler, which reports it like any
                    ' other error.
                    If converter.ExitCode <> 0 Then Throw New Exception("PDF converter failed with exit code " & converter.ExitCode)
                    If Not blnHideMessage Then
                        MessageBox.Show("PDF file is successfully Created.  Path:-" & strTargetRootPath, "TRACES Form 16 / 16A", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    btnExp16A.Enabled = True
                    thePDFFiles = IO.Directory.GetFiles(strTargetRootPath, "*.pdf")
                Else
                    ' Reached only when the user answers No, because silent mode always takes the
                    ' Yes branch. Even interactively, the run ends with txtFail.txt written.
                    CreateErrorFile("Directory already contains certificates.")
                    End
                End If
            Else
                lblWait.Visible = True

                btnExp16A.Enabled = False
                Dim cmdStartInfo As ProcessStartInfo = New ProcessStartInfo("java")
                cmdStartInfo.WindowStyle = ProcessWindowStyle.Hidden

                cmdStartInfo.Arguments = "-jar " & QuoteArgument(IO.Path.Combine(Application.StartupPath, "TRACES-PDF-CONVERTERV1.3L.jar")) & " " & QuoteArgument(txtFIleName.Text) & " " & QuoteArgument(txtPassword.Text) & " " & QuoteArgument(strTargetRootPath)


                Dim converter As Process = Process.Start(cmdStartInfo)
                converter.WaitForExit()
                lblWait.Visible = False
                If converter.ExitCode <> 0 Then Throw New Exception("PDF converter failed with exit code " & converter.ExitCode)
                If Not blnHideMessage Then
                    MessageBox.Show("PDF file is successfully Created.  Path:-" & strTargetRootPath, "TRACES Form 16 / 16A", MessageBoxButtons.OK, MessageBoxIcon.Information)

                End If
                thePDFFiles = IO.Directory.GetFiles(strTargetRootPath, "*.pdf")
            End If


            ' The same header file is read again, this time for its SP records.
            strFilePath = Me.arrExtractedFiles(0)

            Dim objFile As New FileStream(strFilePath, FileMode.Open, IO.FileAccess.Read)
            Dim objReader As New StreamReader(objFile)

            Dim arrString() As String
            ' A second run on this table without the resets in btnZipBrowse throws here. The catch
            ' below recognises that message.
            Me.dtCD.Columns.Add("PartyName")
            Me.dtCD.Columns.Add("PAN")

            Dim keyValue As String = ""
            Dim recordType As String = ""
            While Not objReader.EndOfStream
                strLine = objReader.ReadLine()
                arrString = strLine.Split("^")

                If arrString.Length > 0 Then
                    recordType = arrString(0)
                End If
                If recordType = "SP" Then
                    ' keyValue skips an SP line whose field 1 equals the previous SP line's. Only
                    ' back-to-back repeats are dropped, and a later repeat is listed again.
                    If keyValue <> arrString(1) Then
                        keyValue = arrString(1)
                        ' Passing 2 gives two identical passes in FillData. The row gets PAN from
                        ' field 1 and PartyName from field 2.
                        FillData(Me.dtCD, arrString, 2)

                    End If
                End If
                Array.Resize(arrString, 0)


            End While


            Me.DataGridView1.DataSource = Me.dtCD


            ' Added after binding, the link column sits after PartyName and PAN. The click handler
            ' relies on PAN being column 1.
            Me.DataGridView1.Columns.Add(Me.lnk)

            Me.lnk.HeaderText = "Source"
            Me.lnk.Name = "16A PDF"
            Me.lnk.Text = "16A PDF"
            Me.lnk.UseColumnTextForLinkValue = True


            objFile.Close()
            objReader.Dispose()

            objFile.Dispose()
            If IO.File.Exists(strTargetRootPath & "/txtSuccess.txt") Then
                IO.File.Delete(strTargetRootPath & "/txtSuccess.txt")
            End If
            If IO.File.Exists(strTargetRootPath & "/txtFail.txt") Then
                IO.File.Delete(strTargetRootPath & "/txtFail.txt")
            End If


            ' An empty txtSuccess.txt signals success to the caller, and End then stops the whole
            ' process.
            IO.File.Create(strTargetRootPath & "/txtSuccess.txt").Close()
            End

        Catch ex As UnauthorizedAccessException
            If blnHideMessage Then
                CreateErrorFile(ex.Message)

            Else
                MessageBox.Show("Access Denied", "TRACES Form 16 / 16A", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End If

            End
        Catch ex As Exception
            ' For the duplicate-column error the file and password boxes are kept, so only the
            ' output folder is cleared below.
            If ex.Message = "A column named 'PartyName' already belongs to this DataTable." Then
            Else
                blnCancelEvent = True
                txtFIleName.Text = ""
                txtPassword.Text = ""
            End If

            If blnHideMessage Then
                CreateErrorFile(ex.Message)
                End
            Else
                ' Raising the flag before clearing txtCustomBrowse stops that change from starting
                ' a new run. The flag stays raised until btnZipBrowse lowers it.
                blnCancelEvent = True
                txtCustomBrowse.Text = ""
                MessageBox.Show(ex.Message, "TRACES Form 16 / 16A", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Extracts a zip entry into the given folder, refusing entries whose names resolve outside that folder.
    ''' </summary>
    Private Sub ExtractEntry(ByVal entry As ZipEntry, ByVal baseDirectory As String)
        ' The trailing separator prevents a sibling folder from passing the prefix test. For base
        ' C:\out, the path C:\outside\a does not start with C:\out\.
        Dim fullBase As String = IO.Path.GetFullPath(baseDirectory).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        Dim target As String = IO.Path.GetFullPath(IO.Path.Combine(fullBase, entry.FileName.Replace("/"c, IO.Path.DirectorySeparatorChar)))
        ' Example: entry "../x.txt" under C:\out resolves to C:\x.txt, which fails the prefix test
        ' and throws before anything is written.
        If Not target.StartsWith(fullBase, StringComparison.OrdinalIgnoreCase) Then
            Throw New IOException("Archive entry is outside the target folder: " & entry.FileName)
        End If
        entry.Extract(baseDirectory, ExtractExistingFileAction.OverwriteSilently)
    End Sub

    ''' <summary>
    ''' Wraps a value in double quotes for a process command line, escaping embedded quotes and backslashes.
    ''' </summary>
    Private Function QuoteArgument(ByVal value As String) As String
        ' A null value becomes an empty quoted argument.
        If value Is Nothing Then value = ""
        Dim sb As New System.Text.StringBuilder()
        Dim backslashes As Integer = 0
        sb.Append(ControlChars.Quote)
        For Each ch As Char In value
            If ch = "\"c Then
                backslashes += 1
            Else
                ' Backslashes before a quote are doubled and one more escapes the quote. Input
                ' a\"b gives a, three backslashes, the quote, then b.
                If ch = ControlChars.Quote Then sb.Append("\"c, backslashes + 1)
                backslashes = 0
            End If
            sb.Append(ch)
        Next
        ' Trailing backslashes are doubled so the closing quote stays unescaped. C:\dir\ becomes
        ' "C:\dir\\".
        sb.Append("\"c, backslashes)
        sb.Append(ControlChars.Quote)
        Return sb.ToString()
    End Function

    Private Sub btnExp16A_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExp16A.Click
        ' The button stays disabled unless MyExtract reaches a path that re-enables it.
        btnExp16A.Enabled = False
        MyExtract()
    End Sub
    Function RQ(ByVal StrVal As String) As String
        ' getData applies this before splitting the header. An apostrophe becomes two, and the
        ' field count is unchanged.
        Return Replace(StrVal, "'", "''") ' Replace Single Quote with 2 Single quote for inserting Single Quote in SQL
    End Function
    Sub FillData(ByRef dtTemp As DataTable, ByRef value() As String, ByVal ColCount As Integer)
        Try
            dr = dtTemp.NewRow()
            Dim count As Integer
            For count = 0 To ColCount - 1
                ' Writing the same two cells on each pass means ColCount only sets how many times
                ' they are rewritten.
                If dtTemp.TableName = "ChallanDetails" Then
                    dr("PAN") = value(1)
                    dr("PartyName") = value(2)
                End If

            Next
            dtTemp.Rows.Add(dr)
        Catch ex As Exception
            ' Errors here always go to a message box, even when blnHideMessage is set.
            MessageBox.Show(ex.Message, "TRACES Form 16 / 16A", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub DataGridView1_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick
        Try
            ' Column 1 is PAN because the bound columns are PartyName then PAN. A header click has
            ' RowIndex -1, which throws and is shown as a message.
            Dim strPan As String = DataGridView1.Item(1, e.RowIndex).Value
            ' The PDF name is PAN, quarter and short financial year joined by underscores, inside
            ' the output folder.
            Process.Start(strTargetRootPath & "\" & strPan & "_" & ltrQuarter.Text & "_" & lblFinYear.Text & ".pdf")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "TRACES Form 16 / 16A", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    Sub getData()
        Try
            Dim objFile As New StreamReader(Me.arrExtractedFiles(0))
            Dim strLine As String
            strLine = objFile.ReadLine()
            Dim arrDtl() As String
            ' The header is the first line, split on "^".
            arrDtl = Split(RQ(strLine), "^")

            ' The header must split into exactly 33 fields. Otherwise the method throws, and the
            ' caller shows the message or writes it to txtFail.txt.
            If arrDtl.Length <> 33 Then
                objFile.Close()
                objFile.Dispose()
                txtFIleName.Text = ""
                Throw New Exception("Selected file is invalid")

            End If
            ' Characters 5-6 of fields 26 and 27 are read as start and end months. With 07 and 09
            ' the quarter is Q2. Any other pair leaves ltrQuarter unchanged.
            If Mid(arrDtl(26), 5, 2) = "04" And Mid(arrDtl(27), 5, 2) = "06" Then
                ltrQuarter.Text = "Q1"

            ElseIf Mid(arrDtl(26), 5, 2) = "07" And Mid(arrDtl(27), 5, 2) = "09" Then
                ltrQuarter.Text = "Q2"

            ElseIf Mid(arrDtl(26), 5, 2) = "10" And Mid(arrDtl(27), 5, 2) = "12" Then
                ltrQuarter.Text = "Q3"

            ElseIf Mid(arrDtl(26), 5, 2) = "01" And Mid(arrDtl(27), 5, 2) = "03" Then
                ltrQuarter.Text = "Q4"
            End If
            ' With field 15 holding N, ltrFY becomes "(N-1)-N", the same form CheckFyAndTANIsMatch
            ' expects in cmdArgFY.
            ltrFY.Text = Val(arrDtl(15) - 1) & "-" & arrDtl(15)
            ' Mid from position 3 keeps the last two digits of N+1 for a four-digit N. The label
            ' is then N followed by those two digits.
            lblFinYear.Text = Val(arrDtl(15)) & "-" & Mid(Val(arrDtl(15) + 1), 3)
            objFile.Close()
            objFile.Dispose()
        Catch ex As Exception
            ' On any failure the derived labels and the file box are cleared before the error is
            ' rethrown to MyExtract.
            ltrFY.Text = ""
            txtFIleName.Text = ""
            ltrQuarter.Text = ""
            Throw ex

        End Try

    End Sub
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click

        Dim FolderBrowser As New FolderBrowserDialog
        FolderBrowser.ShowDialog()
        ' Changing the folder box starts a run through TextChanged unless blnCancelEvent is set.
        txtCustomBrowse.Text = FolderBrowser.SelectedPath
    End Sub

    Private Sub WizardTraces16_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim StartupArr() As String
        StartupArr = Command.Split("~")
        blnCancelEvent = False
        ' Fewer or more than six fields leaves TAN, FY and silent mode unset, and no run starts.
        If StartupArr.Length = 6 Then
            cmdArgTAN = StartupArr(3)
            cmdArgFY = StartupArr(4)
            cmdArgProductName = StartupArr(5)
            If cmdArgProductName.ToLower = "etdswizard" Or cmdArgProductName.ToLower = "saltds" Then
                blnHideMessage = True
            End If
            ' File and password are filled before the output folder because the TextChanged raised
            ' by that assignment runs MyExtract at once.
            txtFIleName.Text = StartupArr(0)
            txtPassword.Text = StartupArr(1)
            txtCustomBrowse.Text = StartupArr(2)
        Else
            MessageBox.Show("Please send six arugments", "TRACES Form 16 / 16A", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Me.Hide()

        If rdCustom.Checked Then
            btnBrowse.Enabled = True
        Else
            btnBrowse.Enabled = False
        End If

        ' Default path = folder where the executable resides
        lblDefaultPath.Text = Application.StartupPath
    End Sub
    Private Sub rdCustom_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdCustom.CheckedChanged
        If rdCustom.Checked Then
            ' Picking Custom only enables browsing, and the run starts once a folder is chosen.
            btnBrowse.Enabled = True
            lblDefaultPath.Visible = False
        End If
    End Sub

    Private Sub rdDefault_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdDefault.CheckedChanged
        If rdDefault.Checked Then
            btnBrowse.Enabled = False
            ' Default path = folder where the executable resides. Setting the folder box raises
            ' TextChanged. That calls MyExtract while blnCancelEvent is False.
            txtCustomBrowse.Text = Application.StartupPath
            lblDefaultPath.Visible = True
        End If
    End Sub


    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged

    End Sub

    Private Sub txtCustomBrowse_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCustomBrowse.TextChanged


        ' Every edit of the folder box, typed or assigned, starts a full extraction while the flag
        ' is False.
        If blnCancelEvent = False Then
            MyExtract()
        End If
    End Sub

    Private Sub lblDefaultPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDefaultPath.Click

    End Sub

    ''' <summary>
    ''' Used to check main file FY and TAN Passed FY and TAN are match or not
    ''' </summary>
    Private Function CheckFyAndTANIsMatch() As Boolean

        Dim strHeaderArr() As String
        Try

            ' Only the first line of the result is used as the header.
            Dim rowLines() As String = (System.IO.File.ReadAllText(arrExtractedFiles(0))).Split(Environment.NewLine)

            Dim strHeader = rowLines(0)
            strHeaderArr = strHeader.Split("^")

            'Check FY is match or not
            inputFileFY = strHeaderArr(15)
            inputFileTAN = strHeaderArr(14)
            ' Field 14 must equal the TAN and field 15 gives the FY. With N in field 15, cmdArgFY
            ' must be "(N-1)-N". A non-numeric field 15 throws from Convert.ToInt32 and reaches
            ' MyExtract's handler.
            Return cmdArgFY = (Convert.ToInt32(strHeaderArr(15)) - 1).ToString & "-" & strHeaderArr(15) And cmdArgTAN = strHeaderArr(14)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Used to create error txt file
    ''' </summary>
    Private Function CreateErrorFile(ByVal strErrorMessage As String) As Boolean
        Try
            ' This is the same TAN_FY_PartA folder MyExtract writes to, created here if a run
            ' failed before extraction.
            Dim strTargetPath As String = txtCustomBrowse.Text + "\" + cmdArgTAN + "_" + cmdArgFY + "_" + "PartA"

            If Not IO.Directory.Exists(strTargetPath) Then
                IO.Directory.CreateDirectory(strTargetPath)
            End If


            ' Both markers are removed first, so exactly one result file remains, holding the
            ' message.
            If IO.File.Exists(strTargetPath & "/txtSuccess.txt") Then
                IO.File.Delete(strTargetPath & "/txtSuccess.txt")
            End If
            If IO.File.Exists(strTargetPath & "/txtFail.txt") Then
                IO.File.Delete(strTargetPath & "/txtFail.txt")
            End If
            Dim fsPath As System.IO.FileStream = IO.File.Create(strTargetPath & "/txtFail.txt")

            Dim objStreamWriter As New System.IO.StreamWriter(fsPath)
            objStreamWriter.Write(strErrorMessage)
            objStreamWriter.Close()
            fsPath.Close()

        Catch ex As UnauthorizedAccessException
            ' If the fail file cannot be written, the process ends after the dialog.
            MessageBox.Show("Access Denied", "TRACES Form 16 / 16A", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End
        Catch ex As Exception
            MessageBox.Show(ex.Message, "TRACES Form 16 / 16A", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Returns True on every path that does not end the process, so callers cannot use the
        ' result to detect failure.
        Return True
    End Function

    Private Sub GroupBox2_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox2.Enter

    End Sub

End Class

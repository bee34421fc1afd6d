' Windows Forms window that lists WAV, MP3 and WMA files in a grid, gives each a short output name
' that no other row uses, and converts them one at a time into .wav files in a chosen folder at 24
' or 48 kHz. A Start click reads the first row into shared fields and starts a worker thread
' running FileConversion. The worker posts its result back to the form thread as
' evConversionThreadComplete, whose handler logs errors, adds to the progress total and either
' starts the next row's thread or reports the outcome. A timer polls the shared flags to switch
' controls on and off, so the handlers only set flags. A cancel is acted on only after the current
' file finishes.
Imports System.ComponentModel
Imports AudioConvUtils
Imports System.Text.RegularExpressions
Imports System.Threading

Public Class mainForm

    ''' <summary>
    ''' Carries one file's conversion result. FileConversion raises it through BeginInvoke, so the
    ''' handler runs on the form's thread.
    ''' </summary>
    Private Event evConversionThreadComplete(ByVal convResult As AudioConvUtils.APP_RESULT)
    ''' <summary>
    ''' A new Thread is created for each file, so this holds only the worker for the current row.
    ''' </summary>
    Dim HebraConver As Thread

    Const APPLICATION_VERSION As String = "v01.02"

    Dim ofd As OpenFileDialog = Nothing
    Dim sfd As SaveFileDialog = Nothing
    Dim fbd As FolderBrowserDialog = Nothing
    ''' <summary>
    ''' Starting folder for the open dialog, updated to the folder of the last selection.
    ''' </summary>
    Dim lastUserPath As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)

    ' RESULTADO
    Dim r As AudioConvUtils.APP_RESULT

    ''' <summary>
    ''' Running count of rows, checked against MAX_FILES_TO_CONVERT when files are added by dialog
    ''' or drop.
    ''' </summary>
    Dim g_cntFiles As Integer
    Dim g_inFile As String = String.Empty
    Dim g_flengthkb As Integer
    Dim g_outputGridName As String = String.Empty
    ''' <summary>
    ''' KB of files already handled in the current run; the timer copies it into the progress bar.
    ''' </summary>
    Dim g_progBar As Integer = 0
    Dim g_tamKB As Integer = 0
    Dim g_CurrConvRow As Integer = 0
    Dim g_TotalConvRow As Integer = 0
    ''' <summary>
    ''' Set by a second Start click during a run and read by the completion handler between files.
    ''' </summary>
    Dim g_cancelRequest As Boolean = False
    Dim g_processFinished As Boolean = False
    Dim g_errorList As ArrayList = New ArrayList()

    Private Sub mainForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Me.Text = Me.Text & " " & APPLICATION_VERSION
        rbModes.SelectedIndex = 0
        txtBrowse.Text = IO.Directory.GetCurrentDirectory & "\converted_audio"
        btnSelectFiles.Focus()
    End Sub

    Private Sub btnSelectFiles_Click(sender As Object, e As EventArgs) Handles btnSelectFiles.Click
        If ofd Is Nothing Then
            ofd = New OpenFileDialog
        End If
        ofd.Title = "Select File(s)"
        ofd.Filter = "Supported audio files (*.wav *.mp3 *.wma)|*.wav;*.mp3;*.wma"
        ofd.InitialDirectory = lastUserPath
        ofd.Multiselect = True
        ofd.RestoreDirectory = True
        If ofd.ShowDialog = DialogResult.OK Then
            g_inFile = ofd.FileName
            lastUserPath = IO.Path.GetDirectoryName(g_inFile)
            g_cntFiles = dgMessages.Rows.Count
            ' The loop variable is the form field g_inFile, so after the loop it holds the last
            ' file taken.
            For Each g_inFile In ofd.FileNames
                g_cntFiles += 1
                ' The count starts from the rows in the list. When it reaches 100, the rest of the
                ' selection is skipped.
                If g_cntFiles > MAX_FILES_TO_CONVERT Then
                    Exit For
                End If
                ' FileLen gives bytes; storing the quotient in an Integer rounds to even, e.g.
                ' 1536 bytes gives 1.5 and then 2, while 2560 bytes gives 2.5 and then 2.
                g_flengthkb = FileLen(g_inFile) / 1024
                g_outputGridName = GetOutputName(g_inFile)
                ' Row values are the full path, file name, size in KB, extension and the generated
                ' output name.
                dgMessages.Rows.Add(New String() {g_inFile, IO.Path.GetFileName(g_inFile), g_flengthkb, IO.Path.GetExtension(g_inFile), g_outputGridName})
            Next
            If (ofd.FileNames IsNot String.Empty) Then
                btnStartConversion.Focus()
            End If
        End If
    End Sub

    Private Sub btnClearElement_Click(sender As Object, e As EventArgs) Handles btnClearElement.Click
        Try
            ' Each pass removes the first selected row, so the selection shrinks until the count
            ' is used up; any exception is swallowed and the selection is cleared afterwards.
            Dim numRows As Integer = dgMessages.Rows.GetRowCount(DataGridViewElementStates.Selected)
            If numRows = 0 Then
                MsgBox("Choose at least a file from the table!")
            End If
            For i = numRows - 1 To 0 Step -1
                dgMessages.Rows.Remove(dgMessages.SelectedRows(0))
            Next
        Catch ex As Exception
        End Try
        dgMessages.ClearSelection()
    End Sub

    Private Sub btnClearList_Click(sender As Object, e As EventArgs) Handles btnClearList.Click
        dgMessages.Rows.Clear()
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        If fbd Is Nothing Then
            fbd = New FolderBrowserDialog
        End If
        fbd.Description = "Choose a destination folder: "
        fbd.SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        If (fbd.ShowDialog = DialogResult.OK) Then
            txtBrowse.Text = fbd.SelectedPath
        End If
    End Sub

    Private g_processConver As Boolean = False

    ''' <summary>
    ''' CellEndEdit cleans a hand-edited output name the same way generated names are made, then
    ''' makes it unique against the other rows.
    ''' </summary>
    Private Sub dgMessages_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgMessages.CellEndEdit

        ' The static flag keeps the handler from running again while it rewrites the cell.
        Static waitForUpdate As Boolean = False

        If waitForUpdate = True Then Exit Sub

        waitForUpdate = True

        Try
            If (e.ColumnIndex = Me.colDest.Index) Then
                Dim outputGridName As String
                ' The row's own index is passed as skipRow so its current name is not counted as a
                ' clash. For example, typing "my song.v2" gives "my song", then "mysong".
                outputGridName = GetOutputName(Convert.ToString(dgMessages.Rows(e.RowIndex).Cells(e.ColumnIndex).Value), e.RowIndex)
                ' A name that cleans to nothing falls back to the one the input file gives.
                If outputGridName = "" Then outputGridName = GetOutputName(dgMessages.Rows(e.RowIndex).Cells(colInFilePath.Index).Value, e.RowIndex)
                dgMessages.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = outputGridName
            End If
        Catch ex As Exception
        End Try

        waitForUpdate = False

    End Sub

    Private g_outputName As String = ""
    Private g_desc As String = ""
    Private g_sampleRate As AUDIO_SAMPLE_RATES
    Private g_thread_res As AudioConvUtils.APP_RESULT

    ''' <summary>
    ''' When a run is active, a click only requests cancellation; the running thread is not stopped,
    ''' and the handler ends the run after the current file.
    ''' </summary>
    Private Sub btnStartConversion_Click(sender As Object, e As EventArgs) Handles btnStartConversion.Click

        Dim errInvalidDir As Boolean = False

        g_TotalConvRow = 0

        If g_processConver Then
            g_cancelRequest = True
            Exit Sub
        End If

        Try
            ' CreateDirectory builds any missing folders; a path it cannot create raises an
            ' exception and marks the directory invalid.
            IO.Directory.CreateDirectory(txtBrowse.Text)
            If Not IO.Directory.Exists(txtBrowse.Text) Then
                errInvalidDir = True
            End If
        Catch ex As Exception
            errInvalidDir = True
        End Try

        If errInvalidDir Then
            MessageBox.Show("Invalid output directory!", "MELDAREL Audio Converter Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Mode 0 selects 24 kHz and mode 1 selects 48 kHz; any other index aborts before any state
        ' changes.
        If rbModes.SelectedIndex = 0 Then
            g_sampleRate = AUDIO_SAMPLE_RATES._24KHz
        ElseIf rbModes.SelectedIndex = 1 Then
            g_sampleRate = AUDIO_SAMPLE_RATES._48KHz
        Else
            MessageBox.Show("Invalid conversion format!", "MELDAREL Audio Converter Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        g_processConver = True
        g_cancelRequest = False
        g_processFinished = False

        g_TotalConvRow = 0
        g_tamKB = 0
        g_progBar = 0

        ' The grid is disabled by the timer during a run, so this count and the KB total stay
        ' valid until the run ends.
        g_TotalConvRow = dgMessages.Rows.Count

        g_errorList.Clear()

        'Calculate total of kilobytes to be converted
        For Each row As DataGridViewRow In dgMessages.Rows
            ' Sizes were added to the grid as text, so each is converted implicitly to an integer
            ' as it is summed.
            g_tamKB += row.Cells.Item(colSize.Index).Value
        Next

        ' Configure progress bar:
        progBar.Minimum = 0
        ' The bar's maximum is the total KB, and the handler adds each file's KB to g_progBar, so
        ' the bar reaches its maximum once the last file is handled.
        progBar.Maximum = g_tamKB
        progBar.Value = 0
        progBar.Visible = True
        labelProgress.Visible = True

        ' Process the first row:
        g_CurrConvRow = 0
        ' Row 0 is read without a count check; the timer enables this button only while the grid
        ' has rows.
        g_inputPath = dgMessages.Rows(g_CurrConvRow).Cells(colInFilePath.Index).Value
        g_outputName = dgMessages.Rows(g_CurrConvRow).Cells(colDest.Index).Value + ".wav"
        g_outputPath = txtBrowse.Text & "\" & g_outputName
        ' Reset for the run; FileConversion switches it to GENERICERROR on any failure, and it
        ' stays that way until the next run.
        g_thread_res = APP_RESULT.OK
        HebraConver = New Thread(AddressOf FileConversion)
        HebraConver.Start()

    End Sub

    ' Returns the input filename ##########################################
    Private Function GetInputName(filepath As String, Optional skipRow As Integer = -1) As String

        Dim outputCalculatedName As String = String.Empty
        Dim outputGridName As String = String.Empty
        Dim baseFileName As String = String.Empty
        Dim fileName As String = String.Empty

        If filepath Is Nothing Then
            Return String.Empty
        End If

        If filepath.Length() < 1 Then
            Return String.Empty
        End If

        fileName = IO.Path.GetFileNameWithoutExtension(filepath)
        fileName = Regex.Replace(fileName, "[\.\-\,\ ]", "")
        fileName = Mid(fileName, 1, 8)

        Return fileName

    End Function

    ' Get output name for destination #####################################
    Private Function GetOutputName(filepath As String, Optional skipRow As Integer = -1) As String

        Dim finished As Boolean = False

        Dim outputGridName As String = String.Empty
        Dim baseFileName As String = String.Empty
        Dim fileName As String = String.Empty
        Dim counter As Integer = 0
        Dim j As Integer

        If filepath Is Nothing Then
            Return String.Empty
        End If

        If filepath.Length() < 1 Then
            Return String.Empty
        End If

        fileName = IO.Path.GetFileNameWithoutExtension(filepath)
        fileName = Regex.Replace(fileName, "[\.\-\,\ ]", "")
        fileName = Mid(fileName, 1, 8)
        baseFileName = fileName

        For j = 0 To dgMessages.Rows.Count - 1

            If Not (skipRow >= 0 And skipRow = j) Then

                ' After a clash, Next has already moved j past 0, so this resets j so that row 0
                ' is checked again in the pass for the new candidate.
                If finished Then
                    j = 0
                End If
                finished = False

                outputGridName = dgMessages.Rows(j).Cells(colDest.Index).Value.ToString()

                If String.Compare(fileName, outputGridName, True) = 0 Then
                    counter = counter + 1
                    fileName = Mid(baseFileName, 1, 6) + counter.ToString("00")
                    finished = True
                    j = 0
                End If
            End If

        Next

        Return fileName

    End Function

    Private g_inputPath As String
    Private g_outputPath As String

    ''' <summary>
    ''' Runs on the worker thread, using the path, name and sample-rate fields the form thread set
    ''' before starting it.
    ''' </summary>
    Private Sub FileConversion()

        Dim thread_result As APP_RESULT
        thread_result = foConvertAudioFile(g_inputPath, g_outputPath, g_outputName, g_desc, g_sampleRate)

        If (thread_result <> APP_RESULT.OK) Then
            g_thread_res = APP_RESULT.GENERICERROR
        End If

        ' The handler works on the form's controls, so it runs on the form's thread.
        Me.BeginInvoke(Sub() RaiseEvent evConversionThreadComplete(thread_result))

    End Sub

    ''' <summary>
    ''' Runs on the form thread after each file and decides whether to start the next row's thread
    ''' or end the run.
    ''' </summary>
    Private Sub EventConversionCompleteHandler(ByVal r As AudioConvUtils.APP_RESULT) Handles Me.evConversionThreadComplete

        ' Failures are listed only when no cancel was requested; each entry names the input path
        ' and a reason taken from the result code.
        If (r <> APP_RESULT.OK) And Not g_cancelRequest Then
            Select Case r
                Case APP_RESULT.ERROR_INVALID_AUDIO_FORMAT
                    g_errorList.Add("File " & g_inputPath & " (invalid format)")
                Case APP_RESULT.ERROR_ITEM_DOESNT_EXIST
                    g_errorList.Add("File " & g_inputPath & " (does not exist)")
                Case APP_RESULT.ERROR_WRITE
                    g_errorList.Add("File " & g_inputPath & " (write error)")
                Case Else
                    g_errorList.Add("File " & g_inputPath & " (error)")
            End Select
        End If

        ' On cancel, neither the progress nor the row index moves, so the branch below goes
        ' straight to the cancellation message.
        If Not g_cancelRequest Then
            g_progBar += dgMessages.Rows(g_CurrConvRow).Cells(colSize.Index).Value
            g_CurrConvRow += 1
        End If

        ' The grid is disabled during a run, so the row indexes read here match the rows counted
        ' at start.
        If g_CurrConvRow < g_TotalConvRow And Not g_cancelRequest Then

            ' Procesamos el siguiente fichero
            g_inputPath = dgMessages.Rows(g_CurrConvRow).Cells(colInFilePath.Index).Value
            g_outputName = dgMessages.Rows(g_CurrConvRow).Cells(colDest.Index).Value + ".wav"
            g_outputPath = txtBrowse.Text & "\" & g_outputName

            HebraConver = New Thread(AddressOf FileConversion)
            HebraConver.Start()

        Else
            ' Finalización

            g_processFinished = True

            ' Para que el procesamiento pueda terminar completamente:
            Thread.Sleep(500)

            If g_cancelRequest Then
                MessageBox.Show("Conversion cancelled", "MELDAREL Audio Converter Alert", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                ' g_thread_res rather than this call's result decides the final message, so a
                ' failure on any earlier file shows the error list.
                If g_thread_res <> APP_RESULT.OK Then
                    Dim errorString As String = String.Join(vbCrLf, g_errorList.ToArray())
                    MessageBox.Show("The following files were not converted:" + vbCrLf + vbCrLf + errorString, "MELDAREL Audio Converter Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show("Conversion completed successfully", "MELDAREL Audio Converter Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

            ' Clearing the flag lets the next timer tick restore "Convert" and re-enable the
            ' controls.
            g_processConver = False
            g_cancelRequest = False
        End If

    End Sub

    ''' <summary>
    ''' Every control's state is recomputed from the flags on each tick. After a cancel request, the
    ''' Start button stays disabled until the run ends, so only one cancel can be made.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        If g_processConver Then
            btnStartConversion.Text = "Cancel"
            btnStartConversion.Enabled = (Not g_cancelRequest) And (Not g_processFinished)
        Else
            btnStartConversion.Text = "Convert"
            btnStartConversion.Enabled = dgMessages.Rows.Count > 0 And txtBrowse.Text.Length > 0
        End If

        progBar.Visible = g_processConver And (Not g_cancelRequest)
        labelProgress.Visible = progBar.Visible
        btnClearList.Enabled = (Not g_processConver) And dgMessages.Rows.Count > 0
        btnClearElement.Enabled = (Not g_processConver) And dgMessages.Rows.Count > 0
        btnSelectFiles.Enabled = (Not g_processConver)
        rbModes.Enabled = (Not g_processConver)
        txtBrowse.Enabled = (Not g_processConver)
        btnBrowse.Enabled = (Not g_processConver)
        dgMessages.Enabled = (Not g_processConver)
        ' g_progBar sums the same sizes that set the maximum, and Start sets both to zero before a
        ' run.
        progBar.Value = g_progBar

    End Sub

    Private Sub dgMessages_DragEnter(sender As Object, e As DragEventArgs) Handles dgMessages.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.All
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Accepts only .wav, .mp3 and .wma extensions, compared case-insensitively. Each rejected file
    ''' gets its own warning and does not count toward MAX_FILES_TO_CONVERT.
    ''' </summary>
    Private Sub dgMessages_DragDrop(sender As Object, e As DragEventArgs) Handles dgMessages.DragDrop

        ' FileDrop data is an array of dropped file paths.
        Dim files() As String = e.Data.GetData("FileDrop", False)
        Dim ext As String = String.Empty
        Dim readOk As Boolean = False

        g_cntFiles = dgMessages.Rows.Count
        For Each g_inFile In files

            ext = IO.Path.GetExtension(g_inFile)

            If (ext.ToLower <> ".wav") And (ext.ToLower <> ".mp3") And (ext.ToLower <> ".wma") Then
                readOk = False
            Else
                readOk = True
            End If

            If readOk Then
                g_cntFiles += 1
                If g_cntFiles > MAX_FILES_TO_CONVERT Then
                    Exit For
                End If
                g_flengthkb = FileLen(g_inFile) / 1024
                g_outputGridName = GetOutputName(g_inFile)
                dgMessages.Rows.Add(New String() {g_inFile, IO.Path.GetFileName(g_inFile), g_flengthkb, IO.Path.GetExtension(g_inFile), g_outputGridName})
            Else
                MessageBox.Show("The file " + g_inFile + " can not be added to the list because it does not have a compatible format.", "MELDAREL Audio Converter Alert", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        Next

    End Sub

    Private Sub helpLink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles helpLink.LinkClicked

        MuestraAyuda()

    End Sub

    Private Sub mainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F1 Then
            MuestraAyuda()
        End If
    End Sub

    ''' <summary>
    ''' Shows the help window modally over this form and disposes it once it closes.
    ''' </summary>
    Private Sub MuestraAyuda()
        Dim hf As New helpForm()
        hf.StartPosition = FormStartPosition.CenterParent
        hf.ShowDialog()
        hf.Dispose()
    End Sub

End Class

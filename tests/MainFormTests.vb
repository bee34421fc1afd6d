Imports System.IO
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' DisableTestParallelization runs the assembly's tests one after another, because each test shows
''' a real form and pumps the message loop. Each test gets a new mainForm, shown in the constructor
''' and disposed with the temporary folder afterwards.
''' </summary>
Public Class MainFormTests
    Implements IDisposable

    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly form As New mainForm()

    Public Sub New()
        Directory.CreateDirectory(dir)
        form.Show()
        ' This handles the queued window messages before any test inspects the form.
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        Directory.Delete(dir, True)
    End Sub

    ' Calls a control's protected On... method, so that the event reaches mainForm's handler as a user's action would.
    Private Shared Sub Raise(target As Control, onMethod As String, args As EventArgs)
        ' GetMethod with NonPublic and Instance also finds protected methods inherited from the
        ' WinForms base classes, such as OnDragDrop or OnClick.
        target.GetType().GetMethod(onMethod, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, New Object() {args})
    End Sub

    Private Sub DropFiles(ParamArray names() As String)
        Dim paths = names.Select(Function(n) Path.Combine(dir, n)).ToArray()
        For Each p In paths.Where(Function(f) Not File.Exists(f))
            ' A missing file gets 3072 zero bytes, which the grid shows as 3 KB. A file that
            ' already exists, like the WAV a test writes first, is kept as it is.
            File.WriteAllBytes(p, New Byte(3071) {})
        Next
        Dim data As New DataObject(DataFormats.FileDrop, paths)
        ' The drop carries a FileDrop array of full paths.
        Raise(form.dgMessages, "OnDragDrop", New DragEventArgs(data, 0, 0, 0, DragDropEffects.All, DragDropEffects.All))
    End Sub

    Private Function OutputNames() As String()
        ' This reads the output-name cell of every row, in grid order.
        Return form.dgMessages.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(form.colDest.Index).Value)).ToArray()
    End Function

    <Fact>
    Public Sub StartShowsVersion24KHzAndDefaultFolder()
        Assert.Equal("MELDAREL Audio Converter v01.02", form.Text)
        Assert.Equal(0, form.rbModes.SelectedIndex)
        Assert.Equal(Directory.GetCurrentDirectory() & "\converted_audio", form.txtBrowse.Text)
    End Sub

    <Fact>
    Public Sub DroppedFilesGetRowsWithCleanUniqueNames()
        DropFiles("My Song-1.mp3", "My.Song 1,.WAV", "Another file.wma")

        Dim row = form.dgMessages.Rows(0)
        Assert.Equal("My Song-1.mp3", row.Cells(form.colInFileName.Index).Value)
        Assert.Equal("3", row.Cells(form.colSize.Index).Value)
        Assert.Equal(".mp3", row.Cells(form.colFormat.Index).Value)
        ' "My Song-1" loses its space and hyphen and becomes MySong1. "My.Song 1," also gives
        ' MySong1, which clashes, so its last two characters become 01: MySong01. "Another file"
        ' gives Anotherfile, which is cut to 8 characters: Anotherf.
        Assert.Equal(New String() {"MySong1", "MySong01", "Anotherf"}, OutputNames())
    End Sub

    <Fact>
    Public Sub EditedNameIsCleanedAndMadeUniqueSkippingItsOwnRow()
        DropFiles("My Song-1.mp3", "My.Song 1,.wav", "Another file.wma")

        ' Setting the value and then raising OnCellEndEdit acts like a user's edit. Row 1 keeps
        ' MySong01 because its own row is skipped in the duplicate check. Row 2's MySong1 clashes
        ' with row 0, and 01 is taken by row 1, so row 2 becomes MySong02.
        form.dgMessages.Rows(1).Cells(form.colDest.Index).Value = "MySong01"
        Raise(form.dgMessages, "OnCellEndEdit", New DataGridViewCellEventArgs(form.colDest.Index, 1))
        form.dgMessages.Rows(2).Cells(form.colDest.Index).Value = "My Song-1"
        Raise(form.dgMessages, "OnCellEndEdit", New DataGridViewCellEventArgs(form.colDest.Index, 2))

        Assert.Equal(New String() {"MySong1", "MySong01", "MySong02"}, OutputNames())
    End Sub

    <Fact>
    Public Sub ClearElementsRemovesSelectedRows()
        DropFiles("a.wav", "b.wav", "c.wav")
        form.dgMessages.ClearSelection()
        form.dgMessages.Rows(0).Selected = True
        form.dgMessages.Rows(2).Selected = True

        Raise(form.btnClearElement, "OnClick", EventArgs.Empty)

        Assert.Equal(New String() {"b"}, OutputNames())
    End Sub

    <Fact>
    Public Sub ClearListEmptiesGridAndFreesItsPlaces()
        ' This fills all 99 places and then clears them. The later drop is still accepted and
        ' named without a number suffix.
        DropFiles(Enumerable.Range(1, 99).Select(Function(i) i & ".wav").ToArray())

        Raise(form.btnClearList, "OnClick", EventArgs.Empty)

        Assert.Equal(0, form.dgMessages.Rows.Count)
        DropFiles("a.wav")
        Assert.Equal(New String() {"a"}, OutputNames())
    End Sub

    ' The closing message must be shown by the form's own thread, where its timer can close it.
    <Fact>
    Public Sub ConvertWritesEachRowAndReportsOnTheFormsThread()
        ' 176400 bytes is one second at 44100 Hz, 16-bit stereo (44100*2*2). The run is expected
        ' to write a.wav and still finish with an error caption, because b.mp3 holds only zero
        ' bytes.
        Using writer As New NAudio.Wave.WaveFileWriter(Path.Combine(dir, "a.wav"), New NAudio.Wave.WaveFormat(44100, 16, 2))
            writer.Write(New Byte(176399) {}, 0, 176400)
        End Using
        DropFiles("a.wav", "b.mp3")
        form.txtBrowse.Text = Path.Combine(dir, "out")
        Dim caption As String = Nothing
        Dim onFormsThread As Boolean = False
        ' Tick only exists on the WinForms timer, so it fires on this thread while messages are
        ' pumped. It looks for the first other open form whose caption starts like the main
        ' form's.
        Dim closer As New Timer() With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    Dim box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot form AndAlso f.Text.StartsWith("MELDAREL"))
                                    If box Is Nothing Then Return
                                    closer.Stop()
                                    ' InvokeRequired is false only when the box's window belongs
                                    ' to this thread.
                                    onFormsThread = Not box.InvokeRequired
                                    caption = box.Text
                                    box.Invoke(New Action(AddressOf box.Close))
                                End Sub
        closer.Start()

        Raise(form.btnStartConversion, "OnClick", EventArgs.Empty)
        Dim deadline = Date.Now.AddSeconds(30)
        ' And evaluates both sides. The loop ends once the box has been seen or after 30 seconds,
        ' and DoEvents lets the timer tick meanwhile.
        While caption Is Nothing And Date.Now < deadline
            Application.DoEvents()
        End While

        closer.Dispose()
        Assert.True(onFormsThread)
        Assert.Equal("MELDAREL Audio Converter Error", caption)
        Assert.True(File.Exists(Path.Combine(dir, "out", "a.wav")))
    End Sub

    <Fact>
    Public Sub F1OpensHelpDialogThatCloses()
        Dim helpText As String = Nothing
        Dim wasModal As Boolean = False
        ' A modal dialog blocks inside Raise until it closes, so this timer, which ticks in the
        ' dialog's message loop, has to close it. Stopping on the first tick means it acts at most
        ' once.
        Dim closer As New Timer() With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    closer.Stop()
                                    Dim hf = Application.OpenForms.OfType(Of helpForm)().FirstOrDefault()
                                    If hf Is Nothing Then Return
                                    helpText = hf.txtHelp.Text
                                    wasModal = hf.Modal
                                    hf.btnClose.PerformClick()
                                End Sub
        closer.Start()

        Raise(form, "OnKeyDown", New KeyEventArgs(Keys.F1))

        closer.Dispose()
        Assert.True(wasModal)
        ' The check uses a phrase from helpForm's Load handler to prove that the text was filled
        ' in.
        Assert.Contains("99 files", helpText)
        Assert.Empty(Application.OpenForms.OfType(Of helpForm)())
    End Sub

End Class

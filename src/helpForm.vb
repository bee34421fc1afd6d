''' <summary>
''' Shows a fixed usage guide: each time the form loads, it fills the txtHelp box with instruction
''' lines. The lines cover choosing the input files, how output names are formed and made unique,
''' and how a conversion runs.
''' </summary>
Public Class helpForm

    Private Sub helpForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The text is rebuilt from this array on every load, with CRLF between the elements. Each
        ' empty element makes a blank line between sections. The doubled quotes inside a literal
        ' give one quote character, as around the button captions.
        txtHelp.Text = String.Join(vbCrLf, New String() {
            "1: SELECT INPUT FILE(S)",
            "Press ""Select File(s)"" or drag the files from a folder and drop them on the list.",
            "Accepted inputs: WAV (PCM, 16, 24 or 32 bits), MP3 and WMA, mono or stereo, up to 10 minutes long.",
            "At most 99 files can be in the list; a file with another extension is refused.",
            "",
            "Each row shows the input file name, its size in KB, its format and the output file name.",
            "The output name is the input name without dots, hyphens, commas or spaces, cut to 8 characters.",
            "When that name is already in the list, its last two characters become a number: 01, 02...",
            "Click an output name to edit it; the same rules apply to what you type.",
            """Clear Element(s)"" removes the selected rows and ""Clear List"" removes every row.",
            "",
            "2: CONVERT",
            "Conversion Format: 24KHz or 48KHz. Every output is a mono, 16-bit PCM WAV file.",
            "Destination Folder: type a folder or choose it with ""..."". It is created if it does not exist.",
            "By default it is the converted_audio folder inside the program's current folder.",
            "Press ""Convert"" to convert the files one after another; the bar shows the progress.",
            "Each output is written as <output name>.wav in the destination folder.",
            "While converting, the button reads ""Cancel"": the current file is finished, then the run stops.",
            "At the end, the files that could not be converted are listed with the reason.",
            "",
            "Press F1 or the Help link to open this window again."
        })
    End Sub

End Class

Imports System.Diagnostics
Imports System.IO
Imports System.Text
Imports NAudio.Wave
Imports AudioConverter.AudioConvUtils

''' <summary>
''' xUnit creates a new instance for each test, so every test gets its own random temporary folder,
''' made in the constructor and deleted with all its contents in Dispose.
''' </summary>
Public Class AudioConvUtilsTests
    Implements IDisposable

    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly output As String = Path.Combine(dir, "out.wav")

    Public Sub New()
        Directory.CreateDirectory(dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    ' One second of a 440 Hz stereo tone, encoded by ffmpeg after the file's extension.
    Private Function Encoded(name As String) As String
        Dim file = Path.Combine(dir, name)
        Dim info As New ProcessStartInfo("ffmpeg", "-nostdin -v error -f lavfi -i sine=frequency=440:duration=1 -ac 2 """ & file & """")
        info.UseShellExecute = False
        Using ffmpeg = Process.Start(info)
            ffmpeg.WaitForExit()
        End Using
        Return file
    End Function

    Private Function Wav(format As WaveFormat, seconds As Integer) As String
        Dim file = Path.Combine(dir, "in.wav")
        Using writer As New WaveFileWriter(file, format)
            ' The array holds exactly the given seconds of audio. For 44100 Hz, 24-bit stereo,
            ' AverageBytesPerSecond is 44100*3*2 = 264600, so one second is bytes 0 to 264599. The
            ' values cycle from 0 to 250, so the data is not all zero.
            Dim data(format.AverageBytesPerSecond * seconds - 1) As Byte
            For i = 0 To data.Length - 1
                data(i) = CByte(i Mod 251)
            Next
            writer.Write(data, 0, data.Length)
        End Using
        Return file
    End Function

    ' Reads the output back: mono 16-bit at the rate, about a second of samples, then the LIST/INFO block
    ' with the samples' byte sum and size, and no working file left.
    Private Sub AssertConverts(input As String, rate As AUDIO_SAMPLE_RATES)
        Assert.Equal(APP_RESULT.OK, foConvertAudioFile(input, output, "OUT.wav", "a description", rate))

        Using reader As New WaveFileReader(output)
            Assert.Equal(New WaveFormat(CInt(rate), 16, 1), reader.WaveFormat)
            ' The count may run from 95% to 110% of one second, because resampling and the
            ' encoders can change the sample count. At 24 kHz that is 22800 to 26400 samples.
            Assert.InRange(reader.SampleCount, CLng(rate * 0.95), CLng(rate * 1.1))
        End Using
        Dim bytes = File.ReadAllBytes(output)
        ' The whole file is read as ASCII text, and the first "data" marks the data chunk. The 4
        ' little-endian bytes after it give the sample length.
        Dim dataAt = Encoding.ASCII.GetString(bytes).IndexOf("data", StringComparison.Ordinal)
        Dim dataLength = BitConverter.ToInt32(bytes, dataAt + 4)
        ' The LIST chunk must come straight after the samples, which means 8 bytes of chunk id and
        ' size, then dataLength bytes.
        Dim listAt = dataAt + 8 + dataLength
        Assert.Equal("LIST", Encoding.ASCII.GetString(bytes, listAt, 4))
        ' The LIST chunk must end the file, and the RIFF size at offset 4 must cover every byte
        ' after the first 8, so the header has to be updated after the tags are added.
        Assert.Equal(bytes.Length, listAt + 8 + BitConverter.ToInt32(bytes, listAt + 4))
        Assert.Equal(bytes.Length - 8, BitConverter.ToInt32(bytes, 4))

        Dim tags As New Dictionary(Of String, String)
        ' This skips LIST's 8-byte header and its 4-byte list type to reach the first sub-chunk.
        Dim i = listAt + 12
        While i < bytes.Length
            Dim size = BitConverter.ToInt32(bytes, i + 4)
            ' Each value is stored with one terminating byte, which is dropped here by reading
            ' size - 1 characters. An odd size is followed by one pad byte, which (size And 1)
            ' skips. For example, "OUT.wav" plus its terminator is 8 bytes, so it has no pad.
            tags(Encoding.ASCII.GetString(bytes, i, 4)) = Encoding.ASCII.GetString(bytes, i + 8, size - 1)
            i += 8 + size + (size And 1)
        End While
        Dim sum As UInteger = 0
        For j = dataAt + 8 To listAt - 1
            ' This is a 32-bit byte sum that wraps around. The mask keeps the low 32 bits before
            ' CUInt narrows the value, so the conversion can't overflow.
            sum = CUInt((sum + CULng(bytes(j))) And &HFFFFFFFFUL)
        Next
        Assert.Equal(sum.ToString("X8"), tags("ICOP"))
        Assert.Equal(dataLength.ToString("X8"), tags("ITCH"))
        Assert.Equal("a description", tags("ICMT"))
        Assert.Equal("OUT.wav", tags("INAM"))
        Assert.Empty(Directory.GetFiles(dir, "*.tmp"))
    End Sub

    <Fact>
    Public Sub Converts24BitStereoWavAt24KHz()
        AssertConverts(Wav(New WaveFormat(44100, 24, 2), 1), AUDIO_SAMPLE_RATES._24KHz)
    End Sub

    ' The 16-bit step can't write a rate above 65535 Hz, so the working file is converted as it is.
    <Fact>
    Public Sub Converts24BitWavAt96KHzLeavingNoWorkingFile()
        AssertConverts(Wav(New WaveFormat(96000, 24, 1), 1), AUDIO_SAMPLE_RATES._48KHz)
    End Sub

    <Fact>
    Public Sub ConvertsMp3At48KHz()
        AssertConverts(Encoded("in.mp3"), AUDIO_SAMPLE_RATES._48KHz)
    End Sub

    <Fact>
    Public Sub ConvertsWmaAt24KHz()
        AssertConverts(Encoded("in.wma"), AUDIO_SAMPLE_RATES._24KHz)
    End Sub

    <Fact>
    Public Sub RejectsMissingFile()
        Assert.Equal(APP_RESULT.ERROR_ITEM_DOESNT_EXIST, foConvertAudioFile(Path.Combine(dir, "none.wav"), output))
    End Sub

    <Fact>
    Public Sub RejectsBadArgumentsBeforeWriting()
        Dim input = Wav(New WaveFormat(8000, 16, 1), 1)
        Assert.Equal(APP_RESULT.ERROR_NAME_TOO_LONG, foConvertAudioFile(input, output, New String("n"c, 101)))
        Assert.Equal(APP_RESULT.ERROR_DESCRIPTION_TOO_LONG, foConvertAudioFile(input, output, "n", New String("d"c, 32)))
        ' A 101-character name and a 32-character description are each rejected. 44100 is not an
        ' AUDIO_SAMPLE_RATES value, so it counts as an invalid operand. All three checks must fail
        ' before any output is created.
        Assert.Equal(APP_RESULT.ERROR_INVALID_OPERANDS, foConvertAudioFile(input, output, "n", "d", CType(44100, AUDIO_SAMPLE_RATES)))
        Assert.False(File.Exists(output))
    End Sub

    <Fact>
    Public Sub RejectsFileOverTenMinutes()
        ' 100 Hz, 16-bit mono is 200 bytes per second, so 601 seconds is only 120200 bytes of
        ' samples but lasts just over ten minutes.
        Assert.Equal(APP_RESULT.ERROR_FILE_SIZE_TOO_LONG, foConvertAudioFile(Wav(New WaveFormat(100, 16, 1), 601), output))
    End Sub

    <Fact>
    Public Sub Rejects8BitWav()
        ' 8-bit PCM is not one of the accepted sample depths.
        Assert.Equal(APP_RESULT.ERROR_INVALID_AUDIO_FORMAT, foConvertAudioFile(Wav(New WaveFormat(8000, 8, 1), 1), output))
    End Sub

End Class

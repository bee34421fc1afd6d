' Stand-in for NAudio.WindowsMediaFormat's WMAFileReader, which wraps Windows Media Format (wmvcore.dll),
' a Windows DLL that these machines don't have. Here Debian's ffmpeg decodes the file to a 16-bit PCM
' WAV, which is read from memory.
Imports System.Diagnostics
Imports System.IO
Imports NAudio.Wave

Namespace NAudio.WindowsMediaFormat

    Public Class WMAFileReader
        Inherits WaveFileReader

        Public Sub New(wmaFile As String)
            MyBase.New(Decode(wmaFile))
        End Sub

        Private Shared Function Decode(wmaFile As String) As Stream
            Dim tmpWav As String = Path.GetTempFileName()
            Try
                Dim info As New ProcessStartInfo("ffmpeg", "-nostdin -v error -y -i """ & wmaFile & """ -acodec pcm_s16le -f wav """ & tmpWav & """")
                info.UseShellExecute = False
                Using ffmpeg As Process = Process.Start(info)
                    ffmpeg.WaitForExit()
                    If ffmpeg.ExitCode <> 0 Then Throw New InvalidDataException("ffmpeg can't decode " & wmaFile)
                End Using
                Return New MemoryStream(File.ReadAllBytes(tmpWav))
            Finally
                File.Delete(tmpWav)
            End Try
        End Function

    End Class

End Namespace

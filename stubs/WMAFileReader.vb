' Stand-in for NAudio.WindowsMediaFormat's WMAFileReader, which wraps Windows Media Format (wmvcore.dll),
' a Windows DLL that these machines don't have. Here Debian's ffmpeg decodes the file to a 16-bit PCM
' WAV, which is read from memory.
Imports System.Diagnostics
Imports System.IO
Imports NAudio.Wave

Namespace NAudio.WindowsMediaFormat

    Public Class WMAFileReader
        Inherits WaveStream

        Private ReadOnly decoded As WaveFileReader

        Public Sub New(wmaFile As String)
            Dim tmpWav As String = Path.GetTempFileName()
            Try
                Dim info As New ProcessStartInfo("ffmpeg", "-nostdin -v error -y -i """ & wmaFile & """ -acodec pcm_s16le -f wav """ & tmpWav & """")
                info.UseShellExecute = False
                Using ffmpeg As Process = Process.Start(info)
                    ffmpeg.WaitForExit()
                    If ffmpeg.ExitCode <> 0 Then Throw New InvalidDataException("ffmpeg can't decode " & wmaFile)
                End Using
                decoded = New WaveFileReader(New MemoryStream(File.ReadAllBytes(tmpWav)))
            Finally
                File.Delete(tmpWav)
            End Try
        End Sub

        Public Overrides ReadOnly Property WaveFormat As WaveFormat
            Get
                Return decoded.WaveFormat
            End Get
        End Property

        Public Overrides ReadOnly Property Length As Long
            Get
                Return decoded.Length
            End Get
        End Property

        Public Overrides Property Position As Long
            Get
                Return decoded.Position
            End Get
            Set(value As Long)
                decoded.Position = value
            End Set
        End Property

        Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer
            Return decoded.Read(buffer, offset, count)
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then decoded.Dispose()
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace

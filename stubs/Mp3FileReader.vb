' Stand-in for NAudio.WinMM's Mp3FileReader, which decodes through ACM (msacm32.dll), a Windows DLL
' that these machines don't have. Here the NLayer package decodes the MP3 to 16-bit PCM.
Imports NLayer

Namespace NAudio.Wave

    Public Class Mp3FileReader
        Inherits WaveStream

        Private ReadOnly mpeg As MpegFile
        Private ReadOnly pcmFormat As WaveFormat

        Public Sub New(mp3FileName As String)
            mpeg = New MpegFile(mp3FileName)
            pcmFormat = New WaveFormat(mpeg.SampleRate, 16, mpeg.Channels)
        End Sub

        Public Overrides ReadOnly Property WaveFormat As WaveFormat
            Get
                Return pcmFormat
            End Get
        End Property

        ' NLayer counts its length and position in 4-byte float samples; a 16-bit sample takes 2 bytes.
        Public Overrides ReadOnly Property Length As Long
            Get
                Return mpeg.Length \ 2
            End Get
        End Property

        Public Overrides Property Position As Long
            Get
                Return mpeg.Position \ 2
            End Get
            Set(value As Long)
                mpeg.Position = value * 2
            End Set
        End Property

        Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer
            Return mpeg.ReadSamplesInt16(buffer, offset, count)
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then mpeg.Dispose()
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace

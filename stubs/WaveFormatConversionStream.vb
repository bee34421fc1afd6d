' Stand-in for NAudio.WinMM's WaveFormatConversionStream, which converts through ACM (msacm32.dll), a
' Windows DLL that these machines don't have. Here NAudio.Core's sample providers turn PCM into 16-bit
' PCM at the target's sample rate, stereo going to mono where the target has one channel.
Imports NAudio.Wave.SampleProviders

Namespace NAudio.Wave

    Public Class WaveFormatConversionStream
        Inherits WaveStream

        Private ReadOnly source As WaveStream
        Private ReadOnly converted As IWaveProvider
        Private bytesRead As Long

        Public Sub New(targetFormat As WaveFormat, sourceStream As WaveStream)
            source = sourceStream
            Dim samples As ISampleProvider = sourceStream.ToSampleProvider()
            If samples.WaveFormat.Channels = 2 And targetFormat.Channels = 1 Then
                samples = New StereoToMonoSampleProvider(samples)
            End If
            If samples.WaveFormat.SampleRate <> targetFormat.SampleRate Then
                samples = New WdlResamplingSampleProvider(samples, targetFormat.SampleRate)
            End If
            converted = samples.ToWaveProvider16()
        End Sub

        Public Overrides ReadOnly Property WaveFormat As WaveFormat
            Get
                Return converted.WaveFormat
            End Get
        End Property

        ' The source's length scaled to the output's bytes per second.
        Public Overrides ReadOnly Property Length As Long
            Get
                Return source.Length * converted.WaveFormat.AverageBytesPerSecond \ source.WaveFormat.AverageBytesPerSecond
            End Get
        End Property

        Public Overrides Property Position As Long
            Get
                Return bytesRead
            End Get
            Set(value As Long)
                Throw New NotSupportedException()
            End Set
        End Property

        Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer
            Dim n As Integer = converted.Read(buffer, offset, count)
            bytesRead += n
            Return n
        End Function

    End Class

End Namespace

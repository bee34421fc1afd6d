' Converts WAV, MP3 or WMA audio into a mono 16-bit PCM WAV at 24 or 48 kHz, then appends a RIFF
' LIST/INFO chunk. That chunk holds a byte checksum, the sample data size, a description and a
' name. foConvertAudioFile runs the whole chain: argument checks, foCheckValidInputAudioFile,
' foConvertToWav, then reading the checksum and size from the converted file before
' fWavWriteOurMetadata rewrites it. foConvertToWav passes the audio through .tmp working files
' beside the output: it decodes first, then narrows samples to 16 bits, then optionally resamples,
' then down-mixes. The helpers keep no shared state and reopen files by path, so the order of
' steps is carried by what each one leaves on disk.
Imports System.IO
Imports System.Text
Imports NAudio
Imports NAudio.Wave
Imports NAudio.WindowsMediaFormat

Public Class AudioConvUtils

	''' <summary>
	''' Limits checked by foConvertAudioFile against name.Length and description.Length; for
	''' example, a 32-character description returns ERROR_DESCRIPTION_TOO_LONG.
	''' </summary>
	Public Const MAX_AUDIO_RECORD_NAME_LEN As Short = 100
	Public Const MAX_AUDIO_RECORD_DESC_LEN As Short = 31
	Public Const MAX_FILES_TO_CONVERT As UInt16 = 99


	''' <summary>
	''' Result codes returned by the public methods; OK means every check and write step passed.
	''' </summary>
	Public Enum APP_RESULT
		OK
		GENERICERROR
		ERROR_NAME_TOO_LONG
		ERROR_DESCRIPTION_TOO_LONG
		ERROR_FILE_SIZE_TOO_LONG
		ERROR_INVALID_OPERANDS
		ERROR_ITEM_DOESNT_EXIST
		ERROR_ITEM_EXIST
		ERROR_INVALID_AUDIO_FORMAT
		ERROR_INVALID_AUDIO_CODEC
		ERROR_WRITE
	End Enum

	''' <summary>
	''' Backed by UInt16, which both rates fit in; the value is passed through as the target sample
	''' rate in Hz.
	''' </summary>
	Public Enum AUDIO_SAMPLE_RATES As UInt16
		_24KHz = 24000
		_48KHz = 48000
	End Enum


	''' <summary>
	''' Opens the file with the NAudio reader chosen by its extension. It accepts the file only if
	''' the reported format is PCM, 16, 24 or 32 bits per sample, at most two channels and no longer
	''' than ten minutes. Any other extension never sets bIsValid, so a .flac file yields
	''' ERROR_INVALID_AUDIO_FORMAT. Failures are ranked: codec error first, then format, then
	''' length.
	''' </summary>
	Public Shared Function foCheckValidInputAudioFile(filePath As String) As APP_RESULT

		If filePath Is Nothing Then Return APP_RESULT.ERROR_ITEM_DOESNT_EXIST
		' Paths shorter than four characters cannot hold a name plus an extension such as .wav, so
		' they are treated as missing.
		If filePath.Length < 4 Then Return APP_RESULT.ERROR_ITEM_DOESNT_EXIST
		If Not File.Exists(filePath) Then Return APP_RESULT.ERROR_ITEM_DOESNT_EXIST

		Dim format As String = IO.Path.GetExtension(filePath).ToLower
		Dim bIsValid As Boolean = False
		Dim bHasCorrectSize As Boolean = False
		Dim bCodecError As Boolean = False
		' Ten-minute cap: a 9:59 file passes, while a 10:01 file returns ERROR_FILE_SIZE_TOO_LONG.
		Dim maxTime As New TimeSpan(0, 10, 0)

		If format = ".mp3" Then

			Dim mp3 As Mp3FileReader = Nothing
			Try
				mp3 = New Mp3FileReader(filePath)
				If mp3.WaveFormat.Encoding <> WaveFormatEncoding.Pcm Then
					bIsValid = False
					bHasCorrectSize = False
				Else
					If (mp3.WaveFormat.BitsPerSample <> 16) And (mp3.WaveFormat.BitsPerSample <> 24) And (mp3.WaveFormat.BitsPerSample <> 32) Then
						bIsValid = False
						bHasCorrectSize = False
					Else
						If mp3.WaveFormat.Channels > 2 Then
							bIsValid = False
							bHasCorrectSize = False
						Else
							bIsValid = True
							bHasCorrectSize = mp3.TotalTime <= maxTime
						End If
					End If
				End If
			Catch ex As MmException
				' Only the MP3 branch separates MmException, which becomes
				' ERROR_INVALID_AUDIO_CODEC; any other exception falls to the generic catch below
				' and reads as an invalid format.
				bCodecError = True
			Catch ex As Exception
				bIsValid = False
				bHasCorrectSize = False
			End Try
			' The reader is closed outside the Try, so the file handle is released on every path,
			' including after an exception.
			If mp3 IsNot Nothing Then mp3.Close()
			mp3 = Nothing

		ElseIf format = ".wav" Then

			Dim wav As WaveFileReader = Nothing
			Try
				wav = New WaveFileReader(filePath)
				If wav.WaveFormat.Encoding <> WaveFormatEncoding.Pcm Then
					bIsValid = False
					bHasCorrectSize = False
				Else
					If (wav.WaveFormat.BitsPerSample <> 16) And (wav.WaveFormat.BitsPerSample <> 24) And (wav.WaveFormat.BitsPerSample <> 32) Then
						bIsValid = False
						bHasCorrectSize = False
					Else
						If wav.WaveFormat.Channels > 2 Then
							bIsValid = False
							bHasCorrectSize = False
						Else
							bIsValid = True
							bHasCorrectSize = wav.TotalTime <= maxTime
						End If
					End If
				End If
			Catch ex As Exception
				bIsValid = False
				bHasCorrectSize = False
			End Try
			If wav IsNot Nothing Then wav.Close()
			wav = Nothing

		ElseIf format = ".wma" Then

			Dim wma As WMAFileReader = Nothing
			Try
				wma = New WMAFileReader(filePath)
				If wma.WaveFormat.Encoding <> WaveFormatEncoding.Pcm Then
					bIsValid = False
					bHasCorrectSize = False
				Else
					If (wma.WaveFormat.BitsPerSample <> 16) And (wma.WaveFormat.BitsPerSample <> 24) And (wma.WaveFormat.BitsPerSample <> 32) Then
						bIsValid = False
						bHasCorrectSize = False
					Else
						If wma.WaveFormat.Channels > 2 Then
							bIsValid = False
							bHasCorrectSize = False
						Else
							bIsValid = True
							bHasCorrectSize = wma.TotalTime <= maxTime
						End If
					End If
				End If
			Catch ex As Exception
				bIsValid = False
				bHasCorrectSize = False
			End Try
			If wma IsNot Nothing Then wma.Close()
			wma = Nothing

		End If

		If bCodecError Then
			Return APP_RESULT.ERROR_INVALID_AUDIO_CODEC
		End If
		If Not bIsValid Then
			Return APP_RESULT.ERROR_INVALID_AUDIO_FORMAT
		End If
		If Not bHasCorrectSize Then
			Return APP_RESULT.ERROR_FILE_SIZE_TOO_LONG
		End If

		Return APP_RESULT.OK

	End Function


	''' <summary>
	''' Rewrites a 16, 24 or 32-bit PCM WAV as 16-bit PCM by keeping the two most significant bytes
	''' of each little-endian sample. All converted samples are first gathered in memory (Channels ×
	''' SampleCount × 2 bytes), then written one frame at a time. Returns False when the paths are
	''' equal, the input is missing or unsupported, or any step throws.
	''' </summary>
	Private Shared Function fConvertWavSamplesTo16bits(inputFile As String, outputFile As String) As Boolean

		If inputFile Is Nothing Then Return False

		If outputFile.Length < 4 Then Return False
		' Comparing case-insensitively stops the later delete of outputFile from removing the
		' source file.
		If inputFile.ToLower = outputFile.ToLower Then Return False
		If Not File.Exists(inputFile) Then Return False

		Dim wav As WaveFileReader = Nothing
		Dim new_wav As WaveFileWriter = Nothing
		Dim bRes As Boolean = False
		Dim bytes(-1) As Byte
		Dim FinalSamples(-1) As Byte
		Dim FinalCounter As ULong = 0
		Dim nBytesPerChannel As UShort = 0

		Try
			wav = New WaveFileReader(inputFile)
			If wav.WaveFormat.Encoding <> WaveFormatEncoding.Pcm Then
				bRes = False
			Else
				If (wav.WaveFormat.BitsPerSample <> 16) And (wav.WaveFormat.BitsPerSample <> 24) And (wav.WaveFormat.BitsPerSample <> 32) Then
					bRes = False
				Else
					If wav.WaveFormat.Channels > 2 Then
						bRes = False
					Else

						' One frame buffer: BlockAlign bytes hold one sample for every channel.
						ReDim bytes(wav.WaveFormat.BlockAlign - 1)
						ReDim FinalSamples((wav.WaveFormat.Channels * wav.SampleCount * 2) - 1)

						'nChannels=1                      nChannels=2
						'S1'S2S3   word16                 S1'S2S3   word16 S1'S2S3 S1'S2S3  word16 S1'S2S3 S1'S2S3

						nBytesPerChannel = CUShort(bytes.Length / 2)
						' Bytes per sample, rounded up for widths that are not a multiple of
						' eight.
						Dim nBytesPerSample As UShort = CUShort(wav.WaveFormat.BitsPerSample / 8)
						If wav.WaveFormat.BitsPerSample Mod 8 > 0 Then
							nBytesPerSample += 1
						End If

						For sampleNum As Long = 1 To wav.SampleCount
							wav.Read(bytes, 0, wav.WaveFormat.BlockAlign)
							' For 24-bit stereo, BlockAlign is 6, nBytesPerChannel 3 and
							' nBytesPerSample 3, so the left channel takes bytes 1 and 2 and the
							' right channel bytes 4 and 5. For 16-bit input, bytes 0 and 1 are
							' copied unchanged.
							FinalSamples(FinalCounter) = bytes(nBytesPerSample - 2)
							FinalSamples(FinalCounter + 1) = bytes(nBytesPerSample - 1)
							FinalCounter += 2

							If wav.WaveFormat.Channels > 1 Then
								FinalSamples(FinalCounter) = bytes(nBytesPerChannel + nBytesPerSample - 2)
								FinalSamples(FinalCounter + 1) = bytes(nBytesPerChannel + nBytesPerSample - 1)
								FinalCounter += 2
							End If

						Next

						If File.Exists(outputFile) Then
							File.Delete(outputFile)
						End If

						FinalCounter = 0
						ReDim bytes(2 * wav.WaveFormat.Channels - 1)
						' Keeps the sample rate and channel count; CUShort throws above 65535,
						' which the catch turns into False.
						Dim NewFormat As New WaveFormat(CUShort(wav.WaveFormat.SampleRate), 16, wav.WaveFormat.Channels)
						new_wav = New WaveFileWriter(outputFile, NewFormat)
						' FinalCounter was reset, so this loop walks the buffer again, writing one
						' frame of 2 bytes per channel per iteration.
						For sampleNum As Long = 1 To wav.SampleCount
							new_wav.Write(FinalSamples, FinalCounter, 2 * wav.WaveFormat.Channels)
							FinalCounter += 2 * wav.WaveFormat.Channels
						Next

						bRes = True

					End If
				End If
			End If

		Catch ex As Exception
			bRes = False
		End Try
		' Both streams are closed after the Try, so handles are freed on failure as well as on
		' success.
		If wav IsNot Nothing Then wav.Close()
		wav = Nothing
		If new_wav IsNot Nothing Then new_wav.Close()
		new_wav = Nothing

		Return bRes

	End Function


	''' <summary>
	''' Produces a mono 16-bit PCM WAV at sampleRate in outputFile. The work happens on a copy named
	''' after outputFile with a .tmp extension; for example, output C:\a\song.wav uses
	''' C:\a\song.tmp. Each stage replaces that copy, and once the Try is left the surviving working
	''' file is deleted whether or not the conversion succeeded.
	''' </summary>
	Private Shared Function foConvertToWav(inputFile As String, Optional outputFile As String = "", Optional sampleRate As AUDIO_SAMPLE_RATES = AUDIO_SAMPLE_RATES._24KHz) As Boolean

		Dim format As String = Path.GetExtension(inputFile).ToLower
		Dim tmpReSamplingFile As String = String.Empty
		Dim bCanResample As Boolean = True

		Dim wav As WaveFileReader = Nothing
		Dim mp3 As Mp3FileReader = Nothing
		Dim wma As WMAFileReader = Nothing
		Dim resampler As MediaFoundationResampler = Nothing
		Dim desiredFormat As WaveFormat = Nothing
		Dim conversionstream As WaveFormatConversionStream = Nothing
		Dim bRes As Boolean = False

		' bCanResample stays True only for Win32NT with major version 6 or above and for platforms
		' not listed here; every older platform skips the MediaFoundationResampler step.
		Select Case Environment.OSVersion.Platform
			Case PlatformID.Win32S
				' Win32s on Windows 3.1
				bCanResample = False
			Case PlatformID.Win32Windows
				Select Case Environment.OSVersion.Version.Minor
					Case 0
						' Windows 95
					Case 10
						' Windows 98
				End Select
				bCanResample = False
			Case PlatformID.Win32NT
				Select Case Environment.OSVersion.Version.Major
					Case 3
						' Windows NT 3.51
						bCanResample = False
					Case 4
						' Windows NT 4.0
						bCanResample = False
					Case 5
						' Windows 2000 (5.0), Windows XP (5.1), or Windows Server 2003 (5.2)
						bCanResample = False
						Select Case Environment.OSVersion.Version.Minor
							Case 0
								' Windows 2000
							Case 1
								' Windows XP
							Case 2
								' Windows Server 2003
						End Select
					Case 6
						Select Case Environment.OSVersion.Version.Minor
							Case 0
								' Windows Vista or Windows Server 2008
							Case 1
								' Windows 7 or Windows Server 2008 R2
							Case 2
								' Windows 8, Windows Server 2012 or Windows RT (desktop)
							Case 3
								' Windows 8.1, Windows Server 2012 R2 or Windows RT 8.1 (desktop)
						End Select
				End Select
			Case PlatformID.WinCE
				' Windows CE
				bCanResample = False
		End Select

		Try
			If Not file.exists(inputFile) Then
				Return False
			End If

			If format.ToLower <> ".wav" And format.ToLower <> ".mp3" And format.ToLower <> ".wma" Then
				Return False
			End If

			' Default output name: song.mp3 becomes song.wav, while song.wav or song.wma becomes
			' song_new.wav or song_new.wma.
			If outputFile = "" Then
				If format = ".mp3" Then
					outputFile = inputFile.Substring(0, inputFile.Length - 3) & "wav"
				Else
					outputFile = inputFile.Insert(inputFile.Length - 4, "_new")
				End If
			End If

			'Reading from Mp3 decoding to wav
			If Path.GetExtension(inputFile).ToLower = ".mp3" Then
				' ====== Input file is MP3 ======
				mp3 = New Mp3FileReader(inputFile)
				' Substring drops the last three characters, so a three-letter output extension is
				' expected: out.wav gives out.tmp.
				tmpReSamplingFile = outputFile.Substring(0, outputFile.Length - 3) & "tmp"
				' Decodes the whole MP3 into a WAV working file, which becomes the input for the
				' following stages.
				WaveFileWriter.CreateWaveFile(tmpReSamplingFile, mp3)
				inputFile = tmpReSamplingFile
				mp3.Close()
				mp3.Dispose()
				mp3 = Nothing
			ElseIf System.IO.Path.GetExtension(inputFile).ToLower = ".wma" Then
				' ====== Input file is WMA ======
				wma = New WMAFileReader(inputFile)
				tmpReSamplingFile = outputFile.Substring(0, outputFile.Length - 3) & "tmp"
				WaveFileWriter.CreateWaveFile(tmpReSamplingFile, wma)
				inputFile = tmpReSamplingFile
				wma.Close()
				wma.Dispose()
				wma = Nothing
			Else
				' ====== Input file is WAV ======
				tmpReSamplingFile = outputFile.Substring(0, outputFile.Length - 3) & "tmp"
				' File.Copy without overwrite throws if the .tmp file already exists, which ends
				' in the outer catch and a False result.
				IO.File.Copy(inputFile, tmpReSamplingFile)
				inputFile = tmpReSamplingFile
			End If

			'Converting sample depth to 16 bit PCM
			'Warning: Resampling could cause a ACM error if is running on a non-windows 7 or Windows Server 2008 R2 system
			wav = New WaveFileReader(inputFile)

			If wav.WaveFormat.BitsPerSample <> 16 Then
				' "out.tmp" becomes "out_.tmp" in the same folder. The final cleanup deletes whichever
				' of the two is left as the working file.
				tmpReSamplingFile = IO.Path.GetFileNameWithoutExtension(inputFile) & "_" & IO.Path.GetExtension(inputFile)
				tmpReSamplingFile = IO.Path.Combine(IO.Path.GetDirectoryName(inputFile), tmpReSamplingFile)
				wav.Close()
				wav.Dispose()
				wav = Nothing
				' If narrowing fails, processing continues on the unconverted working file instead
				' of aborting.
				If fConvertWavSamplesTo16bits(inputFile, tmpReSamplingFile) Then
					TryDeleteFile(inputFile)
					inputFile = tmpReSamplingFile
				Else
					tmpReSamplingFile = inputFile
				End If
				wav = New WaveFileReader(inputFile)
			End If

			' The resampler writes straight into outputFile. The working file is then deleted and
			' outputFile is renamed to the working file's name in the same folder, so the final
			' conversion below again reads the .tmp path and writes a fresh outputFile.
			If bCanResample Then
				Try
					'Resampling to the requested sample rate
					resampler = New MediaFoundationResampler(wav, sampleRate)
					If IO.File.Exists(outputFile) Then
						IO.File.Delete(outputFile)
					End If
					WaveFileWriter.CreateWaveFile(outputFile, resampler)

					wav.Close()
					wav.Dispose()
					wav = Nothing
					resampler.Dispose()
					resampler = Nothing
					If IO.File.Exists(inputFile) Then
						IO.File.Delete(inputFile)
					End If
					My.Computer.FileSystem.RenameFile(outputFile, IO.Path.GetFileName(inputFile))

					If IO.File.Exists(outputFile) Then
						IO.File.Delete(outputFile)
					End If
					wav = New WaveFileReader(inputFile)
				Catch ex As Exception
					'An error occurred while resampling
					If wav IsNot Nothing Then
						wav.Close()
						wav.Dispose()
						wav = Nothing
					End If
					' A resampling failure is not fatal: the working file is reopened and the
					' format change is left to the conversion stream below.
					wav = New WaveFileReader(inputFile)
				End Try
			End If

			'2 bytes to 1 channel
			desiredFormat = New WaveFormat(sampleRate, 16, 1)
			' WaveFormatConversionStream converts whatever the working file holds into 16-bit mono
			' at sampleRate, written to outputFile.
			conversionstream = New WaveFormatConversionStream(desiredFormat, wav)
			If IO.File.Exists(outputFile) Then
				IO.File.Delete(outputFile)
			End If
			WaveFileWriter.CreateWaveFile(outputFile, conversionstream)

			conversionstream.Close()
			conversionstream = Nothing

			wav.Close()
			wav.Dispose()
			wav = Nothing
			bRes = True
		Catch ex As Exception
			bRes = False
		End Try

		'Cleaning up
		If wav IsNot Nothing Then
			wav.Close()
		End If
		If mp3 IsNot Nothing Then
			mp3.Close()
		End If
		If wma IsNot Nothing Then
			wma.Close()
		End If

		If wav IsNot Nothing Then
			wav.Dispose()
		End If
		If mp3 IsNot Nothing Then
			mp3.Dispose()
		End If
		If wma IsNot Nothing Then
			wma.Dispose()
		End If

		If resampler IsNot Nothing Then
			resampler.Dispose()
		End If
		If conversionstream IsNot Nothing Then
			conversionstream.Close()
		End If

		desiredFormat = Nothing

		wav = Nothing
		mp3 = Nothing
		wma = Nothing
		resampler = Nothing
		conversionstream = Nothing

		' Removes the remaining working file; outputFile itself is not touched here.
		If file.exists(tmpReSamplingFile) Then
			IO.File.Delete(tmpReSamplingFile)
		End If

		Return bRes

	End Function


	''' <summary>
	''' Truncates a WAV to its header plus PCM data, dropping any chunk after the samples, such as a
	''' LIST chunk appended by fWavWriteOurMetadata. The data tag is searched for at offsets 36 to
	''' 50; in a plain 44-byte header it sits at 36, so the samples start at 44. For example, 48000
	''' bytes of PCM after that header give a 48044-byte file and a RIFF size of 48036 written at
	''' offset 4. Returns False, leaving the file unchanged, when no tag is found or reading fails.
	''' </summary>
	Private Shared Function fWavRemoveMetadata(filePath As String) As Boolean

		Dim wavefile As WaveFileReader = Nothing
		Dim fileBytes() As Byte = Nothing

		Dim pcmsize As ULong
		Dim dataitemsize As ULong
		Dim bHasDataChunk As Boolean = False

		Try
			If Path.GetExtension(filePath).ToLower <> ".wav" Then
				Return False
			End If
			If Not System.IO.File.Exists(filePath) Then
				Return False
			End If

			wavefile = New WaveFileReader(filePath)
			fileBytes = System.IO.File.ReadAllBytes(filePath)
			' Byte length of the sample data, added to the data start to find where the file is
			' cut.
			pcmsize = wavefile.SampleCount * wavefile.BlockAlign

			dataitemsize = 44
			bHasDataChunk = False
			For i As Integer = 36 To 50
				If fileBytes(i) = 100 And fileBytes(i + 1) = 97 And fileBytes(i + 2) = 116 And fileBytes(i + 3) = 97 Then ' check "data" ASCII string
					bHasDataChunk = True
					dataitemsize = i + 8 '4 Bytes for Tag (e.g "data") + 4 Bytes for subchunk size (e.g 10)
					Exit For
				End If
			Next

			'Cleanup
			If wavefile IsNot Nothing Then
				wavefile.Close()
			End If
			wavefile = Nothing

			If bHasDataChunk Then

				'Resizing fileBytes to PCM data size
				ReDim Preserve fileBytes(dataitemsize + pcmsize - 1)

				'Updating ChunkSize
				Array.Copy(BitConverter.GetBytes(CUInt(fileBytes.Length - 8)), 0, fileBytes, 4, 4)

				' The file is rewritten in full from the truncated buffer.
				If File.Exists(filePath) Then
					File.Delete(filePath)
				End If
				File.WriteAllBytes(filePath, fileBytes)
			End If
			fileBytes = Nothing

		Catch ex As Exception
			Return False
		End Try

		Return bHasDataChunk

	End Function


	''' <summary>
	''' Replaces any trailing metadata with a LIST/INFO chunk of four entries. ICOP holds the
	''' checksum and ITCH the sample data size, both as eight uppercase hex digits (255 gives
	''' 000000FF), followed by ICMT with the description and INAM with the name. The chunk is
	''' appended after the samples, and both its own size and the RIFF size at offset 4 are set to
	''' length minus 8. Because fWavRemoveMetadata runs first, calling this twice leaves one LIST
	''' chunk, not two.
	''' </summary>
	Private Shared Function fWavWriteOurMetadata(filepath As String, name As String, desc As String, csum As UInt32, samplesSize As UInt32) As Boolean

		Try
			If Path.GetExtension(filepath).ToLower <> ".wav" Then
				Return False
			End If
			If Not System.IO.File.Exists(filepath) Then
				Return False
			End If

			If Not fWavRemoveMetadata(filepath) Then
				Return False
			End If

			' Twelve bytes: LIST, a size filled in after the tags, and INFO. Each
			' String2AsciiByteArray result carries a trailing zero that is not copied.
			Dim metaData(11) As Byte
			Dim originalFileSize As UInt32 = 0

			Array.Copy(String2AsciiByteArray("LIST"), 0, metaData, 0, 4) 'ChunkID
			'ChunkSize will be later
			Array.Copy(String2AsciiByteArray("INFO"), 0, metaData, 8, 4) 'Format

			'Adding Metadata
			fWavMetadataAddTag(metaData, "ICOP", csum.ToString("X8"))
			fWavMetadataAddTag(metaData, "ITCH", samplesSize.ToString("X8"))
			fWavMetadataAddTag(metaData, "ICMT", desc)
			fWavMetadataAddTag(metaData, "INAM", name)

			'Writing ChunkSize
			originalFileSize = CUInt(metaData.Length - 8)
			Array.Copy(BitConverter.GetBytes(originalFileSize), 0, metaData, 4, 4)

			'Inserting Metadata to last position
			Dim rawContent As Byte() = System.IO.File.ReadAllBytes(filepath)
			' originalFileSize is reused here as the length before appending, which is also the
			' offset where the chunk is placed.
			originalFileSize = CUInt(rawContent.Length)

			'Appending metaData ByteArray to rawContent ByteArray
			ReDim Preserve rawContent(rawContent.Length + metaData.Length - 1)
			Array.Copy(metaData, 0&, rawContent, originalFileSize, metaData.Length) 'Wav_Metadata are all inserted at the file end

			'Writing new ChunkSize
			originalFileSize = CUInt(rawContent.Length - 8)
			Array.Copy(BitConverter.GetBytes(originalFileSize), 0, rawContent, 4, 4)

			'Deleting old file and creating new with new bytes
			System.IO.File.WriteAllBytes(filepath, rawContent)
		Catch ex As Exception
			Return False
		End Try

		Return True

	End Function


	''' <summary>
	''' Appends one RIFF subchunk to metadata: four tag bytes, a 4-byte little-endian size, the text
	''' with a zero terminator, and one pad byte when the total is odd, since RIFF chunks are
	''' word-aligned. For example, ICOP with 000000FF has size 9, so 4+4+9 = 17 bytes, padded to 18;
	''' an empty text gives size 1, 9 bytes, padded to 10. Characters above code 255 throw
	''' OverflowException, which reaches the caller.
	''' </summary>
	Private Shared Function fWavMetadataAddTag(ByRef metadata() As Byte, tag As String, Optional data As String = Nothing) As Boolean

		' A Nothing buffer becomes a single zero byte, which then precedes the appended subchunk.
		If metadata Is Nothing Then ReDim metadata(0)
		If tag Is Nothing Then Return False
		If tag.Length <> 4 Then Return False

		Dim subChunckSize As UInt32 = 0
		Dim chunkID() As Byte

		'Adding chunkName and SubchunckSize
		chunkID = String2AsciiByteArray(tag)
		' Drops the terminator, leaving exactly the four tag bytes.
		ReDim Preserve chunkID(chunkID.Length - 2)

		If data Is Nothing Then data = String.Empty
		subChunckSize = CUInt(data.Length + 1) 'Ensures at least 1 byte for data (even if data is 0 length)

		ReDim Preserve chunkID(8 + subChunckSize - 1)
		Array.Copy(BitConverter.GetBytes(subChunckSize), 0, chunkID, 4, 4)

		If data.Length > 0 Then
			Array.Copy(String2AsciiByteArray(data), 0&, chunkID, 8, subChunckSize)
		Else
			chunkID(8) = 0
		End If

		If (chunkID.Length And 1) Then 'If not even number of length, then adjust it by adding a byte at the end.
			ReDim Preserve chunkID(chunkID.Length)
			chunkID(chunkID.Length - 1) = 0
		End If

		'Appending chunkName, subchunkSize and data
		ReDim Preserve metadata(metadata.Length + chunkID.Length - 1)
		Array.Copy(chunkID, 0, metadata, metadata.Length - chunkID.Length, chunkID.Length)

		Return True

	End Function


	''' <summary>
	''' Returns SampleCount × bytes per sample; for example, 24000 samples of 16-bit audio give
	''' 48000. Zero means the file is not a .wav, is missing, is not PCM, or reading threw an
	''' exception.
	''' </summary>
	Private Shared Function fWavGetSamplesSize(filePath As String) As UInt32

		Dim wavRawSamples As WaveFileReader = Nothing
		Dim wavSampleSize As UInt32 = 0

		Try
			If Path.GetExtension(filePath).ToLower <> ".wav" Then
				Return 0
			End If
			If Not System.IO.File.Exists(filePath) Then
				Return 0
			End If

			wavRawSamples = New WaveFileReader(filePath)
			If wavRawSamples.WaveFormat.Encoding <> WaveFormatEncoding.Pcm Then
				Return 0
			End If
			wavSampleSize = CUInt(wavRawSamples.SampleCount * (wavRawSamples.WaveFormat.BitsPerSample / 8))

			wavRawSamples.Close()
			wavRawSamples = Nothing
		Catch ex As Exception
			wavSampleSize = 0
		End Try

		Return wavSampleSize

	End Function


	''' <summary>
	''' Adds every byte of the sample data into a 32-bit wrapping sum; for example, bytes 01 02 FF
	''' give 258. The data tag is searched for in the first 512 bytes from offset 36. Files shorter
	''' than 512 bytes, files without the tag there, and files whose stated sample length runs past
	''' the end all give 0.
	''' </summary>
	Private Shared Function fWavGetSamplesChecksum(filePath As String) As UInt32

		Dim wavRawSamples As WaveFileReader = Nothing
		Dim csum As ULong = 0
		Dim samplesLen As UInt64
		Dim DataChunkOffset As UInt64 = 44
		Dim offset As UInt64
		Dim buffer(511) As Byte
		Dim fs As FileStream = Nothing
		Dim bHasDataChunk As Boolean = False

		Try
			If Path.GetExtension(filePath).ToLower <> ".wav" Then
				Return 0
			End If
			If Not System.IO.File.Exists(filePath) Then
				Return 0
			End If

			wavRawSamples = New WaveFileReader(filePath)
			If wavRawSamples.WaveFormat.Encoding <> WaveFormatEncoding.Pcm Then
				Return 0
			End If

			' Same size formula as fWavGetSamplesSize, so the summed range matches the value
			' stored under ITCH.
			samplesLen = CULng(wavRawSamples.SampleCount * (wavRawSamples.WaveFormat.BitsPerSample / 8))

			wavRawSamples.Close()
			wavRawSamples = Nothing


			'Getting Checksum value
			fs = New FileStream(filePath, FileMode.Open)

			If fs.Length < buffer.Length Then
				fs.Close()
				fs = Nothing
				Return 0
			End If

			fs.Read(buffer, 0, buffer.Length)
			For i As Integer = 36 To buffer.Length - 10
				If buffer(i) = 100 And buffer(i + 1) = 97 And buffer(i + 2) = 116 And buffer(i + 3) = 97 Then ' check "data" ASCII string 

					bHasDataChunk = True
					DataChunkOffset = i + 8 '4 Bytes for Tag (e.g "data") + 4 Bytes for subchunk size (e.g 10)
					Exit For

				End If
			Next

			If Not bHasDataChunk Then
				csum = 0
			ElseIf samplesLen + DataChunkOffset > fs.Length Then
				csum = 0
			Else
				fs.Seek(DataChunkOffset, SeekOrigin.Begin)
				For offset = 1 To samplesLen
					csum += fs.ReadByte
					' Masking after each addition keeps the sum within 32 bits, so the final CUInt
					' cannot overflow.
					csum = csum And &HFFFFFFFFUL
				Next
			End If

		Catch ex As Exception
			csum = 0
		End Try

		If wavRawSamples IsNot Nothing Then
			wavRawSamples.Close()
		End If
		wavRawSamples = Nothing
		If fs IsNot Nothing Then
			fs.Close()
		End If
		fs = Nothing
		buffer = Nothing

		Return CUInt(csum)

	End Function


	''' <summary>
	''' Public entry point; checks run cheapest first: text lengths (name up to 100, description up
	''' to 31), rate, existence, then decoding the input. The checksum and size are read from
	''' outputFile before fWavWriteOurMetadata runs, because arguments are evaluated before the
	''' call, so they describe the converted samples only. Any conversion failure maps to
	''' ERROR_INVALID_AUDIO_FORMAT.
	''' </summary>
	Public Shared Function foConvertAudioFile(inputFile As String, outputFile As String, Optional name As String = "", Optional description As String = "", Optional sampleRate As AUDIO_SAMPLE_RATES = AUDIO_SAMPLE_RATES._24KHz) As APP_RESULT

		If name.Length > MAX_AUDIO_RECORD_NAME_LEN Then Return APP_RESULT.ERROR_NAME_TOO_LONG
		If description.Length > MAX_AUDIO_RECORD_DESC_LEN Then Return APP_RESULT.ERROR_DESCRIPTION_TOO_LONG

		If (sampleRate <> AUDIO_SAMPLE_RATES._24KHz) And (sampleRate <> AUDIO_SAMPLE_RATES._48KHz) Then Return APP_RESULT.ERROR_INVALID_OPERANDS
		If Not file.exists(inputFile) Then Return APP_RESULT.ERROR_ITEM_DOESNT_EXIST

		Dim tCheckRes As APP_RESULT = foCheckValidInputAudioFile(inputFile)
		If tCheckRes <> APP_RESULT.OK Then
			Return tCheckRes
		End If

		If Not foConvertToWav(inputFile, outputFile, sampleRate) Then
			Return APP_RESULT.ERROR_INVALID_AUDIO_FORMAT
		End If

		If Not fWavWriteOurMetadata(outputFile, name, description, fWavGetSamplesChecksum(outputFile), fWavGetSamplesSize(outputFile)) Then
			Return APP_RESULT.ERROR_WRITE
		End If

		Return APP_RESULT.OK

	End Function


	''' <summary>
	''' Returns True when the file is absent afterwards, including when it never existed; only
	''' IOException is caught, so other exceptions reach the caller.
	''' </summary>
	Private Shared Function TryDeleteFile(filePath As String) As Boolean
		Dim isDeleted As Boolean = False
		Try
			If IO.File.Exists(filePath) Then IO.File.Delete(filePath)
			isDeleted = Not IO.File.Exists(filePath)
		Catch e As IO.IOException
			isDeleted = False
		End Try
		Return isDeleted
	End Function


	''' <summary>
	''' Returns fixedLen bytes (text length + 1 by default), one per character and always ending in
	''' a zero. Longer text is cut to fixedLen - 1 characters and shorter text is zero-padded, so
	''' "LIST" gives 5 bytes. Characters above code 255 make CByte throw OverflowException.
	''' </summary>
	Private Shared Function String2AsciiByteArray(texto As String, Optional fixedLen As Integer = 0) As Byte()

		If texto Is Nothing Then texto = String.Empty
		If fixedLen <= 0 Then fixedLen = texto.Length + 1
		Dim res(fixedLen - 1) As Byte
		For i As Integer = 0 To res.Length - 2
			If i < texto.Length Then
				res(i) = CByte(AscW(texto.Chars(i)))
			Else
				res(i) = 0
			End If
		Next

		res(res.Length - 1) = 0 'Reset last char to last 
		Return res

	End Function


End Class

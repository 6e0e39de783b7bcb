' Stand-in for the BASS audio library (Un4seen.Bass), which no registry here serves and which
' needs a sound device these machines don't have. Only the members Form1 calls. It reads the WAV
' header, keeps each channel's playing time from its frames and frequency, and writes one line to
' standard error for each play, frequency change, stop and free instead of sounding.
Namespace Un4seen.Bass
    Public Enum BASSInit
        BASS_DEVICE_DEFAULT = 0
    End Enum

    Public Enum BASSAttribute
        BASS_ATTRIB_FREQ = 1
    End Enum

    Public Enum BASSActive
        BASS_ACTIVE_STOPPED = 0
        BASS_ACTIVE_PLAYING = 1
    End Enum

    Public Class Bass
        Private Class Channel
            Public File As String
            Public Frames As Long
            Public Frequency As Single
            Public Played As Double
            Public Playing As Boolean
            Public Since As Double
        End Class

        Private Shared ReadOnly channels As New Dictionary(Of Integer, Channel)
        Private Shared ReadOnly clock As Stopwatch = Stopwatch.StartNew()
        Private Shared lastHandle As Integer = 0
        Private Shared initialised As Boolean = False

        ''' <summary>Opens the default device (-1).</summary>
        Public Shared Function BASS_Init(ByVal device As Integer, ByVal freq As Integer, ByVal flags As BASSInit, ByVal win As IntPtr) As Boolean
            ' Any device number but -1 fails in this stub, and freq, flags and win are ignored,
            ' unlike BASS, which also opens device 0 (no sound) or a numbered device.
            initialised = device = -1
            Return initialised
        End Function

        ''' <summary>Reads the RIFF header: 0 before BASS_Init, or when the file is missing or is not a WAV file.</summary>
        Public Shared Function BASS_StreamCreateFile(ByVal file As String, ByVal offset As Long, ByVal length As Long, ByVal flags As Integer) As Integer
            ' Only RIFF WAV files open in this stub, and offset, length and flags are ignored,
            ' unlike BASS, which also opens MP3, OGG and AIFF files.
            If Not initialised OrElse Not IO.File.Exists(file) Then Return 0
            Dim ch As New Channel With {.File = file}
            Using reader As New IO.BinaryReader(IO.File.OpenRead(file))
                If reader.BaseStream.Length < 12 OrElse Text.Encoding.ASCII.GetString(reader.ReadBytes(4)) <> "RIFF" Then Return 0
                reader.ReadInt32()
                If Text.Encoding.ASCII.GetString(reader.ReadBytes(4)) <> "WAVE" Then Return 0
                Dim blockAlign As Integer = 0
                Dim dataSize As Long = -1
                Do While reader.BaseStream.Length - reader.BaseStream.Position >= 8
                    Dim id As String = Text.Encoding.ASCII.GetString(reader.ReadBytes(4))
                    Dim size As Long = reader.ReadUInt32()
                    Dim nextChunk As Long = reader.BaseStream.Position + size + (size And 1)
                    If id = "fmt " Then
                        reader.ReadInt16()
                        reader.ReadInt16()
                        ch.Frequency = reader.ReadInt32()
                        reader.ReadInt32()
                        blockAlign = reader.ReadInt16()
                    ElseIf id = "data" Then
                        dataSize = size
                    End If
                    reader.BaseStream.Position = nextChunk
                Loop
                If blockAlign <= 0 OrElse dataSize < 0 Then Return 0
                ch.Frames = dataSize \ blockAlign
            End Using
            SyncLock channels
                lastHandle += 1
                channels(lastHandle) = ch
                Return lastHandle
            End SyncLock
        End Function

        ''' <summary>Sets the playback frequency in Hz.</summary>
        Public Shared Function BASS_ChannelSetAttribute(ByVal handle As Integer, ByVal attrib As BASSAttribute, ByVal value As Single) As Boolean
            Dim ch As Channel = Find(handle)
            ' Any attribute but the frequency fails in this stub, unlike BASS, which also sets
            ' volume, pan and other attributes.
            If ch Is Nothing OrElse attrib <> BASSAttribute.BASS_ATTRIB_FREQ Then Return False
            SyncLock ch
                Advance(ch)
                ch.Frequency = value
            End SyncLock
            Console.Error.WriteLine("freq {0} {1} Hz", handle, value)
            Return True
        End Function

        Public Shared Function BASS_ChannelPlay(ByVal handle As Integer, ByVal restart As Boolean) As Boolean
            Dim ch As Channel = Find(handle)
            If ch Is Nothing Then Return False
            SyncLock ch
                If restart Then ch.Played = 0
                ch.Since = clock.Elapsed.TotalSeconds
                ch.Playing = True
            End SyncLock
            Console.Error.WriteLine("play {0} {1} {2} Hz", handle, ch.File, ch.Frequency)
            Return True
        End Function

        ''' <summary>Playing until the channel's frames have been played through at its frequency.</summary>
        Public Shared Function BASS_ChannelIsActive(ByVal handle As Integer) As BASSActive
            Dim ch As Channel = Find(handle)
            If ch Is Nothing Then Return BASSActive.BASS_ACTIVE_STOPPED
            SyncLock ch
                Advance(ch)
                ' Only playing or stopped comes back here, while BASS can also report a stalled or
                ' paused channel.
                Return If(ch.Playing, BASSActive.BASS_ACTIVE_PLAYING, BASSActive.BASS_ACTIVE_STOPPED)
            End SyncLock
        End Function

        Public Shared Function BASS_ChannelStop(ByVal handle As Integer) As Boolean
            Dim ch As Channel = Find(handle)
            If ch Is Nothing Then Return False
            SyncLock ch
                ch.Playing = False
            End SyncLock
            Console.Error.WriteLine("stop {0}", handle)
            Return True
        End Function

        Public Shared Function BASS_StreamFree(ByVal handle As Integer) As Boolean
            SyncLock channels
                If Not channels.Remove(handle) Then Return False
            End SyncLock
            Console.Error.WriteLine("free {0}", handle)
            Return True
        End Function

        ''' <summary>Stops every channel.</summary>
        Public Shared Function BASS_Stop() As Boolean
            For Each handle As Integer In AllHandles()
                BASS_ChannelStop(handle)
            Next
            Return True
        End Function

        ''' <summary>Frees every stream and ends the init.</summary>
        Public Shared Function BASS_Free() As Boolean
            initialised = False
            For Each handle As Integer In AllHandles()
                BASS_StreamFree(handle)
            Next
            Return True
        End Function

        Private Shared Function Find(ByVal handle As Integer) As Channel
            SyncLock channels
                Dim ch As Channel = Nothing
                channels.TryGetValue(handle, ch)
                Return ch
            End SyncLock
        End Function

        Private Shared Function AllHandles() As Integer()
            SyncLock channels
                Return channels.Keys.ToArray()
            End SyncLock
        End Function

        ' Counts the frames played since the last change at the frequency then in force.
        Private Shared Sub Advance(ByVal ch As Channel)
            Dim now As Double = clock.Elapsed.TotalSeconds
            If ch.Playing Then
                ch.Played += (now - ch.Since) * ch.Frequency
                If ch.Played >= ch.Frames Then ch.Playing = False
            End If
            ch.Since = now
        End Sub
    End Class
End Namespace

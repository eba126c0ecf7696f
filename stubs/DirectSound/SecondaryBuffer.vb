' Stand-in for Managed DirectX's DirectSound SecondaryBuffer, BufferPlayFlags and BufferStatus: no device; it keeps each buffer's play state.
Imports System.IO
Imports System.Text

Namespace Microsoft.DirectX.DirectSound

    Public Enum BufferPlayFlags
        [Default] = 0
        Looping = 1
    End Enum

    Public Structure BufferStatus
        Public Playing As Boolean
    End Structure

    ''' <summary>
    ''' A sound read from a PCM WAV stream. Nothing is heard: the play position runs on a clock at the
    ''' WAV's byte rate, so a buffer played once stops when its length has passed, and a looping one
    ''' plays until Stop.
    ''' </summary>
    Public Class SecondaryBuffer
        Private ReadOnly length As Integer
        Private ReadOnly bytesPerSecond As Integer
        Private ReadOnly clock As New Diagnostics.Stopwatch()
        Private startPosition As Integer
        Private isPlaying, isLooping As Boolean

        Public Sub New(ByVal source As Stream, ByVal desc As BufferDescription, ByVal parent As Device)
            Dim r As New BinaryReader(source)
            If Encoding.ASCII.GetString(r.ReadBytes(4)) <> "RIFF" Then Throw New ArgumentException("Not a WAV stream.")
            r.ReadInt32()
            If Encoding.ASCII.GetString(r.ReadBytes(4)) <> "WAVE" Then Throw New ArgumentException("Not a WAV stream.")
            Do
                Dim id As String = Encoding.ASCII.GetString(r.ReadBytes(4))
                Dim size As Integer = r.ReadInt32()
                If id = "data" Then
                    length = size
                    Exit Do
                End If
                Dim chunk As Byte() = r.ReadBytes(size + (size And 1))
                ' The fmt chunk holds the average bytes per second at offset 8.
                If id = "fmt " Then bytesPerSecond = BitConverter.ToInt32(chunk, 8)
            Loop
        End Sub

        ''' <summary>
        ''' The play position in bytes.
        ''' </summary>
        Private Function Position() As Integer
            If Not isPlaying Then Return startPosition
            Dim played As Long = startPosition + clock.ElapsedMilliseconds * bytesPerSecond \ 1000
            If isLooping Then Return CInt(played Mod Math.Max(length, 1))
            Return CInt(Math.Min(played, length))
        End Function

        Public ReadOnly Property Status() As BufferStatus
            Get
                Dim s As BufferStatus
                s.Playing = isPlaying AndAlso (isLooping OrElse Position() < length)
                Return s
            End Get
        End Property

        ''' <summary>
        ''' Plays from the current position, or from the start once the end was reached.
        ''' </summary>
        Public Sub Play(ByVal priority As Integer, ByVal flags As BufferPlayFlags)
            startPosition = Position()
            If startPosition >= length Then startPosition = 0
            isLooping = (flags And BufferPlayFlags.Looping) <> 0
            isPlaying = True
            clock.Restart()
        End Sub

        Public Sub [Stop]()
            startPosition = Position()
            isPlaying = False
        End Sub

        Public Sub SetCurrentPosition(ByVal newPosition As Integer)
            startPosition = newPosition
            clock.Restart()
        End Sub
    End Class

End Namespace

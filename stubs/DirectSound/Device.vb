' Stand-in for Managed DirectX's DirectSound Device, CooperativeLevel and BufferDescription: there is no sound device.
Imports System.Windows.Forms

Namespace Microsoft.DirectX.DirectSound

    Public Enum CooperativeLevel
        Normal = 1
    End Enum

    ''' <summary>
    ''' The sound device. Without hardware there is nothing to share, so the owner window is only taken.
    ''' </summary>
    Public Class Device
        Public Sub SetCooperativeLevel(ByVal owner As Control, ByVal level As CooperativeLevel)
        End Sub
    End Class

    ''' <summary>
    ''' How a buffer is made. The callers use the defaults, so it holds nothing.
    ''' </summary>
    Public Class BufferDescription
    End Class

End Namespace

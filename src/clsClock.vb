Namespace Alien
''' <summary>
''' Clase que implementa un reloj para controlar el tiempo del programa
''' </summary>
''' <remarks></remarks>
Public Class clsClock
    Dim WithEvents tmrClock As Timer

    Dim clockTick As Boolean

    ''' <summary>
    ''' Constructor de la clase
    ''' </summary>
    ''' <param name="tmr">timer</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal tmr As Timer)
        tmrClock = tmr
        ' The timer stays stopped until Start. While it is stopped, AwaitTick returns after a
        ' single pass.
        tmrClock.Stop()
        tmrClock.Interval = 50
    End Sub

    ''' <summary>
    ''' Cambiar el intervalo del reloj
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetTimer(ByVal msec As Integer)
        tmrClock.Interval = msec
    End Sub

    ''' <summary>
    ''' Arrancar el reloj
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Start()
        tmrClock.Start()
    End Sub

    ''' <summary>
    ''' Parar el reloj
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub [Stop]()
        tmrClock.Stop()
    End Sub

    ''' <summary>
    ''' The tick only raises a flag, which AwaitTick polls.
    ''' </summary>
    Private Sub tmrTick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrClock.Tick
        clockTick = True
    End Sub

    ''' <summary>
    ''' Permite procesar mensajes de windows y no 
    ''' consume tiempo de proc
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AwaitInstant()
        Application.DoEvents()
        System.Threading.Thread.Sleep(10)
    End Sub

    ''' <summary>
    ''' Espera un tick del reloj 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AwaitTick()
        ' Clearing the flag first means only a tick after this call counts. The loop also ends if
        ' the timer stops. It checks roughly every 10 ms, so it may return up to that late.
        clockTick = False
        Do
            Me.AwaitInstant()
        Loop While clockTick = False And tmrClock.Enabled = True
    End Sub

End Class
End Namespace

Imports System.Windows.Forms

Namespace Alien
''' <summary>
''' Clase que implementa el acceso a la lectura del teclado
''' </summary>
''' <remarks></remarks>
Public Class clsKeyboard
    'define constantes para todas las teclas, 
    'el nombre indica la tecla o teclas a las que hace
    'referencia
    Public Const KEYLEFT As Integer = &H25
    Public Const KEYRIGHT As Integer = &H27
    Public Const KEYUP As Integer = &H26
    Public Const KEYDOWN As Integer = &H28
    Public Const ESCAPE As Integer = &H1B
    Public Const ENTER As Integer = &HD
    Public Const SPACE As Integer = &H20

    ''' <summary>
    ''' The given form's key events are handled here. KeyPreview must be on, as in frmAlien, for
    ''' keys to arrive while a child control has focus.
    ''' </summary>
    Dim WithEvents frmKeyboard As Form

    ''' <summary>
    ''' There is one slot per key value from 0 to 255, and a larger key value is out of range.
    ''' </summary>
    Dim keyCodeArray(255) As Boolean
    Dim keyCodeLock(255) As Boolean
    Dim keyAscii As Char

    ''' <summary>
    ''' Constructor de la clase KeyBoard
    ''' </summary>
    ''' <param name="frm">Formulario Principal</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal frm As Form)
        frmKeyboard = frm
    End Sub

    ''' <summary>
    ''' Evento Tecla presionada
    ''' </summary>
    ''' <param name="sender">objeto que invoca el evento</param>
    ''' <param name="e">atributos del evento</param>
    ''' <remarks></remarks>
    Private Sub frmKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles frmKeyboard.KeyPress
        ' Only the last typed character is kept, and earlier ones not yet read by InKey are
        ' overwritten.
        keyAscii = e.KeyChar
    End Sub

    ''' <summary>
    ''' Resetea el estado de las teclas
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reset()
        ' ReDim gives fresh all-False arrays, which clears the locks as well.
        ReDim keyCodeArray(255)
        ReDim keyCodeLock(255)
        keyAscii = Nothing
    End Sub

    ''' <summary>
    ''' Resetea el estado de la tecla
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reset(ByVal code As Integer)
        ' Only the pressed flag is cleared and the lock stays. A held key therefore reads as not
        ' pressed until it is released and pressed again.
        keyCodeArray(code) = False
    End Sub


    Private Sub frmKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles frmKeyboard.KeyDown
        ' The lock makes a held key count once, because auto-repeat KeyDown events do nothing
        ' until KeyUp clears the lock.
        If keyCodeLock(e.KeyValue) = False Then
            keyCodeArray(e.KeyValue) = True
            keyCodeLock(e.KeyValue) = True
        End If
    End Sub

    Private Sub frmKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles frmKeyboard.KeyUp
        keyCodeArray(e.KeyValue) = False
        keyCodeLock(e.KeyValue) = False
    End Sub

    ''' <summary>
    ''' Retorna el ultimo caracter presionado
    ''' </summary>
    ''' <returns>El caracter escrito</returns>
    ''' <remarks></remarks>
    Public Function InKey() As Char
        ' Each character is returned once. With nothing typed, the result is the null character.
        InKey = keyAscii
        keyAscii = Nothing
    End Function

    ''' <summary>
    ''' Retorna si una tecla esta actualmente bajada
    ''' </summary>
    ''' <param name="scancode">codigo de la tecla</param>
    ''' <returns>Si está pulsada o no</returns>
    ''' <remarks></remarks>
    Public Function IsPressed(ByVal scancode As Integer) As Boolean
        IsPressed = keyCodeArray(scancode)
    End Function

End Class
End Namespace

Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace Alien
''' <summary>
''' Clase que implementa una pantalla de MSDOS
''' </summary>
''' <remarks></remarks>
Public Class clsScreen
    Implements IDisposable

    Dim picScreen As PictureBox
    Dim imgScreen As Bitmap
    Dim grpScreen As Graphics
    Dim fntScreen As Font
    Dim fntBrush As Brush
    Dim penScreen As Pen
    Dim brsScreen As Brush
    Dim dosBackColor As Integer = 0
    Dim dosForeColor As Integer = 7

    Public Const HTXT As Integer = 10 'alto caracter
    Public Const WTXT As Integer = 8 'ancho caracter

    Dim XCUR As Integer = 0
    Dim YCUR As Integer = 0

    ''' <summary>
    ''' Constructor de la clase
    ''' </summary>
    ''' <param name="picBox">Picture box que actúa como DOS</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal picBox As PictureBox)
        picScreen = picBox

        ' This Graphics only lends the screen resolution to the new bitmap and is released right
        ' after.
        Dim grpTemp As Graphics = picScreen.CreateGraphics

        ' The bitmap keeps the size the box has now, 640 by 480 in the designer. Width and Height
        ' read the box itself, so they no longer match the bitmap if the box is resized.
        imgScreen = New Bitmap(picScreen.Width, picScreen.Height, grpTemp)

        grpTemp.Dispose()

        grpScreen = Graphics.FromImage(imgScreen)

        grpScreen.CompositingMode = CompositingMode.SourceOver

        ' Any earlier image is detached from the box before it is disposed, so the box never
        ' paints a disposed image.
        If Not IsNothing(picScreen.Image) Then
            Dim bmpTemp As Image = picScreen.Image
            picScreen.Image = Nothing
            bmpTemp.Dispose()
        End If

        ' The box shows this bitmap directly, and drawing appears only after Update invalidates
        ' it.
        picScreen.Image = imgScreen

        fntScreen = New Font(FontFamily.GenericMonospace, HTXT)

        fntBrush = New SolidBrush(GetDOSColor(dosForeColor))
        penScreen = New Pen(GetDOSColor(dosForeColor))
        brsScreen = New SolidBrush(GetDOSColor(dosBackColor))
    End Sub

    Public ReadOnly Property Width()
        Get
            Return picScreen.Width
        End Get
    End Property

    Public ReadOnly Property Height()
        Get
            Return picScreen.Height
        End Get
    End Property

    Public Sub Dispose() Implements System.IDisposable.Dispose
        'libera recursos
        brsScreen.Dispose()
        penScreen.Dispose()
        fntScreen.Dispose()
        fntBrush.Dispose()
        grpScreen.Dispose()
        ' The box drops the bitmap before it is disposed, so it never repaints a disposed image.
        picScreen.Image = Nothing
        imgScreen.Dispose()
    End Sub

    ''' <summary>
    ''' Posiciona el cursor de escritura en la fila y columna especificada
    ''' </summary>
    ''' <param name="row">Fila</param>
    ''' <param name="column">Columna</param>
    ''' <remarks></remarks>
    Public Sub Locate(ByVal row As Integer, ByVal column As Integer)
        ' Rows and columns start at 1, and rows are twice HTXT, 20 pixels, apart. Row 3, column 5
        ' gives X = 32, Y = 40.
        XCUR = (column - 1) * WTXT
        YCUR = (row - 1) * 2 * HTXT

    End Sub

    ''' <summary>
    ''' Imprime un mensaje y actualiza la posición del cursor de escritura
    ''' </summary>
    ''' <param name="msg">Mensaje</param>
    ''' <remarks></remarks>
    Public Sub Print(ByVal msg As String, Optional ByVal flagStayOnLine As Boolean = False)
        grpScreen.DrawString(msg, fntScreen, fntBrush, XCUR, YCUR)
        If flagStayOnLine Then
            XCUR += WTXT * msg.Length
        Else
            XCUR = 0
            YCUR = YCUR + 2 * HTXT
        End If

    End Sub

    ''' <summary>
    ''' Borrar la pantalla
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Cls()
        ' Cls leaves the cursor where it was.
        grpScreen.Clear(GetDOSColor(dosBackColor))
    End Sub

    ''' <summary>
    ''' Fija el color del texto y el de background para las
    ''' posteriores impresiones y para borrar la pantalla
    ''' </summary>
    ''' <param name="forecol">Color del texto</param>
    ''' <param name="backcol">Color de background</param>
    ''' <remarks></remarks>
    Public Sub SetColor(ByVal forecol As Integer, ByVal backcol As Integer)
        dosForeColor = forecol
        dosBackColor = backcol
        ' The old brushes and pen are disposed before being replaced. The new colours apply only
        ' to later Print and Cls calls.
        fntBrush.Dispose()
        penScreen.Dispose()
        brsScreen.Dispose()
        fntBrush = New SolidBrush(GetDOSColor(dosForeColor))
        penScreen = New Pen(GetDOSColor(dosForeColor))
        brsScreen = New SolidBrush(GetDOSColor(dosBackColor))
    End Sub

    ''' <summary>
    ''' Pinta una linea
    ''' </summary>
    ''' <param name="x1">coord Inicial X</param>
    ''' <param name="y1">coord Inicial Y</param>
    ''' <param name="x2">coord Final X</param>
    ''' <param name="y2">coord Final Y</param>
    ''' <param name="col">Color</param>
    ''' <remarks></remarks>
    Public Sub Line(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal col As Integer)
        ' Line and BoxFilled take their own colour and leave the current colours untouched.
        Dim penLine As New Pen(GetDOSColor(col))
        grpScreen.DrawLine(penLine, x1, y1, x2, y2)
        penLine.Dispose()
    End Sub

    ''' <summary>
    ''' Pinta un rectangulo relleno de un color
    ''' </summary>
    ''' <param name="x1">coord X esquina superior izquierda</param>
    ''' <param name="y1">coord Y esquina superior izquierda</param>
    ''' <param name="w">ancho</param>
    ''' <param name="h">alto</param>
    ''' <param name="col">color de relleno</param>
    ''' <remarks></remarks>
    Public Sub BoxFilled(ByVal x1 As Integer, ByVal y1 As Integer, ByVal w As Integer, ByVal h As Integer, ByVal col As Integer)
        Dim brFill As New SolidBrush(GetDOSColor(col))

        grpScreen.FillRectangle(brFill, x1, y1, w, h)
        brFill.Dispose()
    End Sub

    ''' <summary>
    ''' Pinta una imagen sin realizar escalado
    ''' </summary>
    ''' <param name="x">coord destino X</param>
    ''' <param name="y">coord destino Y</param>
    ''' <param name="img">imagen</param>
    ''' <remarks></remarks>
    Public Sub PutImage(ByVal x As Integer, ByVal y As Integer, ByVal img As Bitmap)
        grpScreen.DrawImageUnscaled(img, x, y)
    End Sub

    ''' <summary>
    ''' Actualiza la pantalla y pasa el control al sistema operativo
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Update()
        ' Invalidate only queues a repaint. DoEvents lets it run and lets key and timer events in
        ' while the game loop holds the thread.
        picScreen.Invalidate()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Only 0 to 15 are mapped. Any other value matches no case and returns an empty Color, which
    ''' is fully transparent.
    ''' </summary>
    Private Function GetDOSColor(ByVal b As Integer) As Color
        Select Case b
            Case 0
                Return Color.FromArgb(0, 0, 0)
            Case 1
                Return Color.FromArgb(0, 0, 170)
            Case 2
                Return Color.FromArgb(0, 170, 0)
            Case 3
                Return Color.FromArgb(0, 170, 170)
            Case 4
                Return Color.FromArgb(170, 0, 0)
            Case 5
                Return Color.FromArgb(170, 0, 170)
            Case 6
                Return Color.FromArgb(170, 85, 0)
            Case 7
                Return Color.FromArgb(170, 170, 170)
            Case 8
                Return Color.FromArgb(85, 85, 85)
            Case 9
                Return Color.FromArgb(85, 85, 255)
            Case 10
                Return Color.FromArgb(85, 255, 85)
            Case 11
                Return Color.FromArgb(85, 255, 255)
            Case 12
                Return Color.FromArgb(255, 85, 85)
            Case 13
                Return Color.FromArgb(255, 85, 255)
            Case 14
                Return Color.FromArgb(255, 255, 85)
            Case 15
                Return Color.FromArgb(255, 255, 255)
        End Select
    End Function

    Public Sub BigMessage(ByVal msg As String)
        Dim sizeFuente As Integer = 20
        Dim fontGrande As New Font(FontFamily.GenericMonospace, sizeFuente)
        Dim brushRojo As New SolidBrush(GetDOSColor(12))
        ' Centring assumes each glyph is 0.8 times the font size wide. On a 640 by 480 box with a
        ' 9-character message, y = (480 - 40) \ 2 = 220 and x = (640 - 144) \ 2 = 248.
        Dim y As Integer = (Height - (sizeFuente * 2)) \ 2
        Dim x As Integer = (Width - (sizeFuente * msg.Length * 0.8)) \ 2
        grpScreen.DrawString(msg, fontGrande, brushRojo, x, y)
        fontGrande.Dispose()
        brushRojo.Dispose()

        ' Update shows the message at once and also handles pending window messages.
        Update()
    End Sub

End Class
End Namespace

' Holds a rectangle's size, position, velocity and per-frame state flags, plus a bounding-box
' overlap test.
Option Strict On
Option Explicit On 

Namespace Alien
Public Class clsSprite
    Public dimx, dimy As Integer
    Public posx, posy As Integer
    Public vely As Integer
    Public velx As Integer
    Public image As Bitmap
    Public isExploding, isFiring, isBombing, isShielded, isLanded, isUsed As Boolean

    Public Sub New(ByVal img As Bitmap)
        image = img
        dimx = img.Width
        dimy = img.Height()
    End Sub

    Public Sub New(ByVal dx As Integer, ByVal dy As Integer)
        dimx = dx
        dimy = dy
        image = Nothing
    End Sub

    Public Sub New()
        image = Nothing
    End Sub

    ''' <summary>
    ''' Requires overlap beyond the edge pixel on each axis. A sprite at x 0 and one at x 9, both 10
    ''' wide, share only column 9 and do not hit; moved to x 8, they do.
    ''' </summary>
    Public Function HitTest(ByVal you As clsSprite) As Boolean
        If IsNothing(you) Then Return False
        Return (posx < you.posx + you.dimx - 1 AndAlso me.posx + me.dimx - 1 > you.posx AndAlso posy < you.posy + you.dimy - 1 AndAlso me.posy + me.dimy - 1 > you.posy)
    End Function
End Class
End Namespace

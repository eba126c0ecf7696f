' Handles the player's tank and its bullets each frame. MuoviSprite moves the bullets up, reads
' the keyboard to quit, pause, move, shield and fire, and respawns a lost tank.
' ControllaCollisioni flags alien bombs and bullets that reach the tank, and VisualizzaSprite
' draws the tank and bullets and acts on those flags. Tank is Nothing between losing a tank and
' respawning it, and the alien command reads it to decide whether aliens may attack. ImpostaNemici
' must run before MuoviSprite or ControllaCollisioni, which both read the alien pools.
Option Explicit On 

Namespace Alien
Public Class clsEarthlingCommand
    Private Const MAXBULLETNUM As Integer = 20
    Private Const BULLETDIMX As Integer = 2
    Private Const BULLETDIMY As Integer = 8
    Private Const BULLETVELY As Integer = 16
    Private Const BULLETCOLOR As Integer = 15
    Public Score As Integer = 0
    Public NumTanks As Integer = 3
    Public Tank As clsSprite
    Public Bullets(MAXBULLETNUM) As clsSprite
    Private SpaceWidth As Integer
    Private SpaceHeight As Integer
    Private TankImage As Bitmap
    Private ShieldImage As Bitmap
    Private ExplodeImage As Bitmap
    Private Const TANKSPEED As Integer = 8
    Private frmGame As frmAlien
    Private scrGame As clsScreen
    Private cmdAlieni As clsAlienCommand

    Public Sub New(ByVal frmwin As frmAlien, ByVal clsscr As clsScreen, ByVal grdhgt As Integer)
        frmGame = frmwin
        scrGame = clsscr
        TankImage = DirectCast(frmwin.picTank.Image, Bitmap)
        ShieldImage = DirectCast(frmwin.picShield.Image, Bitmap)
        ExplodeImage = DirectCast(frmwin.picExplode.Image, Bitmap)
        SpaceWidth = CInt(clsscr.Width)
        SpaceHeight = CInt(clsscr.Height - grdhgt)
    End Sub

    Public Sub ImpostaNemici(ByVal cmd As clsAlienCommand)
        cmdAlieni = cmd
    End Sub


    ''' <summary>
    ''' Clears the bullet pool. A new tank is placed centred on the ground only when none survives
    ''' and tanks remain, so a tank still alive at the end of a level keeps its position.
    ''' </summary>
    Public Sub PrepareNewLevel()
        ReDim Bullets(MAXBULLETNUM)
        If IsNothing(Tank) Then
            If NumTanks > 0 Then
                Tank = New clsSprite(TankImage)
                Tank.posx = (SpaceWidth - Tank.dimx) \ 2
                Tank.posy = SpaceHeight - Tank.dimy
                Tank.velx = TANKSPEED
            End If
        End If
    End Sub

    Public Sub MuoviSprite(ByVal keyb As clsKeyboard, ByRef esc As Boolean)
        Dim b As clsSprite
        Dim i, e2, e1 As Integer

        ' Proietto del tank
        For i = 0 To Bullets.Length - 1
            b = Bullets(i)
            If Not IsNothing(b) Then
                ' Tank bullets move up by vely and are freed once fully above the top edge, that
                ' is when posy is at most -dimy.
                b.posy = b.posy - b.vely
                If b.posy <= -b.dimy Then Bullets(i) = Nothing
            End If
        Next i

        esc = False
        ' Escape is reset after being read, so one press reports esc only once.
        If keyb.IsPressed(Keys.Escape) Then
            keyb.Reset(Keys.Escape)
            esc = True
        End If
        If keyb.IsPressed(Keys.Space) Then mainAlien.PauseGame()

        ' Tank
        If IsNothing(Tank) Then
            ' A lost tank respawns in the centre only while tanks remain and no alien bullet or
            ' bomb is in flight. Each search loop finishes with its index equal to the array
            ' length only when every slot is empty.
            If NumTanks > 0 Then
                For i = 0 To cmdAlieni.Bullets.Length - 1
                    If Not IsNothing(cmdAlieni.Bullets(i)) Then Exit For
                Next i
                If i = cmdAlieni.Bullets.Length Then
                    For e1 = 0 To cmdAlieni.Bombs.Length - 1
                        If Not IsNothing(cmdAlieni.Bombs(e1)) Then Exit For
                    Next e1
                    If e1 = cmdAlieni.Bombs.Length Then
                        Tank = New clsSprite(TankImage)
                        Tank.posx = (SpaceWidth - Tank.dimx) \ 2
                        Tank.posy = SpaceHeight - Tank.dimy
                        Tank.velx = TANKSPEED
                    End If
                End If
            End If
        Else
            ' Left and Right move the tank by its speed, clamped to the field. The shield is on
            ' only in frames where Down is held.
            If keyb.IsPressed(Keys.Left) Then Tank.posx = Math.Max(0, Tank.posx - Tank.velx)
            If keyb.IsPressed(Keys.Right) Then Tank.posx = Math.Min(SpaceWidth - Tank.dimx, Tank.posx + Tank.velx)
            Tank.isShielded = False
            If keyb.IsPressed(Keys.Down) Then Tank.isShielded = True
            Tank.isFiring = False
            ' Up is reset so that each press fires at most one bullet. A shielded tank cannot
            ' fire, and when the pool is full the shot is not fired.
            If keyb.IsPressed(Keys.Up) Then
                keyb.Reset(Keys.Up)
                If Not Tank.isShielded Then
                    For e2 = 0 To Bullets.Length - 1
                        b = Bullets(e2)
                        If IsNothing(b) Then
                            b = New clsSprite
                            b.dimx = BULLETDIMX
                            b.dimy = BULLETDIMY
                            b.posx = Tank.posx + (Tank.dimx - b.dimx) \ 2
                            b.posy = Tank.posy - b.dimy
                            b.velx = 0
                            b.vely = BULLETVELY
                            Bullets(e2) = b
                            Tank.isFiring = True
                            Exit For
                        End If
                    Next e2
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks bombs first, then bullets. A shielded tank marks the projectile as exploding and
    ''' used, so the alien side draws a burned mark and frees it. An unshielded hit marks the
    ''' projectile used, flags the tank as exploding and stops the scan. Bullets are skipped once
    ''' the tank is exploding.
    ''' </summary>
    Public Sub ControllaCollisioni()
        Dim cb As clsSprite

        ' Controlla collisioni con il tank 
        If Not IsNothing(Tank) Then
            ' con le bombe aliene
            For Each cb In cmdAlieni.Bombs
                If Tank.HitTest(cb) Then
                    If Tank.isShielded Then
                        cb.isExploding = True
                        cb.isUsed = True
                    Else
                        cb.isUsed = True
                        Tank.isExploding = True
                        Exit For
                    End If
                End If
            Next cb
            ' con i proiettili alieni
            If Not Tank.isExploding Then
                For Each cb In cmdAlieni.Bullets
                    If Tank.HitTest(cb) Then
                        If Tank.isShielded Then
                            cb.isExploding = True
                            cb.isUsed = True
                        Else
                            cb.isUsed = True
                            Tank.isExploding = True
                            Exit For
                        End If
                    End If
                Next cb
            End If
        End If

    End Sub

    ''' <summary>
    ''' An exploding tank is drawn as an explosion, set to Nothing and costs one of NumTanks, and
    ''' MuoviSprite respawns it later. A shielded tank is drawn with the shield on top and reports
    ''' the shield sound. Used bullets are freed without being drawn.
    ''' </summary>
    Public Sub VisualizzaSprite(ByRef mySound As mainAlien.enumSound)
        Dim b As clsSprite
        Dim i As Integer
        Dim x, y As Integer

        mySound = mainAlien.enumSound.SNDNONE
        If Not IsNothing(Tank) Then
            If Tank.isExploding Then
                mySound = mainAlien.enumSound.SNDEXPLODE
                x = Tank.posx + (Tank.dimx - ExplodeImage.Width) \ 2
                y = Tank.posy + (Tank.dimy - ExplodeImage.Height) \ 2
                scrGame.PutImage(x, y, ExplodeImage)
                Tank = Nothing
                NumTanks = NumTanks - 1
            Else
                If Tank.isShielded Then
                    mySound = mainAlien.enumSound.SNDSHIELD
                    scrGame.PutImage(Tank.posx, Tank.posy, TankImage)
                    scrGame.PutImage(Tank.posx, Tank.posy, ShieldImage)
                Else
                    scrGame.PutImage(Tank.posx, Tank.posy, TankImage)
                    If Tank.isFiring Then mySound = mainAlien.enumSound.SNDFIRE
                End If
            End If
        End If

        ' Proietto del tank
        For i = 0 To Bullets.Length - 1
            b = Bullets(i)
            If Not IsNothing(b) Then
                If b.isUsed Then
                    Bullets(i) = Nothing
                Else
                    scrGame.BoxFilled(b.posx, b.posy, b.dimx, b.dimy, BULLETCOLOR)
                End If
            End If
        Next i
    End Sub

End Class
End Namespace

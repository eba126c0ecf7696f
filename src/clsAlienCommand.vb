' Drives the alien side of each frame. MuoviSprite moves the bombs, ships, cruiser bullets,
' cruisers and raider, and spawns new ones on random timers. ControllaCollisioni flags the
' cruisers, raider and ships hit by the tank's bullets. VisualizzaSprite draws everything, then
' frees whatever is flagged as exploding or used and updates the kill count and the earthling
' score. The sprite arrays are slot pools in which Nothing marks a free slot, and the Gap fields
' are frame counters checked against thresholds. ImpostaNemici must run before MuoviSprite,
' because spawning and firing read the tank held by the earthling command.
Option Explicit On 

Namespace Alien
Public Class clsAlienCommand
    ''' <summary>
    ''' VB array bounds are upper indices, so each pool below has one slot more than its constant.
    ''' For ships and cruisers the MAX constant is also the cap on how many can be alive at once.
    ''' </summary>
    Public Const MAXSHIPNUM As Integer = 4
    Public Const MAXCRUISERNUM As Integer = 4
    Public Const MAXBULLETNUM As Integer = 20
    Public Const MAXBOMBNUM As Integer = 20
    ''' <summary>
    ''' Number of ships spawned per level. Once ShipDown reaches it, cruisers and the raider stop
    ''' spawning and fly away upward. It is also the starting bomb interval in frames.
    ''' </summary>
    Public Const SHIPPERLEVEL As Integer = 25
    Public Const MAXLEVELNUM As Integer = 10
    ''' <summary>
    ''' Lowest y a cruiser may reach, since cruisers bounce vertically between 0 and this line.
    ''' </summary>
    Public Const MAXCRUISERLINE As Integer = 267
    Private Const BOMBDIMX As Integer = 6
    Private Const BOMBDIMY As Integer = 6
    Private Const MINSHIPGAP As Integer = 20
    Private Const MINCRUISERGAP As Integer = 20
    Private Const MAXCRUISERSPEEDX As Integer = 8
    Private Const MAXCRUISERSPEEDY As Integer = 5
    Private Const ALIENSPERSHIP As Integer = 100
    Private Const ALIENSPERRAIDER As Integer = 10
    Private Const ALIENSPERCRUISER As Integer = 1
    Private Const SCOREPERSHIP As Integer = 150
    Private Const SCOREPERRAIDER As Integer = 100
    Private Const SCOREPERCRUISER As Integer = 50
    Private Const BULLETDIMX As Integer = 2
    Private Const BULLETDIMY As Integer = 8
    Private Const BULLETVELY As Integer = 16
    Private Const BULLETCOLOR As Integer = &HD
    Private Const BOMBCOLOR As Integer = &HC
    Private Const BURNEDCOLOR As Integer = 15
    ''' <summary>
    ''' PrepareNewLevel increments this before play, so the first level is 1.
    ''' </summary>
    Public Level As Integer = 0
    Public NumAlienDead As Integer = 0
    Public Ships(MAXSHIPNUM) As clsSprite
    Public Cruisers(MAXCRUISERNUM) As clsSprite
    Public Bullets(MAXBULLETNUM) As clsSprite
    Public Bombs(MAXBOMBNUM) As clsSprite
    Public Raider As clsSprite
    Public ShipGap As Integer = 0
    ''' <summary>
    ''' Ships are removed only when they explode, so ShipGenerated minus ShipDown is the number of
    ''' ships currently alive.
    ''' </summary>
    Public ShipGenerated As Integer = 0
    Public ShipDown As Integer = 0
    Public BombGap As Integer = 0
    Public CruiserGap As Integer = 0
    Public CruiserNum As Integer = 0
    Public BulletGap As Integer = 0
    Public RaiderGap As Integer = 0
    ''' <summary>
    ''' Set when a ship or the raider reaches the ground. Nothing here clears it, and while it is
    ''' set ships stop bombing.
    ''' </summary>
    Public FlagLanded As Boolean
    Private SpaceWidth, SpaceHeight As Integer
    Private FlagEndLevel As Boolean
    Private MaxBombGap, MaxBulletGap, MaxRaiderGap As Integer
    Private ShipImage, CruiserImage, RaiderImage, ExplodeImage As Bitmap
    Private frmGame As frmAlien
    Private scrGame As clsScreen
    Private cmdTerrestri As clsEarthlingCommand

    Public Sub New(ByVal frmwin As frmAlien, ByVal clsscr As clsScreen, ByVal grdhgt As Integer)
        frmGame = frmwin
        scrGame = clsscr
        ShipImage = DirectCast(frmwin.picShip.Image, Bitmap)
        CruiserImage = DirectCast(frmwin.picCruiser.Image, Bitmap)
        RaiderImage = DirectCast(frmwin.picRaider.Image, Bitmap)
        ExplodeImage = DirectCast(frmwin.picExplode.Image, Bitmap)
        SpaceWidth = CInt(clsscr.Width)
        ' Height excludes the ground strip of height grdhgt, so SpaceHeight is the y of the ground
        ' surface.
        SpaceHeight = CInt(clsscr.Height - grdhgt)
    End Sub

    ''' <summary>
    ''' Must be called before MuoviSprite and VisualizzaSprite, which both dereference the stored
    ''' command.
    ''' </summary>
    Public Sub ImpostaNemici(ByVal cmd As clsEarthlingCommand)
        cmdTerrestri = cmd
    End Sub

    ''' <summary>
    ''' Starts the next level with empty pools, no raider and every spawn and fire counter at zero.
    ''' FlagLanded, NumAlienDead and MaxRaiderGap carry over from the previous level.
    ''' </summary>
    Public Sub PrepareNewLevel()

        Level = Level + 1
        ReDim Ships(MAXSHIPNUM)
        ReDim Bombs(MAXBOMBNUM)
        ReDim Cruisers(MAXCRUISERNUM)
        ReDim Bullets(MAXBULLETNUM)
        Raider = Nothing

        MaxBombGap = SHIPPERLEVEL
        MaxBulletGap = 20
        ' Cruiser fire interval shrinks with the level: 20 frames through level 3, 15 for levels 4
        ' to 8, 10 for level 9, and 5 from level 10 on.
        If Level > 3 Then MaxBulletGap = 15
        If Level > 8 Then MaxBulletGap = 10
        If Level > 9 Then MaxBulletGap = 5

        ShipGenerated = 0
        ShipDown = 0
        ShipGap = 0
        BombGap = 0
        CruiserGap = 0
        BulletGap = 0
        RaiderGap = 0
        CruiserNum = 0
    End Sub

    Public Sub MuoviSprite()
        Dim f, b As clsSprite
        Dim i, e, j1, ic, ibomb, i3, irait, ibar As Integer

        ' Funzione bombe
        For i = 0 To Bombs.Length - 1
            b = Bombs(i)
            If Not IsNothing(b) Then
                ' A bomb that was clamped onto the ground line on the previous frame is removed
                ' now, so it is drawn for exactly one frame at ground level.
                If b.posy = SpaceHeight - b.dimy \ 2 Then
                    Bombs(i) = Nothing
                Else
                    b.posx = b.posx + b.velx
                    ' Gravity adds 1 to the fall speed every frame. A bomb released with vely 1
                    ' then moves 2, 3, 4 pixels down on the following frames.
                    b.vely = b.vely + 1
                    b.posy = b.posy + b.vely
                    If b.posy > SpaceHeight - b.dimy \ 2 Then b.posy = SpaceHeight - b.dimy \ 2
                End If
            End If
        Next i

        ' Movimento delle navi e dipartita
        For i3 = 0 To Ships.Length - 1
            f = Ships(i3)
            If Not IsNothing(f) Then
                f.posx = f.posx + f.velx
                f.posy = f.posy + f.vely
                ' Horizontal bounce: reverse the velocity and step back once, cancelling the move
                ' that left the field.
                If f.posx < 0 Or f.posx > SpaceWidth - f.dimx Then
                    f.velx = -f.velx
                    f.posx = f.posx + f.velx
                End If
                ' A ship touching the ground is pinned there but keeps moving sideways. Its
                ' landing sets FlagLanded.
                If f.posy >= SpaceHeight - f.dimy Then
                    f.posy = SpaceHeight - f.dimy
                    f.isLanded = True
                    FlagLanded = True
                End If
            End If
        Next i3

        ' Generazione delle navi
        ShipGap = ShipGap + 1
        ' A ship spawns only if fewer than 25 have been made this level, at least 20 frames have
        ' passed since the last spawn, fewer than 4 are alive, and a 10% roll succeeds. It enters
        ' at the top from a random side, moving inward at 4 to 7 px per frame and falling 1 px per
        ' frame, or 2 above level 5.
        If ShipGenerated < SHIPPERLEVEL And ShipGap >= MINSHIPGAP And ShipGenerated - ShipDown < MAXSHIPNUM And Rnd() >= 0.9 Then
            For ic = 0 To Ships.Length - 1
                f = Ships(ic)
                If IsNothing(f) Then
                    f = New clsSprite(ShipImage)
                    f.posy = 0
                    f.vely = 1
                    If Level > 5 Then f.vely = 2
                    If Rnd() > 0.5 Then
                        f.posx = 0
                        f.velx = CInt(Int(Rnd() * 4) + 4)
                    Else
                        f.posx = SpaceWidth - f.dimx
                        f.velx = CInt(-(Int(Rnd() * 4) + 4))
                    End If
                    Ships(ic) = f
                    ShipGap = 0
                    ShipGenerated = ShipGenerated + 1
                    Exit For
                End If
            Next ic
        End If

        ' Le navi bombardano .....
        For ic = 0 To Ships.Length - 1
            ' isBombing is cleared every frame so that VisualizzaSprite signals the bomb sound
            ' only on the frame a bomb is actually dropped.
            If Not IsNothing(Ships(ic)) Then
                Ships(ic).isBombing = False
            End If
        Next ic
        BombGap = BombGap + 1
        ' Bombing starts only after at least one ship has been shot down, and stops once anything
        ' has landed or the tank is gone. ibomb picks the n-th live ship, with ibar counting
        ' occupied slots: with ships in slots 1 and 3 and ibomb = 1, the ship in slot 3 drops.
        ' BombGap resets even when no bomb slot is free.
        If Not FlagLanded And Not IsNothing(cmdTerrestri.Tank) And ShipGenerated > ShipDown And ShipDown > 0 And BombGap > MaxBombGap Then
            ibomb = CInt(Int(Rnd() * (ShipGenerated - ShipDown)))
            ibar = 0
            For ic = 0 To Ships.Length - 1
                f = Ships(ic)
                If Not IsNothing(f) Then
                    If ibar = ibomb Then
                        For j1 = 0 To Bombs.Length - 1
                            b = Bombs(j1)
                            If IsNothing(b) Then
                                b = New clsSprite
                                b.dimx = BOMBDIMX
                                b.dimy = BOMBDIMY
                                ' The bomb starts centred under the ship and inherits the ship's
                                ' velocity.
                                b.posx = f.posx + (f.dimx - b.dimx) \ 2
                                b.posy = f.posy + f.dimy
                                b.velx = f.velx
                                b.vely = f.vely
                                Bombs(j1) = b
                                f.isBombing = True
                                Exit For
                            End If
                        Next j1
                        Exit For
                    End If
                    ibar = ibar + 1
                End If
            Next ic
            BombGap = 0
        End If

        ' Movimento dei proiettili
        For ic = 0 To Bullets.Length - 1
            b = Bullets(ic)
            If Not IsNothing(b) Then
                b.posy = b.posy + b.vely
                ' A bullet is freed once its top passes below the ground line.
                If b.posy > SpaceHeight Then Bullets(ic) = Nothing
            End If
        Next ic


        ' movimento dell'incrociatore
        For ic = 0 To Cruisers.Length - 1
            f = Cruisers(ic)
            If Not IsNothing(f) Then
                f.posx = f.posx + f.velx
                If f.posx < 0 Or f.posx > SpaceWidth - f.dimx Then
                    f.velx = -f.velx
                    ' The bounce steps twice, once to cancel the outward move and once in the new
                    ' direction. For example, posx 2 with velx -5 reaches -3; velx then becomes 5
                    ' and posx becomes 7.
                    f.posx = f.posx + f.velx + f.velx
                End If
                ' While the level is in play, cruisers bounce within the vertical band. Their
                ' velocities also random-walk by -1, 0 or +1 each frame, clamped to plus or minus
                ' 8 horizontally and plus or minus 5 vertically.
                If ShipDown < SHIPPERLEVEL Then
                    f.posy = f.posy + f.vely
                    If f.posy < 0 Or f.posy > MAXCRUISERLINE Then
                        f.vely = -f.vely
                        f.posy = f.posy + f.vely + f.vely
                    End If
                    f.velx = f.velx + CInt(Int(Rnd() * 3) - 1)
                    f.velx = Math.Max(f.velx, -MAXCRUISERSPEEDX)
                    f.velx = Math.Min(f.velx, MAXCRUISERSPEEDX)
                    f.vely = f.vely + CInt(Int(Rnd() * 3) - 1)
                    f.vely = Math.Max(f.vely, -MAXCRUISERSPEEDY)
                    f.vely = Math.Min(f.vely, MAXCRUISERSPEEDY)
                Else
                    ' Once all 25 ships are down, cruisers rise at 4 px per frame. Each frees its
                    ' slot and lowers CruiserNum when it is fully above the top edge.
                    f.vely = -4
                    f.posy = f.posy + f.vely
                    If f.posy <= -f.dimy Then
                        Cruisers(ic) = Nothing
                        CruiserNum = CruiserNum - 1
                    End If
                End If
            End If
        Next ic

        ' Generazione degli incrociatori
        If Not Level = 1 And Not Level = 6 And ShipDown < SHIPPERLEVEL Then
            CruiserGap = CruiserGap + 1
            If CruiserGap >= MINCRUISERGAP And CruiserNum < MAXCRUISERNUM And Rnd() > 0.9 Then
                ' This scans all 5 slots, while the CruiserNum check above keeps at most 4 alive.
                For e = 0 To MAXCRUISERNUM
                    f = Cruisers(e)
                    If IsNothing(f) Then
                        f = New clsSprite(CruiserImage)
                        If Rnd() < 0.5 Then
                            f.posx = 0
                            f.velx = CInt(Int(Rnd() * 5) + 4)
                        Else
                            f.posx = SpaceWidth - f.dimx
                            f.velx = CInt(-(Int(Rnd() * 5) + 4))
                        End If
                        If Rnd() < 0.5 Then
                            f.posy = 0
                            f.vely = CInt(Int(Rnd() * 4) + 2)
                        Else
                            f.posy = MAXCRUISERLINE
                            f.vely = CInt(-(Int(Rnd() * 4) + 2))
                        End If
                        Cruisers(e) = f
                        CruiserNum = CruiserNum + 1
                        CruiserGap = 0
                        Exit For
                    End If
                Next e
            End If
        End If

        ' Gli incrociatori sparano .....
        For ic = 0 To Cruisers.Length - 1
            If Not IsNothing(Cruisers(ic)) Then
                Cruisers(ic).isFiring = False
            End If
        Next ic
        ' BulletGap advances only while cruisers may fire. It is reset only when a bullet is
        ' actually placed, so with the pool full the shot is retried on the next frame. The firing
        ' cruiser is chosen the same way as the bombing ship, by counting live slots.
        If Not Level = 1 And Not Level = 6 And ShipDown < SHIPPERLEVEL And Not IsNothing(cmdTerrestri.Tank) And CruiserNum > 0 Then
            BulletGap = BulletGap + 1
            If BulletGap > MaxBulletGap Then
                irait = CInt(Int(Rnd() * CruiserNum))
                ibar = 0
                For ic = 0 To Cruisers.Length - 1
                    f = Cruisers(ic)
                    If Not IsNothing(f) Then
                        If ibar = irait Then
                            For j1 = 0 To Bullets.Length - 1
                                b = Bullets(j1)
                                If IsNothing(b) Then
                                    b = New clsSprite
                                    b.dimx = BULLETDIMX
                                    b.dimy = BULLETDIMY
                                    b.posx = f.posx + (f.dimx - b.dimx) \ 2
                                    b.posy = f.posy + f.dimy
                                    b.velx = 0
                                    ' Cruiser bullets fall straight down at 16 px per frame from
                                    ' the cruiser's bottom centre.
                                    b.vely = BULLETVELY
                                    Bullets(j1) = b
                                    BulletGap = 0
                                    f.isFiring = True
                                    Exit For
                                End If
                            Next j1
                            Exit For
                        End If
                        ibar = ibar + 1
                    End If
                Next ic
            End If
        End If

        ' movimento dell'intruso
        If Not IsNothing(Raider) Then
            If ShipDown < SHIPPERLEVEL Then
                Raider.posy = Raider.posy + Raider.vely
                If Raider.posy >= SpaceHeight - Raider.dimy Then
                    Raider.posy = SpaceHeight - Raider.dimy
                    Raider.isLanded = True
                    FlagLanded = True
                End If
            Else
                If Raider.posy < -Raider.dimy Then
                    Raider = Nothing
                Else
                    Raider.vely = -4
                    Raider.posy = Raider.posy + Raider.vely
                End If
            End If
        End If

        ' Generazione dell'intruso
        If (Level - 1) Mod 5 > 1 And Not IsNothing(cmdTerrestri.Tank) And IsNothing(Raider) And ShipDown < SHIPPERLEVEL Then
            RaiderGap = RaiderGap + 1
            If RaiderGap >= MaxRaiderGap Then
                Raider = New clsSprite(RaiderImage)
                ' The random x keeps the raider fully inside the field width.
                Raider.posx = CInt(Int(Rnd() * (SpaceWidth - Raider.dimx)))
                Raider.posy = 0
                Raider.vely = Math.Min(Level - 1, 4)
                MaxRaiderGap = 300 \ Math.Min(Level - 1, 4) + 1
                RaiderGap = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Flags targets hit by each live tank bullet. Every overlapping cruiser, the raider and every
    ''' overlapping ship get isExploding, and the bullet gets isUsed, so one bullet can destroy
    ''' several targets in the same frame. Empty slots and a missing raider are passed over because
    ''' HitTest returns False for Nothing.
    ''' </summary>
    Public Sub ControllaCollisioni()
        Dim ct As clsSprite
        Dim cr As clsSprite
        Dim cs As clsSprite

        ' Controlla collisioni con il tank 
        For Each ct In cmdTerrestri.Bullets
            If Not IsNothing(ct) Then
                ' con gli incrociatori
                For Each cr In Cruisers
                    If ct.HitTest(cr) Then
                        cr.isExploding = True
                        ct.isUsed = True
                    End If
                Next cr
                ' con il raider
                If ct.HitTest(Raider) Then
                    Raider.isExploding = True
                    ct.isUsed = True
                End If
                ' con le navi 
                For Each cs In Ships
                    If ct.HitTest(cs) Then
                        cs.isExploding = True
                        ct.isUsed = True
                    End If
                Next cs
            End If
        Next ct

    End Sub

    ''' <summary>
    ''' Draws the alien side and acts on the collision flags. Exploding craft are drawn as an
    ''' explosion, freed, and credited to NumAlienDead and the tank's score. Used bombs and bullets
    ''' are freed. mySound reports the frame's sound: an explosion overrides anything else, while
    ''' bomb or fire is set only when the current value is lower in the enumeration.
    ''' </summary>
    Public Sub VisualizzaSprite(ByRef mySound As mainAlien.enumSound)
        Dim f As clsSprite
        Dim b As clsSprite
        Dim c As clsSprite
        Dim d As clsSprite
        Dim i, j, x, y As Integer

        ' Navi
        mySound = mainAlien.enumSound.SNDNONE
        For i = 0 To Ships.Length - 1
            f = Ships(i)
            If Not IsNothing(f) Then
                If f.isExploding Then
                    mySound = mainAlien.enumSound.SNDEXPLODE
                    ' Centres the explosion on the craft. For example, a 32 px wide ship with a 40
                    ' px wide explosion image gives an offset of -4.
                    x = f.posx + (f.dimx - ExplodeImage.Width) \ 2
                    y = f.posy + (f.dimy - ExplodeImage.Height) \ 2
                    scrGame.PutImage(x, y, ExplodeImage)
                    Ships(i) = Nothing
                    ShipDown = ShipDown + 1
                    ' Each ship destroyed shortens the bomb interval by one frame, floored at 0,
                    ' so bombing speeds up as the level goes on.
                    MaxBombGap = Math.Max(MaxBombGap - 1, 0)
                    NumAlienDead = NumAlienDead + ALIENSPERSHIP
                    cmdTerrestri.Score = cmdTerrestri.Score + SCOREPERSHIP
                Else
                    scrGame.PutImage(f.posx, f.posy, ShipImage)
                    If f.isBombing Then
                        If mySound < mainAlien.enumSound.SNDBOMB Then mySound = mainAlien.enumSound.SNDBOMB
                    End If
                End If
            End If
        Next i

        ' Bombe aliene
        For i = 0 To Bombs.Length - 1
            b = Bombs(i)
            If Not IsNothing(b) Then
                If b.isUsed Then
                    ' A bomb stopped by the shield has isExploding set by the earthling command,
                    ' and leaves a burned box resting on the tank's top edge.
                    If b.isExploding Then scrGame.BoxFilled(b.posx, cmdTerrestri.Tank.posy - b.dimy, b.dimx, b.dimy, BURNEDCOLOR)
                    Bombs(i) = Nothing
                Else
                    scrGame.BoxFilled(b.posx, b.posy, b.dimx, b.dimy, BOMBCOLOR)
                End If
            End If
        Next i

        ' Raider
        If Not IsNothing(Raider) Then
            If Raider.isExploding Then
                mySound = mainAlien.enumSound.SNDEXPLODE
                x = Raider.posx + (Raider.dimx - ExplodeImage.Width) \ 2
                y = Raider.posy + (Raider.dimy - ExplodeImage.Height) \ 2
                scrGame.PutImage(x, y, ExplodeImage)
                Raider = Nothing
                NumAlienDead = NumAlienDead + ALIENSPERRAIDER
                cmdTerrestri.Score = cmdTerrestri.Score + SCOREPERRAIDER
            Else
                scrGame.PutImage(Raider.posx, Raider.posy, RaiderImage)
            End If
        End If

        ' Cruisers
        For Each d In Cruisers
            For j = 0 To Cruisers.Length - 1
                d = Cruisers(j)
                If Not IsNothing(d) Then
                    If d.isExploding Then
                        mySound = mainAlien.enumSound.SNDEXPLODE
                        x = d.posx + (d.dimx - ExplodeImage.Width) \ 2
                        y = d.posy + (d.dimy - ExplodeImage.Height) \ 2
                        scrGame.PutImage(x, y, ExplodeImage)
                        Cruisers(j) = Nothing
                        ' Decremented here so that CruiserNum stays equal to the number of
                        ' occupied cruiser slots.
                        CruiserNum = CruiserNum - 1
                        NumAlienDead = NumAlienDead + ALIENSPERCRUISER
                        cmdTerrestri.Score = cmdTerrestri.Score + SCOREPERCRUISER
                    Else
                        scrGame.PutImage(d.posx, d.posy, CruiserImage)
                        If d.isFiring Then
                            If mySound < mainAlien.enumSound.SNDFIRE Then mySound = mainAlien.enumSound.SNDFIRE
                        End If
                    End If
                End If
            Next j
        Next

        ' Proiettili alieni
        For i = 0 To Bullets.Length - 1
            c = Bullets(i)
            If Not IsNothing(c) Then
                If c.isUsed Then
                    ' Same as for bombs: a bullet stopped by the shield leaves a burned box at the
                    ' tank's top edge.
                    If c.isExploding Then scrGame.BoxFilled(c.posx, cmdTerrestri.Tank.posy - c.dimy, c.dimx, c.dimy, BURNEDCOLOR)
                    Bullets(i) = Nothing
                Else
                    scrGame.BoxFilled(c.posx, c.posy, c.dimx, c.dimy, BULLETCOLOR)
                End If
            End If
        Next i
    End Sub

End Class
End Namespace

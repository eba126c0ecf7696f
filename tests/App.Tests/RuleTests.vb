Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms
Imports Alien
Imports Xunit

''' <summary>
''' The rules the jobs rest on.
''' </summary>
Public Class RuleTests

    ''' <summary>
    ''' Two 10×10 sprites: an offset of 9 overlaps by one pixel and is no hit, while 8 overlaps by
    ''' two and hits both ways. The same rule holds on y and for negative offsets. A Nothing partner
    ''' is no hit.
    ''' </summary>
    <Fact>
    Public Sub HitTest_NeedsMoreThanOnePixelOfOverlapOnEachAxis()
        Dim a As New clsSprite(10, 10), b As New clsSprite(10, 10)
        Assert.False(a.HitTest(Nothing))
        b.posx = 9
        Assert.False(a.HitTest(b))
        b.posx = 8
        Assert.True(a.HitTest(b) And b.HitTest(a))
        b.posy = 9
        Assert.False(a.HitTest(b))
        b.posx = -8 : b.posy = -8
        Assert.True(a.HitTest(b))
    End Sub

    <Fact>
    Public Sub NextStringPart_EndsBeforeTheLastSpaceThatFits_OrCutsHard()
        ' NextStringPart is private, so it is reached by reflection. With 6, "abc def ghi" breaks
        ' before the space after abc, and with 8 before the second space. A string within the
        ' limit comes back whole. With no space in reach, it cuts at the limit.
        Dim part As Func(Of String, Integer, String) = Function(m, n) CStr(GetType(mainAlien).GetMethod(
            "NextStringPart", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, New Object() {m, n}))
        Assert.Equal("abc", part("abc def ghi", 6))
        Assert.Equal("abc def", part("abc def ghi", 8))
        Assert.Equal("abc def", part("abc def", 7))
        Assert.Equal("abcdef", part("abcdefgh ij", 6))
    End Sub

    <Fact>
    Public Sub ExtraTank_OnlyWhenTheScoreCrossesAMultipleOf10000_AndNotFromAnEarlierGame()
        NewGame()
        Dim player As clsEarthlingCommand = Earth()
        ' Each pair is (new score, tanks expected). 20010 crosses 20000 for a fifth tank. Going to
        ' 0 and then 150 crosses no multiple, so no tank comes. The ding comes back only when a
        ' tank was added.
        For Each s In {(9990, 3), (10000, 4), (10150, 4), (19990, 4), (20010, 5), (0, 5), (150, 5)}
            Dim snd As mainAlien.enumSound = mainAlien.enumSound.SNDNONE
            Dim tanks As Integer = player.NumTanks
            player.Score = s.Item1
            mainAlien.VisualizzaPunteggio(player, Aliens(), snd)
            Assert.Equal(s.Item2, player.NumTanks)
            Assert.Equal(If(s.Item2 > tanks, mainAlien.enumSound.SNDDING, mainAlien.enumSound.SNDNONE), snd)
        Next
    End Sub

    <Fact>
    Public Sub LevelEnd_WaitsForCruisersTheRaiderAndShotsInFlight_AndLevel10WinsTheGame()
        NewGame()
        Dim al As clsAlienCommand = Aliens()
        al.ShipGenerated = 25
        al.ShipDown = 25
        ' Each blocker alone keeps the level open though all 25 ships are down. Each is cleared
        ' before the next runs.
        For Each blocker As Action In {Sub() al.Bombs(3) = New clsSprite(6, 6) With {.posx = 5, .posy = 5},
                                      Sub() al.Bullets(2) = New clsSprite(2, 8) With {.posx = 5, .posy = 5},
                                      Sub() al.Raider = Sprite(Window().picRaider, 5, 100),
                                      Sub()
                                          al.Cruisers(1) = Sprite(Window().picCruiser, 5, 100)
                                          al.CruiserNum = 1
                                      End Sub}
            blocker()
            Frames()
            Assert.False(CBool(Field("FlagFineSchema")))
            al.Bombs(3) = Nothing : al.Bullets(2) = Nothing : al.Raider = Nothing
            al.Cruisers(1) = Nothing : al.CruiserNum = 0
        Next
        ' At level 10 a clear sky ends both the level and the game, with a 2000-point bonus from
        ' 0.
        al.Level = 10
        Earth().Score = 0
        Frames()
        Assert.True(CBool(Field("FlagFineSchema")) And CBool(Field("FlagFinePartita")))
        Assert.Equal(2000, Earth().Score)
    End Sub

    <Fact>
    Public Sub Records_ANewEntryShiftsTheLowerOnesDown_DropsTheTenth_AndATieRanksBelow()
        NewGame()
        SetField("FlagFinePartita", True)
        ' Ten entries run from 10000 down to 1000. 7000 ties the fourth entry, so the new name
        ' goes fifth, the lower ones shift down, and the tenth drops.
        IO.File.WriteAllLines(".\alien.rec", Enumerable.Range(1, 10).Select(Function(i) CStr(11000 - 1000 * i) & " P" & i))
        Earth().Score = 7000
        Dim asked As Func(Of Integer) = AnswerPrompts("Zed")
        mainAlien.DisplayRecords()
        Assert.Equal(1, asked())
        Dim names As String() = IO.File.ReadAllLines(".\alien.rec").Select(Function(l) l.Split(" "c).Last()).ToArray()
        Assert.Equal({"P1", "P2", "P3", "P4", "Zed", "P5", "P6", "P7", "P8", "P9"}, names)

        ' 2000 only ties the last entry, and a tie ranks below it, so no name is asked.
        Earth().Score = 2000
        asked = AnswerPrompts("Nobody")
        mainAlien.DisplayRecords()
        Assert.Equal(0, asked())
    End Sub

    <Fact>
    Public Sub Keyboard_AHeldKeyCountsOnce_ResetClearsKeysAndLocks_TypedKeysAreReadOnce()
        ' A key held down reads once. Reset with a key locks it until its key-up, and Reset
        ' without one clears keys and locks alike. A typed key comes from InKey once, then
        ' ChrW(0).
        Dim f As New Form, kb As New clsKeyboard(f)
        Down(Keys.Up, f)
        Assert.True(kb.IsPressed(Keys.Up))
        kb.Reset(Keys.Up)
        Down(Keys.Up, f)
        Assert.False(kb.IsPressed(Keys.Up))
        Up(Keys.Up, f) : Down(Keys.Up, f)
        Assert.True(kb.IsPressed(Keys.Up))
        kb.Reset()
        Assert.False(kb.IsPressed(Keys.Up))
        Down(Keys.Up, f)
        Assert.True(kb.IsPressed(Keys.Up))
        Tap(Keys.X, f)
        Assert.Equal("X"c, kb.InKey())
        Assert.Equal(ChrW(0), kb.InKey())
    End Sub
End Class

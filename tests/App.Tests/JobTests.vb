Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Forms
Imports Alien
Imports Xunit

''' <summary>
''' One test for each job of the game, driven through mainAlien as Main joins its parts.
''' </summary>
Public Class JobTests
    ''' <summary>
    ''' The prompt the game prints at row 20, column 15, before it waits for Enter, Space or Esc.
    ''' Steps wait until it shows before they tap their answer.
    ''' </summary>
    Private Const Prompt As String = "Premi INVIO o SPAZIO per continuare - ESC per uscire"

    ''' <summary>
    ''' Maps a short name to one of mainAlien's end flags, so "Schema", "Partita" and "Programma"
    ''' read FlagFineSchema, FlagFinePartita and FlagFineProgramma.
    ''' </summary>
    Private Shared Function Flag(ByVal name As String) As Boolean
        Return CBool(Field("FlagFine" & name))
    End Function

    ''' <summary>
    ''' Splitting with an empty separator array splits on whitespace, so each line's padding
    ''' collapses to single spaces. A line like " 5000    X" compares as "5000 X", whatever column
    ''' widths the game writes.
    ''' </summary>
    Private Shared Function Table() As String()
        Return IO.File.ReadAllLines(".\alien.rec").Select(
            Function(l) String.Join(" ", l.Split(New Char() {}, StringSplitOptions.RemoveEmptyEntries))).ToArray()
    End Function

    <Fact>
    Public Sub Start_ShowsTitleCraftAndStoryOverTheMusic_EscCutsItShort_AKeyGoesOn()
        ' The step does nothing until IniziaProgramma has replaced GameKeyboard, because only then
        ' is the window up and listening. Each tick then samples the ink in the story box (x 152
        ' to 551, y 100 to 119) and whether the riff plays. After four different ink counts the
        ' story is plainly being drawn, and Esc cuts it short.
        Dim oldKeyboard As Object = Field("GameKeyboard"), inks As New List(Of Integer), music As Boolean
        Every(Function()
                  If Field("GameKeyboard") Is oldKeyboard Then Return False
                  inks.Add(Ink(152, 100, 400, 20))
                  music = Playing("dxRiff")
                  If inks.Distinct().Count() < 4 Then Return False
                  Tap(Keys.Escape)
                  Return True
              End Function)
        ' IniziaProgramma waits and pumps messages itself, so the timer step above runs inside
        ' this call.
        mainAlien.IniziaProgramma()

        Assert.True(Window().Visible)
        Assert.Equal("Alien", Window().Text)
        ' A row is 20 pixels and a column 8, so row 3, column 20 starts at pixel (152, 40).
        Assert.True(Shows("ALIEN - autore@posta.example - 1995-2005", 3, 20))
        Assert.True(Shows("Incrociatore", 10, 4) And Shows("Incursore", 14, 5) And Shows("terrestre", 19, 5))
        ' The pixel one in from each picture's corner must match the screen there. For the ship
        ' that is screen pixel (44, 69), which puts its top left at (43, 68).
        For Each craft In {(Window().picShip, 43, 68), (Window().picCruiser, 57, 137), (Window().picRaider, 51, 205), (Window().picTank, 35, 294)}
            Assert.Equal(CType(craft.Item1.Image, Drawing.Bitmap).GetPixel(1, 1), Screen().GetPixel(craft.Item2 + 1, craft.Item3 + 1))
        Next
        ' The sorted samples must equal the samples, so the ink count never dropped while the
        ' story was being typed.
        Assert.Equal(inks.OrderBy(Function(n) n), inks)
        Assert.True(music)
        ' After Esc the riff is silent and row 7 from x 152 holds no ink, so no more of the story
        ' was drawn.
        Assert.False(Playing("dxRiff"))
        Assert.Equal(0, Ink(152, 120, 400, 20))

        Dim typed As Boolean
        mainAlien.DisegnaSfondo()
        ' VisualizzaMessaggioConMusica types its message letter by letter on row 6, then asks for
        ' a key on row 7. Once that request shows, the step checks the letter-by-letter drawing,
        ' and any key (X here) ends the wait.
        Every(Function()
                  If Not Shows("Premi un tasto per continuare", 7, 20) Then Return False
                  typed = Shows("Ciao a tutti", 6, 20, True)
                  Tap(Keys.X)
                  Return True
              End Function)
        mainAlien.VisualizzaMessaggioConMusica("Ciao a tutti")
        Assert.True(typed)
    End Sub

    <Fact>
    Public Sub Play_TankMovesFiresAndShields_AliensComeAttackAndExplode_StatusLineCounts()
        NewGame()
        Dim tank As clsSprite = Earth().Tank, x0 As Integer = tank.posx
        ' Each frame with an arrow held moves the tank 8 pixels. One frame left gives x0 - 8, and
        ' two frames right give x0 + 8.
        Down(Keys.Left) : Frames() : Up(Keys.Left)
        Assert.Equal(x0 - 8, tank.posx)
        Down(Keys.Right) : Frames(2) : Up(Keys.Right)
        Assert.Equal(x0 + 8, tank.posx)
        Down(Keys.Up) : Frames(2)
        Assert.True(Playing("dxFire"))
        Up(Keys.Up) : Down(Keys.Down) : Down(Keys.Up) : Frames()
        Assert.True(tank.isShielded)
        Assert.True(Playing("dxShield"))
        Up(Keys.Up) : Up(Keys.Down)
        ' After all the Up presses, exactly one bullet is in flight. The press made with Down held
        ' raised the shield instead.
        Dim shot As clsSprite = Assert.Single(Earth().Bullets.Where(Function(b) b IsNot Nothing))

        ' The ship is put 30 pixels up and left of the bullet, so the next frame scores a hit.
        ' ShipGenerated = 1 counts it as the level's one ship so far.
        Aliens().Ships(0) = Sprite(Window().picShip, shot.posx - 30, shot.posy - 30)
        Aliens().ShipGenerated = 1
        Frames()
        Assert.Null(Aliens().Ships(0))
        ' A ship is worth 150 points, and the status line on row 24 shows the new score and the
        ' downed ship.
        Assert.Equal(150, Earth().Score)
        Assert.True(Playing("dxExplode"))
        Assert.True(Shows("Level: 1 - Your score: 150 - Ship down: 1 Lives: 3", 24, 1))

        ' At level 4, ships, cruisers, the raider, bombs and bullets must all show within 400
        ' frames. Ships and the raider count only once below the top edge (posy > 0). The loop
        ' leaves early once all five were seen.
        Aliens().Level = 4
        Dim seen As New HashSet(Of String)
        For i As Integer = 1 To 400
            Frames()
            Dim al As clsAlienCommand = Aliens()
            If al.Ships.Any(Function(s) s IsNot Nothing AndAlso s.posy > 0) Then seen.Add("ship")
            If al.Cruisers.Any(Function(s) s IsNot Nothing) Then seen.Add("cruiser")
            If al.Raider IsNot Nothing AndAlso al.Raider.posy > 0 Then seen.Add("raider")
            If al.Bombs.Any(Function(s) s IsNot Nothing) Then seen.Add("bomb")
            If al.Bullets.Any(Function(s) s IsNot Nothing) Then seen.Add("bullet")
            If seen.Count = 5 Then Exit For
        Next
        Assert.Equal(5, seen.Count)
    End Sub

    <Fact>
    Public Sub LevelEnd_25ShipsDownAndAClearSky_GiveTheBonusAndTheNextLevel()
        ' With 25 ships made and 25 down and nothing else in the sky, one frame ends the level but
        ' not the game. It also adds a 200-point bonus: 1000 becomes 1200.
        NewGame()
        Aliens().ShipGenerated = 25
        Aliens().ShipDown = 25
        Earth().Score = 1000
        Frames()
        Assert.True(Flag("Schema"))
        Assert.False(Flag("Partita"))
        Assert.Equal(1200, Earth().Score)
        ' IniziaSchema then moves to level 2 and resets the downed-ship count.
        mainAlien.IniziaSchema()
        Assert.Equal(2, Aliens().Level)
        Assert.Equal(0, Aliens().ShipDown)
    End Sub

    <Fact>
    Public Sub ExtraTank_At10000Points_WithTheDing()
        NewGame()
        ' 9900 plus 150 for a ship gives 10050. That crosses 10000, which brings a fourth tank and
        ' the ding.
        Earth().Score = 9900
        Down(Keys.Up) : Frames() : Up(Keys.Up)
        Dim shot As clsSprite = Earth().Bullets.First(Function(b) b IsNot Nothing)
        Aliens().Ships(0) = Sprite(Window().picShip, shot.posx - 30, shot.posy - 30)
        Aliens().ShipGenerated = 1
        Frames()
        Assert.Equal(10050, Earth().Score)
        Assert.Equal(4, Earth().NumTanks)
        Assert.True(Playing("dxDing"))
    End Sub

    <Fact>
    Public Sub GameEnd_LastTankLostThenALanding_EndsWithTheDeadMessage()
        NewGame()
        Earth().NumTanks = 1
        ' A bomb 10 pixels right of the tank, on its row, hits it in the next frame, taking the
        ' last tank.
        Aliens().Bombs(0) = New clsSprite(6, 6) With {.posx = Earth().Tank.posx + 10, .posy = Earth().Tank.posy}
        Frames()
        Assert.Equal(0, Earth().NumTanks)
        ' Three frames later the tank is gone, yet the game goes on until an alien lands. Here a
        ' ship is put 24 pixels above the ground line.
        Frames(3)
        Assert.Null(Earth().Tank)
        Assert.False(Flag("Partita"))
        Aliens().Ships(0) = Sprite(Window().picShip, 100, Screen().Height - GROUNDHEIGHT - 24)
        Aliens().ShipGenerated = 1
        Frames()
        Assert.True(Flag("Partita"))
        mainAlien.DisegnaSfondo()
        Assert.True(ShowResult("Nonostante la tua eroica resistenza, gli Alieni"))
    End Sub

    <Fact>
    Public Sub GameEnd_TheMessageFitsTheOutcome()
        ' A raider 35 pixels above the ground lands within one frame and ends the game.
        NewGame()
        Aliens().Raider = Sprite(Window().picRaider, 100, Screen().Height - GROUNDHEIGHT - 35)
        Frames()
        Assert.True(Flag("Partita"))
        ' Each case is (level, ships down, tanks left, aliens killed, first line of the message).
        ' At level 3, 120 kills and 0 kills pick different messages. With 25 ships down at level
        ' 10, 2 tanks left and 0 tanks left differ.
        For Each c In {(3, 0, 2, 120, "Nonostante la tua strenua difesa, gli Alieni sono"),
                       (3, 0, 2, 0, "Atterrano gli Alieni e ti portano in trionfo,"),
                       (10, 25, 2, 9000, "Sei un GRANDE! Anche gli Alieni riconoscono il tuo"),
                       (10, 25, 0, 9000, "Sei stato un GRANDE! Anche gli Alieni hanno")}
            Aliens().Level = c.Item1
            Aliens().ShipDown = c.Item2
            Earth().NumTanks = c.Item3
            Aliens().NumAlienDead = c.Item4
            mainAlien.DisegnaSfondo()
            Assert.True(ShowResult(c.Item5), c.Item5)
        Next
    End Sub

    <Fact>
    Public Sub Pause_SpaceOrLosingFocusPausesAGame_SpaceResumes()
        NewGame()
        ' The pause shows as a red (255, 85, 85) pixel on screen row y 232. The step counts each
        ' new appearance once, and presses Space again while it shows, so the game resumes from
        ' inside its pause wait.
        Dim pauses As Integer, paused, done As Boolean, red As Integer = Drawing.Color.FromArgb(255, 85, 85).ToArgb()
        Every(Function()
                  If done Then Return True
                  Dim scr As Drawing.Bitmap = Screen()
                  Dim shown As Boolean = Enumerable.Range(0, scr.Width).Any(Function(x) scr.GetPixel(x, 232).ToArgb() = red)
                  If shown And Not paused Then pauses += 1
                  paused = shown
                  Up(Keys.Space)
                  If shown Then Down(Keys.Space)
                  Return False
              End Function)
        ' Space held through a frame opens the pause. The frame returns only after the step
        ' resumed the game.
        Down(Keys.Space) : Frames()
        Assert.Equal(1, pauses)
        Frames()
        ' Losing focus during a game pauses it too.
        Raise(Window(), "OnLostFocus", EventArgs.Empty)
        Assert.Equal(2, pauses)
        ' Once the game's end flag is set, losing focus brings no pause. Setting done then stops
        ' the step.
        SetField("FlagFinePartita", True)
        Raise(Window(), "OnLostFocus", EventArgs.Empty)
        done = True
        Assert.Equal(2, pauses)
    End Sub

    <Fact>
    Public Sub EscDuringPlay_GoesStraightToTheHighScoreTable()
        NewGame()
        ' Esc in play sets all three end flags at once.
        Down(Keys.Escape) : Frames() : Up(Keys.Escape)
        Assert.True(Flag("Schema") And Flag("Partita") And Flag("Programma"))
        Dim music, table As Boolean
        ' VisualizzaRisultato then skips the message and its music and goes straight to the table.
        ' Enter at the prompt clears FlagFineProgramma, so the program goes on.
        Every(Function()
                  music = music Or Playing("dxRiff")
                  If Not Shows(Prompt, 20, 15) Then Return False
                  table = Shows("Everytime Top Best High Score Recordmen:", 4, 20) And Shows("Your score: 0", 7, 20)
                  Tap(Keys.Enter)
                  Return True
              End Function)
        mainAlien.VisualizzaRisultato()
        Assert.True(table)
        Assert.False(music)
        Assert.False(Flag("Programma"))
    End Sub

    <Fact>
    Public Sub HighScores_ABeatenEntryAsksForANameAndRewritesTheFile_AnEmptyNameChangesNothing()
        NewGame()
        SetField("FlagFinePartita", True)
        ' Two entries are written, and 4000 falls between them. One name is asked, and the file is
        ' rewritten with the new entry second.
        IO.File.WriteAllLines(".\alien.rec", {" 5000         Ann", " 3000         Bob"})
        Earth().Score = 4000
        Dim asked As Func(Of Integer) = AnswerPrompts("Cid")
        mainAlien.DisplayRecords()
        Assert.Equal(1, asked())
        Assert.Equal({"5000 Ann", "4000 Cid", "3000 Bob"}, Table())

        ' 4500 would also rank second, but an empty name leaves the file as it was.
        Earth().Score = 4500
        asked = AnswerPrompts("")
        mainAlien.DisplayRecords()
        Assert.Equal(1, asked())
        Assert.Equal({"5000 Ann", "4000 Cid", "3000 Bob"}, Table())
    End Sub

    <Fact>
    Public Sub Main_EnterOrSpaceStartsANewGame_EscEndsTheProgram()
        ' The step waits for the game's keyboard and speeds the clock. While a game runs, it holds
        ' Esc to end it, counting each game once through escHeld. After the game ends it taps Esc
        ' until the prompt shows. It then answers Enter, Space and Esc in turn, so Main returns
        ' after the third game.
        Dim oldKeyboard As Object = Field("GameKeyboard"), games As Integer, escHeld As Boolean
        Dim answers As Keys() = {Keys.Enter, Keys.Space, Keys.Escape}
        Every(Function()
                  If Field("GameKeyboard") Is oldKeyboard Then Return False
                  Window().timerClock.Interval = 1
                  If Not Flag("Partita") Then
                      If Not escHeld Then games += 1
                      escHeld = True
                      Down(Keys.Escape)
                      Return False
                  End If
                  If escHeld Then Up(Keys.Escape) : escHeld = False
                  If Not Shows(Prompt, 20, 15) Then Tap(Keys.Escape) : Return False
                  Tap(answers(games - 1))
                  Return games = answers.Length
              End Function)
        mainAlien.Main()
        Assert.Equal(3, games)
        Assert.True(Flag("Programma"))
    End Sub
End Class

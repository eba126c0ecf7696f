Namespace Alien

''' <summary>
''' Holds the game state and the main loop. All game objects are created once in IniziaProgramma and
''' reused for every game.
''' </summary>
Public Module mainAlien
    Public Const SND_ALIAS As Int32 = &H10000 '/* name is a WIN.INI [sounds] entry */
    Public Const SND_ALIAS_ID As Int32 = &H110000 '/* name is a WIN.INI [sounds] entry identifier */
    Public Const SND_ALIAS_START As Int32 = 0 '/* must be > 4096 to keep strings in same section of resource */
    Public Const SND_APPLICATION As Int32 = &H80 '/* look for application specific association */
    Public Const SND_ASYNC As Int32 = &H1 '/* play asynchronously */
    Public Const SND_FILENAME As Int32 = &H20000 '/* name is a file name */
    Public Const SND_LOOP As Int32 = &H8 '/* loop the sound until next sndPlaySound */
    Public Const SND_MEMORY As Int32 = &H4 '/* lpszSoundName points to a memory file */
    Public Const SND_NODEFAULT As Int32 = &H2 '/* silence (!default) if sound not found */
    Public Const SND_NOSTOP As Int32 = &H10 '/* don't stop any currently playing sound */
    Public Const SND_NOWAIT As Int32 = &H2000 '/* don't wait if the driver is busy */
    Public Const SND_PURGE As Int32 = &H40 '/* purge non-static events for task */
    Public Const SND_RESERVED As Int32 = &HFF000000 '/* In particular these flags are reserved */
    Public Const SND_RESOURCE As Int32 = &H40004 '/* name is a resource name or atom */
    Public Const SND_SYNC As Int32 = &H0 '/* play synchronously (default) */
    Public Const SND_TYPE_MASK As Int32 = &H170007
    Public Const SND_VALID As Int32 = &H1F '/* valid flags	  / */
    Public Const SND_VALIDFLAGS As Int32 = &H17201F '/* Set of valid flag bits.  Anything outside
    '* this range will raise an error  */
    Public Const GROUNDHEIGHT As Integer = 28
    ''' <summary>
    ''' Number of levels.
    ''' </summary>
    Public Const LASTLEVEL As Integer = 10

    ' Funzione Windows che serve per riprodurre un suono
    Private Declare Function sndPlaySoundMem Lib "winmm.dll" Alias "sndPlaySoundA" (ByVal lpBuffer() As Byte, ByVal uFlags As Int32) As Int32

    ' Elemento del gioco
    Private GameScreen As clsScreen         ' Schermo
    Private GameKeyboard As clsKeyboard     ' Tastiera
    Private GameTimer As clsClock           ' Temporizzatore
    Private WithEvents GameWindow As frmAlien  ' Finestra Windows
    Private ShipImage As Bitmap             ' Immagine della nave
    Private CruiserImage As Bitmap          ' Immagine dell'incrociatore
    Private RaiderImage As Bitmap           ' Immagine del'invasore
    Private TankImage As Bitmap             ' Immagine del carro
    Private ShieldImage As Bitmap           ' Immagine dello scudo
    Private ExplodeImage As Bitmap          ' Immagine dell'esplosione
    Private FlagFineSchema As Boolean       ' Fine dello schema
    Private FlagFinePartita As Boolean      ' Fine della partita
    Private FlagFineProgramma As Boolean    ' Fine del programma
    Private ComandoTerrestre As clsEarthlingCommand ' istanza comando terrestre
    Private ComandoAlieno As clsAlienCommand        ' Istanza comando alieno
    ' Enumerazione del tipo di suoni conosciuti dal gioco
    Enum enumSound
        SNDNONE
        SNDFIRE
        SNDBOMB
        SNDSHIELD
        SNDEXPLODE
        SNDDING
        SNDTADA
        SNDRIFF
        SNDSTOP
    End Enum

    ' Variabili per la gestione dei suoni
    Private dxRiff As Microsoft.DirectX.DirectSound.SecondaryBuffer 'la musica di sottofondo
    Private dxBomb As Microsoft.DirectX.DirectSound.SecondaryBuffer ' bomba sganciata da incursore
    Private dxDing As Microsoft.DirectX.DirectSound.SecondaryBuffer ' testo registrato "ding"
    Private dxExplode As Microsoft.DirectX.DirectSound.SecondaryBuffer ' esplosione di una nave
    Private dxFire As Microsoft.DirectX.DirectSound.SecondaryBuffer ' uno sparo di cannone
    Private dxShield As Microsoft.DirectX.DirectSound.SecondaryBuffer ' energizzazione dello scudo
    Private dxTada As Microsoft.DirectX.DirectSound.SecondaryBuffer ' squillo di tromba

    ''' <summary>
    ''' Windows Forms and DirectSound need a single-threaded apartment on the thread that owns the
    ''' window.
    ''' </summary>
    <STAThread()> _
    Public Sub Main()

        ' inizializza programma
        IniziaProgramma()
        ' Three nested loops for program, game and level. A level ends on FlagFineSchema, a game
        ' on FlagFinePartita and the program on FlagFineProgramma. Only EseguiCicloGioco and
        ' VisualizzaRisultato set these flags.
        Do
            ' inizializa partita
            IniziaPartita()
            Do
                ' inizializza schema
                IniziaSchema()
                Do
                    ' esegue il ciclo di gioco del singolo schema
                    EseguiCicloGioco()
                Loop Until FlagFineSchema
            Loop Until FlagFinePartita
            ' visualizza il risultato
            VisualizzaRisultato()
        Loop Until FlagFineProgramma
        ' chiusura programma
        TerminaProgramma()

    End Sub

    Public Sub IniziaProgramma()
        Call Randomize()
        'inizializza il generatore numeri casuali
        FlagFinePartita = True ' senza questo il programma Alien non parte!!
        GameWindow = New frmAlien ' istanza finestra di gioco
        GameWindow.Show() ' visualizza la finestra
        ' Inizializza gli oggetti di gioco
        GameScreen = New clsScreen(GameWindow.picScreen)
        GameKeyboard = New clsKeyboard(GameWindow)
        GameTimer = New clsClock(GameWindow.timerClock)
        ' crea l'immagine della nave spaziale
        ShipImage = CType(GameWindow.picShip.Image, Bitmap)
        ' Pure black pixels of each sprite are drawn transparent, so the artwork may use black
        ' only for background.
        ShipImage.MakeTransparent(Color.Black)
        ' crea l'immagine dell'incrociatore
        CruiserImage = CType(GameWindow.picCruiser.Image, Bitmap)
        CruiserImage.MakeTransparent(Color.Black)
        ' crea l'immagine dell'invasore
        RaiderImage = CType(GameWindow.picRaider.Image, Bitmap)
        RaiderImage.MakeTransparent(Color.Black)
        ' crea l'immagine del carro
        TankImage = CType(GameWindow.picTank.Image, Bitmap)
        TankImage.MakeTransparent(Color.Black)
        ' crea l'immagine dello scudo
        ShieldImage = CType(GameWindow.picShield.Image, Bitmap)
        ShieldImage.MakeTransparent(Color.Black)
        ' crea l'immagine di esplosione
        ExplodeImage = CType(GameWindow.picExplode.Image, Bitmap)
        ExplodeImage.MakeTransparent(Color.Black)
        ' Inizializiamo il mixer
        ' DIRECT X VERSION
        Dim dxDevice As Microsoft.DirectX.DirectSound.Device = New Microsoft.DirectX.DirectSound.Device

        dxDevice.SetCooperativeLevel(GameWindow, Microsoft.DirectX.DirectSound.CooperativeLevel.Normal)

        ' Creiamo un buffer temporaneo e lo usiamo per caricare tutti i files dallo stream del WAV in
        ' memorie aggiunte della scheda audio a seconda delle necessità.
        Dim dxDesc As New Microsoft.DirectX.DirectSound.BufferDescription
        Dim dxAssembly As System.Reflection.Assembly = GameWindow.GetType().Assembly
        Dim s As System.IO.Stream = dxAssembly.GetManifestResourceStream("Alien.riff.wav")
        dxRiff = New Microsoft.DirectX.DirectSound.SecondaryBuffer(s, dxDesc, dxDevice)
        s.Close()
        s = dxAssembly.GetManifestResourceStream("Alien.bomb.wav")
        dxBomb = New Microsoft.DirectX.DirectSound.SecondaryBuffer(s, dxDesc, dxDevice)
        s.Close()
        s = dxAssembly.GetManifestResourceStream("Alien.ding.wav")
        dxDing = New Microsoft.DirectX.DirectSound.SecondaryBuffer(s, dxDesc, dxDevice)
        s.Close()
        s = dxAssembly.GetManifestResourceStream("Alien.explode.wav")
        dxExplode = New Microsoft.DirectX.DirectSound.SecondaryBuffer(s, dxDesc, dxDevice)
        s.Close()
        s = dxAssembly.GetManifestResourceStream("Alien.fire.wav")
        dxFire = New Microsoft.DirectX.DirectSound.SecondaryBuffer(s, dxDesc, dxDevice)
        s.Close()
        s = dxAssembly.GetManifestResourceStream("Alien.shield.wav")
        dxShield = New Microsoft.DirectX.DirectSound.SecondaryBuffer(s, dxDesc, dxDevice)
        s.Close()
        s = dxAssembly.GetManifestResourceStream("Alien.tada.wav")
        dxTada = New Microsoft.DirectX.DirectSound.SecondaryBuffer(s, dxDesc, dxDevice)
        s.Close()

        ' Fa partire il temporizzatore
        GameTimer.Start()
        ' Presenta il gioco
        Presentazione()
    End Sub

    ' Trattativa evento di chiusura della finestra da parte dell'utente
    Private Sub GameWindow_Closed( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs) _
        Handles GameWindow.Closed

        ' End stops the process at once. Without it Main would carry on its loops with the screen
        ' already disposed.
        TerminaProgramma()
        End

    End Sub

    Public Sub Presentazione()

        ' disegna lo sfondo
        DisegnaSfondo()
        ' scrive sullo schermo il nome del gioco
        GameScreen.Locate(3, 20)
        GameScreen.Print("ALIEN - autore@posta.example - 1995-2005")
        ' disegna la spaceship
        GameScreen.PutImage(43, 68, ShipImage)
        ' scrive nome
        GameScreen.Locate(6, 4)
        GameScreen.Print("Nave spaziale")
        ' disegna l'incrociatore
        GameScreen.PutImage(57, 137, CruiserImage)
        ' scrive nome
        GameScreen.Locate(10, 4)
        GameScreen.Print("Incrociatore")
        ' disegna l'invasore
        GameScreen.PutImage(51, 205, RaiderImage)
        ' scrive nome
        GameScreen.Locate(14, 5)
        GameScreen.Print("Incursore")
        ' disegna il carro armato
        GameScreen.PutImage(35, 294, TankImage)
        'scrive nome
        GameScreen.Locate(18, 5)
        GameScreen.Print("Antiaerea")
        GameScreen.Locate(19, 5)
        GameScreen.Print("terrestre")
        ' aggiorna lo schermo
        GameScreen.Update()

        ' prepara il messaggio per la presentazione
        Dim msg As String = _
            "Un orribile pericolo minaccia la Terra. Il tuo compito è di " & _
            "abbattere le navi spaziali degli invasori Alieni prima " & _
            "che arrivino a terra. Devi evitare le bombe che le " & _
            "navi lanciano e i proiettili degli incrociatori. " & _
            "Gli incursori non sparano ma tentano di atterrare " & _
            "rapidamente con una traiettoria verticale. Puoi essere " & _
            "colpito tre volte, ma né le navi né gli incursori " & _
            "devono atterrare, o sarai comunque perduto. " & _
            "Il gioco termina dopo 10 schemi da 25 navi ciascuno. " & _
            "Usa i tasti SINISTRA e DESTRA per muoverti, SU per sparare " & _
            "e GIÙ per lo scudo di energia, ESC per uscire e " & _
            "SPAZIO per fermare il gioco. " & _
            "Che la Forza sia con te!"

        ' visualizza il messaggio insieme con la musica di sottofondo
        VisualizzaMessaggioConMusica(msg)

    End Sub

    ''' <summary>
    ''' Clears to the background colour and paints the ground as a band GROUNDHEIGHT pixels tall,
    ''' starting at Height - GROUNDHEIGHT.
    ''' </summary>
    Public Sub DisegnaSfondo()
        GameScreen.SetColor(7, 1)
        GameScreen.Cls()
        ' traccia il terreno
        GameScreen.BoxFilled(0, GameScreen.Height - GROUNDHEIGHT, GameScreen.Width, GROUNDHEIGHT, 6)
    End Sub

    ''' <summary>
    ''' Returns the longest prefix of at most maxlen characters that ends before a space. Example:
    ''' "abc def ghi" with maxlen 6: the last space at or before index 6 is at 3, so "abc" is
    ''' returned; with maxlen 7 the space at 7 gives "abc def". If there is no such space, the
    ''' text is cut hard at maxlen.
    ''' </summary>
    Private Function NextStringPart(ByVal m As String, ByVal maxlen As Integer) As String
        ' restituisce la più grande porzione di stringa della lunghezza specificata
        ' che termini prima di uno spazio
        Dim sPos As Integer

        If m.Length <= maxlen Then
            Return m
        Else
            sPos = m.LastIndexOf(" "c, maxlen)
            m = m.Substring(0, maxlen)
            If sPos = -1 Then
                Return m
            Else
                Return m.Substring(0, sPos)
            End If
        End If
    End Function

    Public Sub VisualizzaMessaggioConMusica(ByVal msg As String)

        ' Visualizza una stringa facendo comparire una lettera
        ' per volta mentre suona la colonna sonora di Alien. Display text on screen
        ' letter by letter with intro music
        Dim letter As String
        Dim abort As Boolean
        Dim message As String
        Dim i As Integer

        'avvia la musica di sottofondo
        PlaySound(enumSound.SNDRIFF)
        ' visualizza il testo un pezzettino per volta
        abort = False
        ' i counts printed lines; row 5 + i puts the first line on row 6.
        i = 0
        ' Len gives an Integer that converts to Boolean, so the loop runs while any text is left
        ' and does nothing for an empty message.
        Do While Len(msg)

            ' Ottiene la prossima porzione di stringa, lunga al massimo
            ' 50 caratteri e spezzata su uno spazio
            i = i + 1
            message = NextStringPart(msg, 50)
            ' elimina la porzione appena letta dalla msg
            If message = msg Then
                msg = "" ' fine testo
            Else
                ' Drops the returned part and the spaces after it, so the next line does not start
                ' with a blank.
                msg = msg.Substring(message.Length).TrimStart()
            End If

            ' posiziona la riga sullo schermo
            GameScreen.Locate(5 + i, 20)

            ' mostra a video mentre suona lo sfondo musicale
            ' vediamo il testo lettera per lettera
            For counter As Integer = 0 To message.Length - 1

                ' ottiene la lettera successiva
                letter = message.Substring(counter, 1)

                GameScreen.Print(letter, True)
                GameScreen.Update()

                ' One tick per letter sets the typing speed.
                GameTimer.AwaitTick()

                ' Controlla se l'utente ha premuto ESC per uscire
                If GameKeyboard.InKey() = ChrW(Keys.Escape) Then
                    abort = True
                    ' Exit Do leaves both the letter loop and the line loop. The key-press prompt
                    ' is then skipped, but the music is still stopped below.
                    Exit Do
                End If
            Next
        Loop

        ' se non interrotto, attende la pressione di un tasto
        If Not abort Then
            ' The prompt goes one row below the last text line.
            GameScreen.Locate(5 + i + 1, 20)
            GameScreen.Print("Premi un tasto per continuare")
            GameScreen.Update()
            Do
                GameTimer.AwaitInstant()
            Loop While GameKeyboard.InKey() = ChrW(Keys.None)
        End If

        'ferma la musica di sottofondo
        PlaySound(enumSound.SNDSTOP)

    End Sub

    ''' <summary>
    ''' Score seen on the previous call. It is reset whenever the score is 0, so a new game does not
    ''' inherit it.
    ''' </summary>
    Private PunteggioPrecedente As Integer

    ''' <summary>
    ''' Shows the status line and grants an extra tank each time the score crosses a multiple of
    ''' 10,000. snd is written only when a tank is granted, so the caller's variable must already
    ''' hold SNDNONE.
    ''' </summary>
    Public Sub VisualizzaPunteggio( _
        ByVal terra As clsEarthlingCommand, _
        ByVal alieni As clsAlienCommand, _
        ByRef snd As enumSound)


        ' Visualizza il punteggio corrente e il numero di carri nel settore
        ' inferiore dello schermo. Assegna un carro in più e il segnale sonoro ogni 10.000 punti
        ' ottenuti. Display current score and number of tanks
        ' in bottom lines of screen. Play beep if user gets 10,000
        ' additional points.
        If terra.Score = 0 Then PunteggioPrecedente = 0 ' nuova partita
        ' A boundary was crossed when the remainder drops. Example: 9,800 then 10,150 gives 9,800
        ' > 150, so one tank is added. One call grants at most one tank.
        If PunteggioPrecedente Mod 10000 > terra.Score Mod 10000 Then
            ' superati altri 10.000 punti
            terra.NumTanks = terra.NumTanks + 1
            snd = enumSound.SNDDING
        End If
        PunteggioPrecedente = terra.Score
        GameScreen.Locate(24, 1)
        GameScreen.Print( _
            "Level: " & _
            CStr(alieni.Level) & _
            " - Your score: " & _
            CStr(terra.Score) & _
            " - Ship down: " & _
            CStr(alieni.ShipDown) & _
            " Lives: " & _
            CStr(terra.NumTanks))

    End Sub

    ''' <summary>
    ''' Both commands are built before either is linked, since each needs the other as its enemy.
    ''' </summary>
    Public Sub IniziaPartita()
        ' Inizializza i comandi della nuova partita
        ComandoTerrestre = New clsEarthlingCommand(GameWindow, GameScreen, GROUNDHEIGHT)
        ComandoAlieno = New clsAlienCommand(GameWindow, GameScreen, GROUNDHEIGHT)

        ComandoTerrestre.ImpostaNemici(ComandoAlieno)
        ComandoAlieno.ImpostaNemici(ComandoTerrestre)

        ' Enables pause-on-focus-loss for the game now starting.
        FlagFinePartita = False

    End Sub

    ''' <summary>
    ''' SNDNONE is passed ByRef as a constant, so it goes through a temporary: a ding earned here
    ''' makes no sound, but the extra tank still counts. The keyboard is reset so keys held across
    ''' levels do not carry over.
    ''' </summary>
    Public Sub IniziaSchema()
        ' Prepara lo schema successivo. Set up the next screen.
        FlagFineSchema = False
        ' disegna lo sfondo
        DisegnaSfondo()
        ' imposta il nuovo livello
        ComandoTerrestre.PrepareNewLevel()
        ComandoAlieno.PrepareNewLevel()
        ' visualizza il punteggio
        VisualizzaPunteggio(ComandoTerrestre, ComandoAlieno, enumSound.SNDNONE)
        ' aggiorna lo schermo
        GameScreen.Update()
        ' svuota il buffer di tastiera
        GameKeyboard.Reset()
    End Sub

    ''' <summary>
    ''' Order matters. The player moves first and may quit, then the aliens move, then collisions
    ''' are checked for both sides. The whole frame is redrawn from the background, then sounds play
    ''' and the loop waits for the next tick.
    ''' </summary>
    Public Sub EseguiCicloGioco()

        ' Muove tutti gli sprite e quindi li disegna nella
        ' corrente posizione sullo schermo. Suona tutti gli effetti sonori e quindi
        ' sincronizza con il temporizzatore. Move all sprites and then display to
        ' screen in new current positions. Generate all sounds and then
        ' do timer sync.
        Dim Premio As enumSound
        ' Each sound variable starts as SNDNONE on every call and changes only when a call raises
        ' a sound.
        Dim Colpo As enumSound
        Dim Bomba As enumSound
        Dim Uscita As Boolean

        ' muove il carro, i suoi proiettili e legge la tastiera
        ComandoTerrestre.MuoviSprite(GameKeyboard, Uscita)
        ' controlla se il giocatore è uscito
        If Uscita Then
            ' Quitting sets all three flags so Main leaves every loop. VisualizzaRisultato then
            ' clears FlagFineProgramma again and asks whether to play another game.
            FlagFineSchema = True ' Dice di uscire fuori dallo schema
            FlagFinePartita = True ' Dice di uscire fuori dalla partita
            FlagFineProgramma = True ' Dice di uscire fuori dal programma principale
        Else
            ComandoAlieno.MuoviSprite()
            ' controlla  collisioni
            ComandoTerrestre.ControllaCollisioni()
            ComandoAlieno.ControllaCollisioni()
            ' stampa sullo schermo
            DisegnaSfondo()
            ComandoTerrestre.VisualizzaSprite(Colpo)
            ComandoAlieno.VisualizzaSprite(Bomba)
            ' visualizza numero di carri rimasti e aggiorna punteggio
            VisualizzaPunteggio(ComandoTerrestre, ComandoAlieno, Premio)
            ' aggiorna schermo
            GameScreen.Update()
            ' suona gli effetti sonori
            PlaySound(Colpo)
            ' Sounds play after the screen update so they match the frame just shown.
            PlaySound(Bomba)
            PlaySound(Premio)
            ' sincronizza
            GameTimer.AwaitTick()
            ' check if game should end
            If ComandoAlieno.FlagLanded Then
                ' IL GIOCO E' FINITO ESATTAMENTE IN QUESTO PUNTO
                FlagFineSchema = True
                ' A landing ends the game at once, on any level.
                FlagFinePartita = True
            End If
            ' A level ends only when 25 ships are down, no cruiser or raider is left, and no alien
            ' bullet or bomb is still in flight. Until then the loop keeps running even with no
            ' ships on screen.
            If ComandoAlieno.ShipDown = clsAlienCommand.SHIPPERLEVEL Then
                If (ComandoAlieno.CruiserNum = 0) And IsNothing(ComandoAlieno.Raider) Then
                    FlagFineSchema = True
                    ' controlla se ci sono proiettili alieni in volo
                    For Each blt As clsSprite In ComandoAlieno.Bullets
                        If Not IsNothing(blt) Then
                            FlagFineSchema = False
                            Exit For
                        End If
                    Next
                    ' controlla se ci sono bombe aliene in volo
                    If FlagFineSchema Then
                        For Each blt As clsSprite In ComandoAlieno.Bombs
                            If Not IsNothing(blt) Then
                                FlagFineSchema = False
                                Exit For
                            End If
                        Next
                        ' assegna il bonus di fine schema
                        If FlagFineSchema Then
                            ' The bonus is 200 points per level, e.g. 600 after level 3. It is
                            ' granted once, because FlagFineSchema ends the level loop.
                            ComandoTerrestre.Score = ComandoTerrestre.Score + 200 * ComandoAlieno.Level
                            ' Clearing the last level also ends the game, and VisualizzaRisultato
                            ' reports it as a win.
                            If ComandoAlieno.Level = LASTLEVEL Then FlagFinePartita = True
                        End If
                    End If
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' There is one buffer per effect, so an effect never overlaps itself.
    ''' </summary>
    Private Sub PlaySound(ByVal snd As enumSound)

        ' Riproduce l'effetto sonoro appropriato. Pass the sound to
        ' be played for one frame of animation.
        Dim VolAtt As Integer
        Dim NomeFile As String

        Select Case snd

            Case enumSound.SNDNONE

            Case enumSound.SNDFIRE ' sparo del cannone terrestre
                NomeFile = "Alien.fire.wav"
                VolAtt = 1
                ' An effect that is already playing is rewound rather than started again, so rapid
                ' repeats restart it from the beginning.
                If dxFire.Status.Playing Then
                    dxFire.SetCurrentPosition(0)
                Else
                    dxFire.Play(0, Microsoft.DirectX.DirectSound.BufferPlayFlags.Default)
                End If

            Case enumSound.SNDBOMB ' bomba sganciata da incursore
                NomeFile = "Alien.bomb.wav"
                VolAtt = 1
                If dxBomb.Status.Playing Then
                    dxBomb.SetCurrentPosition(0)
                Else
                    dxBomb.Play(0, Microsoft.DirectX.DirectSound.BufferPlayFlags.Default)
                End If

            Case enumSound.SNDSHIELD ' energizzazione dello scudo
                NomeFile = "Alien.shield.wav"
                VolAtt = 1
                If dxShield.Status.Playing Then
                    dxShield.SetCurrentPosition(0)
                Else
                    dxShield.Play(0, Microsoft.DirectX.DirectSound.BufferPlayFlags.Default)
                End If

            Case enumSound.SNDEXPLODE ' colpito una nave o un carro
                NomeFile = "Alien.explode.wav"
                VolAtt = 1
                If dxExplode.Status.Playing Then
                    dxExplode.SetCurrentPosition(0)
                Else
                    dxExplode.Play(0, Microsoft.DirectX.DirectSound.BufferPlayFlags.Default)
                End If

            Case enumSound.SNDDING ' suono "ding" del carro in più
                NomeFile = "Alien.ding.wav"
                VolAtt = 0
                dxDing.Play(0, Microsoft.DirectX.DirectSound.BufferPlayFlags.Default)

            Case enumSound.SNDTADA '"Ta-ta-ta-taaa" melodia di vittoria
                NomeFile = "Alien.tada.wav"
                VolAtt = 1
                dxTada.Play(0, Microsoft.DirectX.DirectSound.BufferPlayFlags.Default)

            Case enumSound.SNDRIFF ' suonare la musica di fondo
                NomeFile = "Alien.riff.wav"
                VolAtt = 9
                ' The music loops until SNDSTOP.
                dxRiff.Play(0, Microsoft.DirectX.DirectSound.BufferPlayFlags.Looping)

            Case enumSound.SNDSTOP ' fermare la musica di fondo
                NomeFile = Nothing
                VolAtt = 0
                ' Stopped and rewound so the next SNDRIFF starts the music from the beginning.
                dxRiff.Stop()
                dxRiff.SetCurrentPosition(0)
        End Select

    End Sub

    Public Sub VisualizzaRisultato()

        ' Mostra il messaggio diverso a seconda se vinca o perda
        ' il giocatore, visualizzando anche i 10 migliori punteggi. Display win/lose message
        ' along with top 10 scorers.
        Dim msg As String

        ' FlagFineProgramma is True here only after ESC during play. In that case the ending
        ' message is skipped and the table is shown directly.
        If Not FlagFineProgramma Then
            ' A win needs the last level with all 25 ships down, whether or not the player still
            ' has tanks.
            If (ComandoAlieno.Level = LASTLEVEL) And (ComandoAlieno.ShipDown = clsAlienCommand.SHIPPERLEVEL) Then
                If ComandoTerrestre.NumTanks > 0 Then
                    msg = "Sei un GRANDE! Anche gli Alieni riconoscono il tuo valore, " & _
                          "ed hanno deciso di stipulare la PACE PERPETUA con la " & _
                          "Terra. A te la riconoscenza di tutto il genere umano, " & _
                          "Gloria, ricchezza e potere! (Gloria è la bellissima " & _
                          "figlia del presidente mondiale)."
                Else
                    msg = "Sei stato un GRANDE! Anche gli Alieni hanno riconosciuto il tuo " & _
                          "valore, ed hanno deciso di stipulare la PACE PERPETUA " & _
                          "con la Terra. Il tuo gesto eroico merita la riconoscenza " & _
                          "di tutto il genere umano: ti sei immolato per salvare " & _
                          "l'umanità. Ti faranno un bel monumento alla memoria! " & _
                          "Non sei contento ?"

                End If
            Else
                If ComandoTerrestre.NumTanks > 0 Then
                    If ComandoAlieno.NumAlienDead = 0 Then
                        msg = "Atterrano gli Alieni e ti portano in trionfo, ringraziandoti " & _
                              "dell'eccellente lavoro svolto come infiltrato sul " & _
                              "pianeta Terra. La tua collaborazione è " & _
                              "stata determinante per il pieno successo dell'invasione. " & _
                              "Puoi aspirare a grandi cariche sotto il nuovo dominio " & _
                              "Alieno. Anche la principessina Aliena vuole la tua mano! " & _
                              "(Peccato che somigli più a un polipo che a una ragazza)."
                    Else
                        msg = "Nonostante la tua strenua difesa, gli Alieni sono " & _
                              "riusciti a sbarcare sulla Terra. Per tua disgrazia " & _
                              "ti hanno catturato vivo, dopo che ne hai uccisi " & _
                              CStr(ComandoAlieno.NumAlienDead) & ". Non vorrei proprio " & _
                              "essere nei tuoi panni!"
                    End If
                Else
                    msg = "Nonostante la tua eroica resistenza, gli Alieni sono " & _
                          "riusciti a sbarcare sulla Terra. Comunque a te " & _
                          "poco importa, dal momento che sei morto prima di " & _
                          "assistere allo sbarco!"
                End If
            End If
            ' Riproduce il messaggio con la musica di sottofondo
            VisualizzaMessaggioConMusica(msg)
        End If
        '
        ' disegna la lista dei punteggi migliori
        DisplayRecords()
        '
        ' svuota la tastiera
        GameKeyboard.Reset()
        ' visualizza il messaggio di fine partita
        GameScreen.Locate(20, 15)
        GameScreen.Print("Premi INVIO o SPAZIO per continuare - ESC per uscire")
        GameScreen.Update()
        ' dice di non uscire fuori dal programma
        FlagFineProgramma = False
        ' attende la pressione di un tasto
        Do
            ' ciclo di attesa
            GameTimer.AwaitInstant()
            ' Only Space, Enter and ESC end this wait. FlagFineProgramma was cleared just before,
            ' so an ESC that quit the game does not by itself end the program.
            Select Case GameKeyboard.InKey()
                Case ChrW(Keys.Space), ChrW(Keys.Enter) ' finita la partita, un altra?
                    Exit Do
                Case ChrW(Keys.Escape) ' finita la partita, ESCI
                    FlagFineProgramma = True
                    Exit Do
            End Select
        Loop

    End Sub

    Public Sub TerminaProgramma()

        ' Ferma il timer
        GameTimer.Stop()
        ' Rilascia l'oggetto visualizzazione
        GameScreen.Dispose()


    End Sub

    ''' <summary>
    ''' The table file .\alien.rec is relative to the current directory. Each line holds a score
    ''' followed by a name, best first. Reading stops at end of file, at a zero score, or after 10
    ''' entries.
    ''' </summary>
    Public Sub DisplayRecords()
        ' Visualizza i 10 migliori punteggi e permette all'eventuale vincitore
        ' di inserire il proprio nome. Displays existing top 10 records
        ' table. Checks for, and allows for entry of, new record.
        Dim Newname As String
        Dim Counterslot As Integer
        Dim Topscore() As Long
        Dim Topname() As String
        Dim Farg As Integer

        ' dimensiona le tabelle dei record
        ReDim Topscore(10)
        ReDim Topname(10)
        ' primo record
        Farg = 1
        ' crea il file se non esiste
        FileOpen(1, ".\alien.rec", OpenMode.Binary, -1, -1, -1)
        FileClose(1)

        ' riapre il file 1 in lettura
        FileOpen(1, ".\alien.rec", OpenMode.Input, -1, -1, -1)

        ' legge i record finché non finisce il file
        Do Until EOF(1)
            ' legge il file un record per volta
            Input(1, Topscore(Farg))
            ' controlla la fine del file
            If Topscore(Farg) = 0 Or EOF(1) Then Exit Do
            ' legge il prossimo campo
            Topname(Farg) = LineInput(1)
            ' Farg ends as the number of entries read plus one.
            Farg = Farg + 1
            If Farg > 10 Then Exit Do
        Loop

        ' chiude il file
        FileClose(1)

        ' disegna lo sfondo
        DisegnaSfondo()

        GameScreen.Locate(4, 20)
        GameScreen.Print("Everytime Top Best High Score Recordmen:")
        ' visualizza i records
        For Counterslot = 1 To Farg - 1
            GameScreen.Locate(5 + Counterslot, 20)
            GameScreen.Print( _
                Right(" " & CStr(Counterslot), 2) & _
                ") " & CStr(Topscore(Counterslot)), True)
            GameScreen.Locate(5 + Counterslot, 40)
            GameScreen.Print(Topname(Counterslot))
        Next

        ' visualizza l'attuale punteggio
        GameScreen.Locate(5 + Counterslot + 1, 20)
        GameScreen.Print("Your score: " & CStr(ComandoTerrestre.Score))

        ' Controlla se il giocatore ha un nuovo record nella Top 10
        For Farg = 1 To 10

            ' Strict greater-than: a score equal to an entry ranks below it, and a score of 0
            ' never enters. The first slot beaten becomes the new position.
            If ComandoTerrestre.Score > Topscore(Farg) Then
                ' il record è battuto

                ' avvisa l'utente del nuovo record
                PlaySound(enumSound.SNDTADA)

                ' Aggiorna lo schermo
                GameScreen.Update()

                'ottiene il nuovo nome
                Newname = InputBox( _
                        "New record! Input Your Name: ", _
                        GameWindow.Text, _
                        "", GameWindow.Left + GameWindow.Width \ 4, _
                        GameWindow.Top + 3 * GameWindow.Height \ 4)
                ' Controlla se è stato inserito un nome
                If Newname = "" Then Exit For
                ' Inserisce il nuovo record al suo posto
                For Counterslot = 10 To Farg + 1 Step -1
                    ' Shifting from the bottom up moves each entry down one slot; the old tenth
                    ' entry is dropped.
                    Topscore(Counterslot) = Topscore(Counterslot - 1)
                    Topname(Counterslot) = Topname(Counterslot - 1)
                Next
                ' This is reached only with a non-empty name. A cancelled or empty InputBox leaves
                ' both the table and the file unchanged.
                Topscore(Farg) = ComandoTerrestre.Score
                Topname(Farg) = Newname
                ' Ripete il salvataggio del file
                FileOpen(1, ".\alien.rec", OpenMode.Output, -1, -1, -1)
                Counterslot = 1
                Do
                    ' The file is rewritten whole. Writing stops after slot 10 or before the first
                    ' empty slot.
                    PrintLine(1, Topscore(Counterslot), Topname(Counterslot))
                    Counterslot = Counterslot + 1
                    If Counterslot > 10 Then Exit Do
                    If Topscore(Counterslot) = 0 Then Exit Do
                Loop
                FileClose(1)

                ' disegna lo sfondo
                DisegnaSfondo()

                ' mostra le voci in classifica modificate
                GameScreen.Locate(4, 20)
                GameScreen.Print("Everytime Top Best High Score Recordmen:")

                For Counterslot = 1 To 10
                    If Topscore(Counterslot) = 0 Then Exit For
                    GameScreen.Locate(5 + Counterslot, 20)
                    GameScreen.Print( _
                        Right(" " & CStr(Counterslot), 2) & _
                        ") " & CStr(Topscore(Counterslot)), True)
                    GameScreen.Locate(5 + Counterslot, 40)
                    GameScreen.Print(Topname(Counterslot))
                Next

                ' Only one slot is taken, so no further comparisons are made.
                Exit For
            End If

        Next

    End Sub

    Public Sub PauseGame()

        ' Ferma il gioco e visualizza il messaggio "Game Paused". Resume
        ' play when the user presses space bar
        GameScreen.BigMessage("Game paused. Press SPACE to resume.")

        ' rilascia il tasto sospensione
        GameKeyboard.Reset(Keys.Space)

        ' Space is reset before this loop so the press that caused the pause is not taken as
        ' resume. It is reset again after so the resume press does not pause again. DoEvents keeps
        ' key events arriving while the loop runs on the window's thread.
        Do
            ' attende il tasto
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(10)
        Loop While Not GameKeyboard.IsPressed(Keys.Space)

        ' azzera il SPACE
        GameKeyboard.Reset(Keys.Space)

    End Sub

    Private Sub GameWindow_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles GameWindow.LostFocus
        ' Pauses only during a game. FlagFinePartita is True during startup, the intro and the
        ' result screens.
        If Not FlagFinePartita Then PauseGame()
    End Sub

End Module
End Namespace

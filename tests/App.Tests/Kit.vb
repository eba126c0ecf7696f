Imports System.Drawing
Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms
Imports Alien
Imports Microsoft.DirectX.DirectSound

' The game keeps one window and its state in a module, so its tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives mainAlien as Main does. Keys go to the game's own form, and scripted steps run on a timer
''' whose ticks come while the game itself waits and pumps messages.
''' </summary>
Module Kit
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance

    Function Field(ByVal name As String) As Object
        Return GetType(mainAlien).GetField(name, Hidden).GetValue(Nothing)
    End Function

    Sub SetField(ByVal name As String, ByVal value As Object)
        GetType(mainAlien).GetField(name, Hidden).SetValue(Nothing, value)
    End Sub

    Function Window() As frmAlien
        Return CType(Field("_GameWindow"), frmAlien)
    End Function

    Function Earth() As clsEarthlingCommand
        Return CType(Field("ComandoTerrestre"), clsEarthlingCommand)
    End Function

    Function Aliens() As clsAlienCommand
        Return CType(Field("ComandoAlieno"), clsAlienCommand)
    End Function

    Function Playing(ByVal buffer As String) As Boolean
        Return CType(Field(buffer), SecondaryBuffer).Status.Playing
    End Function

    Sub Raise(ByVal form As Form, ByVal handler As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(handler, Hidden).Invoke(form, New Object() {e})
    End Sub

    Sub Down(ByVal k As Keys, Optional ByVal form As Form = Nothing)
        Raise(If(form, Window()), "OnKeyDown", New KeyEventArgs(k))
    End Sub

    Sub Up(ByVal k As Keys, Optional ByVal form As Form = Nothing)
        Raise(If(form, Window()), "OnKeyUp", New KeyEventArgs(k))
    End Sub

    ''' <summary>
    ''' A press and release within one tick: only typed input (InKey) sees it, not the play keys.
    ''' </summary>
    Sub Tap(ByVal k As Keys, Optional ByVal form As Form = Nothing)
        Down(k, form)
        Raise(If(form, Window()), "OnKeyPress", New KeyPressEventArgs(ChrW(k)))
        Up(k, form)
    End Sub

    ''' <summary>
    ''' Runs a step on each tick until it returns True. A step that throws stops the timer.
    ''' </summary>
    Sub Every(ByVal stepFn As Func(Of Boolean))
        Dim t As New Timer With {.Interval = 5}
        AddHandler t.Tick, Sub()
                               t.Stop()
                               If Not stepFn() Then t.Start()
                           End Sub
        t.Start()
    End Sub

    ''' <summary>
    ''' IniziaProgramma with the story cut short by ESC, then a fast clock.
    ''' </summary>
    Sub StartProgram()
        Environment.CurrentDirectory = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "alien-tests")).FullName
        IO.File.Delete(".\alien.rec")
        Dim oldKeyboard As Object = Field("GameKeyboard"), started As Boolean
        Every(Function()
                  If Not started AndAlso Field("GameKeyboard") IsNot oldKeyboard Then Tap(Keys.Escape)
                  Return started
              End Function)
        mainAlien.IniziaProgramma()
        started = True
        Window().timerClock.Interval = 1
    End Sub

    Sub NewGame()
        StartProgram()
        Rnd(-1)
        Randomize(7)
        mainAlien.IniziaPartita()
        mainAlien.IniziaSchema()
    End Sub

    Sub Frames(Optional ByVal n As Integer = 1)
        For i As Integer = 1 To n
            mainAlien.EseguiCicloGioco()
        Next
    End Sub

    Function Screen() As Bitmap
        Return CType(Window().picScreen.Image, Bitmap)
    End Function

    ''' <summary>
    ''' Pixels in a box of the screen that differ from the screen's top left corner.
    ''' </summary>
    Function Ink(ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As Integer
        Dim scr As Bitmap = Screen(), bg As Integer = scr.GetPixel(0, 0).ToArgb()
        Return (From px In Enumerable.Range(x, w), py In Enumerable.Range(y, h)
                Where scr.GetPixel(px, py).ToArgb() <> bg).Count()
    End Function

    ''' <summary>
    ''' True when a text row of the screen holds text from a column on, as clsScreen prints it
    ''' (whole, or letter by letter), and nothing else to the right.
    ''' </summary>
    Function Shows(ByVal text As String, ByVal row As Integer, ByVal col As Integer, Optional ByVal byLetter As Boolean = False) As Boolean
        Dim scr As Bitmap = Screen(), x As Integer = (col - 1) * 8, y As Integer = (row - 1) * 20
        Dim want As New Bitmap(scr)
        Using g As Graphics = Graphics.FromImage(want), f As New Font(FontFamily.GenericMonospace, 10),
              grey As New SolidBrush(Color.FromArgb(170, 170, 170)), bg As New SolidBrush(scr.GetPixel(scr.Width - 1, y + 10))
            g.FillRectangle(bg, x, y, scr.Width - x, 20)
            For Each part As String In If(byLetter, text.Select(Function(c) CStr(c)).ToArray(), {text})
                g.DrawString(part, f, grey, x, y)
                x += 8 * part.Length
            Next
        End Using
        Return Enumerable.Range((col - 1) * 8, scr.Width - (col - 1) * 8).All(
            Function(px) Enumerable.Range(y, 20).All(Function(py) scr.GetPixel(px, py) = want.GetPixel(px, py)))
    End Function

    ''' <summary>
    ''' Answers each name prompt (Interaction.InputBox) with the next name, then empty ones. The
    ''' function returned stops the answering and tells how many prompts came.
    ''' </summary>
    Function AnswerPrompts(ByVal ParamArray names As String()) As Func(Of Integer)
        Dim asked As Integer, over As Boolean
        Every(Function()
                  If over Then Return True
                  For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                      If TypeOf f Is frmAlien OrElse Not f.Visible Then Continue For
                      f.Controls.OfType(Of TextBox)().Single().Text = If(asked < names.Length, names(asked), "")
                      asked += 1
                      f.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
                  Next
                  Return False
              End Function)
        Return Function()
                   over = True
                   Return asked
               End Function
    End Function

    ''' <summary>
    ''' A sprite of the given picture, still, at a place.
    ''' </summary>
    Function Sprite(ByVal pic As PictureBox, ByVal x As Integer, ByVal y As Integer) As clsSprite
        Return New clsSprite(CType(pic.Image, Bitmap)) With {.posx = x, .posy = y}
    End Function

    ''' <summary>
    ''' Runs VisualizzaRisultato after a game that ended without ESC: waits until the message's first
    ''' line is typed, cuts it short with ESC and answers the table with Enter. Returns whether the
    ''' first line was the one given.
    ''' </summary>
    Function ShowResult(ByVal firstLine As String) As Boolean
        Dim matched As Boolean, phase As Integer
        SetField("FlagFineProgramma", False)
        Every(Function()
                  If phase = 0 AndAlso Ink(0, 120, Screen().Width, 20) > 0 Then
                      matched = Shows(firstLine, 6, 20, True)
                      phase = 1
                  End If
                  If phase = 1 Then Tap(Keys.Escape) : phase = 2 : Return False
                  If phase = 2 AndAlso Shows("Premi INVIO o SPAZIO per continuare - ESC per uscire", 20, 15) Then Tap(Keys.Enter) : Return True
                  Return False
              End Function)
        mainAlien.VisualizzaRisultato()
        Return matched
    End Function
End Module

''' <summary>
''' Tests drive the Twenty One window through its named controls and check its labels, buttons and
''' status. Game arms CloseWelcome's timer before showing the window, then pumps DoEvents until the
''' welcome dialog has been found and closed or five seconds pass. The helpers parse label text back
''' into ranks and totals, and Result rebuilds the message the totals call for, so each test
''' compares the status with it.
''' </summary>
Public Class GameTests
  Dim welcome As Form

  ' Closes the modal welcome dialog once it is open, then lets read look at it before Show disposes it.
  Sub CloseWelcome(Optional read As Action = Nothing)
    ' The timer is started before the dialog opens because the opening call does not return while
    ' the dialog is up; each 50 ms tick looks for it by its title.
    Dim t As New Timer With {.Interval = 50, .Enabled = True}
    AddHandler t.Tick, Sub()
                         welcome = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Text.StartsWith("Welcome"))
                         If welcome IsNot Nothing Then t.Stop() : welcome.Close() : read?.Invoke()
                       End Sub
  End Sub

  ' Shows the main window as the program does; it must open the welcome dialog.
  Function Game() As Form
    CloseWelcome()
    Game = New Form1
    Game.Show()
    Dim t0 = Environment.TickCount
    Do While welcome Is Nothing And Environment.TickCount - t0 < 5000
      Application.DoEvents()
    Loop
    Assert.NotNull(welcome)
  End Function

  Function Part(f As Form, name As String) As Object
    Return f.Controls(name)
  End Function

  Function Ranks(f As Form, name As String) As String()
    ' For "You: A 10 K = 21", splitting on ':' and '=' leaves " A 10 K ", giving A, 10 and K; an
    ' empty hand gives no entries.
    Return Part(f, name).Text.Split(":"c, "="c)(1).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
  End Function

  Function Total(f As Form, name As String) As Integer
    Return CInt(Part(f, name).Text.Split("="c)(1))
  End Function

  ' The result that the two totals give, once a game has ended.
  Function Result(f As Form) As String
    Dim p = Total(f, "you"), c = Total(f, "computer")
    ' The player's bust is checked first because the window ends the game on it before the
    ' computer moves.
    Return If(p > 21, "You went over 21. You lose!", If(c > 21, "The computer went over 21. You win!", If(p > c, "You win!", If(p < c, "The computer wins!", "Draw!"))))
  End Function

  <Fact> Sub WelcomeHoldsItsButtons()
    Dim homepage As Control = Nothing, width = 0
    CloseWelcome(Sub()
                   homepage = welcome.Controls("homepage")
                   width = welcome.Controls("playasia").BackgroundImage.Width
                 End Sub)
    Call New Intro().Show()
    Assert.NotNull(homepage)
    Assert.Equal(300, width)
  End Sub

  <Fact> Sub PickingOver21LosesAndTheStatisticsCountDown()
    Dim f = Game()
    Do
      Part(f, "newgame").PerformClick()
      Do While Part(f, "pick").Enabled
        Part(f, "pick").PerformClick()
      Loop
    Loop Until Total(f, "you") > 21
    Assert.Contains("You lose", Part(f, "status").Text)
    Dim hands = Ranks(f, "you").Concat(Ranks(f, "computer")).Select(Function(r) If(r = "A", 1, If(Val(r) > 0, Val(r), 10)))
    Dim counts = Text.RegularExpressions.Regex.Matches(Part(f, "stats").Text, ": (\d+)")
    ' The first match is the cards-left count and matches 1 to 10 are the per-value counts; after
    ' K, 9, 5 against Q, 7 the 10s count is 16 - 2 = 14.
    Assert.Equal(52 - hands.Count, CInt(counts(0).Groups(1).Value))
    Dim values = Enumerable.Range(1, 10)
    Assert.Equal(values.Select(Function(v) If(v = 10, 16, 4) - hands.Count(Function(h) h = v)), values.Select(Function(v) CInt(counts(v).Groups(1).Value)))
  End Sub

  <Fact> Sub StickingAtOnceLetsTheComputerFinish()
    Dim f = Game()
    Part(f, "stick").PerformClick()
    Assert.InRange(Total(f, "computer"), 17, 30)
    Assert.Equal(Result(f), Part(f, "status").Text)
    Assert.False(Part(f, "pick").Enabled)
  End Sub

  <Fact> Sub NewGameRestoresTheFullDeck()
    Dim f = Game()
    Part(f, "stick").PerformClick()
    Part(f, "newgame").PerformClick()
    Assert.StartsWith("Cards left: 52", Part(f, "stats").Text)
    Assert.Empty(Ranks(f, "you").Concat(Ranks(f, "computer")))
    Assert.True(Part(f, "pick").Enabled)
  End Sub

  <Fact> Sub EveryEndingShowsTheResultTheTotalsGive()
    Dim f = Game(), seen As New HashSet(Of String)
    ' Sticking at 17 or more, games repeat until all five endings have appeared.
    Do Until seen.Count = 5
      Part(f, "newgame").PerformClick()
      Do While Part(f, "pick").Enabled
        Part(f, If(Total(f, "you") < 17, "pick", "stick")).PerformClick()
      Loop
      Assert.Equal(Result(f), Part(f, "status").Text)
      seen.Add(Result(f))
    Loop
  End Sub
End Class

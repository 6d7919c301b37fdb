''' <summary>
''' The main window: Twenty One against the computer, as the welcome dialog's How To Play tells it.
''' </summary>
Public Class Form1
  Inherits Form
  ''' <summary>
  ''' Dealing, scoring and the computer's turn all share this state; NewGame replaces the deck and
  ''' both hands and clears both flags, and the labels are only rewritten by Display and Finish.
  ''' </summary>
  Dim txt_font As Font = New Font("Arial", 12, FontStyle.Regular)
  Dim rand As New Random
  ' Cards are ranks 1 (A) to 13 (K); a hand is the list of the ranks taken.
  Dim deck, mine, cpu As List(Of Integer)
  Dim istuck, cstuck As Boolean
  Dim you, comp, stats, status As Label
  Dim pick, stick As Button

  Sub New()
    Text = "Twenty One v0.3a (06/10/2024)"
    ClientSize = New Size(480, 230)
    you = New Label With {.Name = "you", .Font = txt_font, .AutoSize = True, .Top = 10, .Left = 10}
    comp = New Label With {.Name = "computer", .Font = txt_font, .AutoSize = True, .Top = 40, .Left = 10}
    stats = New Label With {.Name = "stats", .Font = txt_font, .AutoSize = True, .Top = 70, .Left = 10}
    status = New Label With {.Name = "status", .Font = txt_font, .AutoSize = True, .Top = 140, .Left = 10}
    pick = New Button With {.Name = "pick", .Text = "Pick", .Font = txt_font, .AutoSize = True, .Top = 180, .Left = 10}
    stick = New Button With {.Name = "stick", .Text = "Stick", .Font = txt_font, .AutoSize = True, .Top = 180, .Left = 110}
    Dim again As New Button With {.Name = "newgame", .Text = "New Game", .Font = txt_font, .AutoSize = True, .Top = 180, .Left = 210}
    AddHandler pick.Click, AddressOf PickClick
    AddHandler stick.Click, AddressOf StickClick
    AddHandler again.Click, AddressOf NewGame
    AddHandler Shown, Sub() Call New Intro().Show()
    Controls.AddRange({you, comp, stats, status, pick, stick, again})
    ' This runs after every control exists, because NewGame enables the buttons and Display writes
    ' all three labels from the deck and hands.
    NewGame(Nothing, Nothing)
  End Sub

  Private Sub NewGame(sender As Object, e As EventArgs)
    ' Each rank 1 to 13 appears four times (i Mod 13 + 1), and ordering by a random key per card
    ' shuffles them, so deck(0) is the next card dealt.
    deck = Enumerable.Range(0, 52).Select(Function(i) i Mod 13 + 1).OrderBy(Function(i) rand.Next).ToList
    mine = New List(Of Integer)
    cpu = New List(Of Integer)
    istuck = False
    cstuck = False
    pick.Enabled = True
    stick.Enabled = True
    status.Text = "Your turn."
    Display()
  End Sub

  ' Aces are low: J, Q and K are worth 10, the others their number.
  Private Function Value(c As Integer) As Integer
    Return Math.Min(c, 10)
  End Function

  Private Function Total(hand As List(Of Integer)) As Integer
    Return hand.Sum(AddressOf Value)
  End Function

  Private Sub Take(hand As List(Of Integer))
    ' Cards come off the front of the shuffled list, and Display follows every card so the label
    ' totals track the hands.
    hand.Add(deck(0))
    deck.RemoveAt(0)
    Display()
  End Sub

  Private Sub Display()
    ' Indexes the split list at c - 1, so 1 shows as A, 10 as 10 and 13 as K.
    Dim rank = Function(c As Integer) "A 2 3 4 5 6 7 8 9 10 J Q K".Split(" "c)(c - 1)
    you.Text = "You: " & String.Join(" ", mine.Select(rank)) & " = " & Total(mine)
    comp.Text = "Computer: " & String.Join(" ", cpu.Select(rank)) & " = " & Total(cpu)
    ' A full deck shows 4 for each of 1s to 9s and 16 for 10s, since 10, J, Q and K all score 10.
    stats.Text = "Cards left: " & deck.Count & vbCrLf & String.Join("  ", Enumerable.Range(1, 10).Select(Function(v) v & "s: " & deck.Where(Function(c) Value(c) = v).Count))
  End Sub

  Private Sub Finish(result As String)
    status.Text = result
    pick.Enabled = False
    stick.Enabled = False
  End Sub

  Private Sub PickClick(sender As Object, e As EventArgs)
    Take(mine)
    ' A bust ends the game before the computer moves; otherwise the computer answers each pick
    ' with one move.
    If Total(mine) > 21 Then Finish("You went over 21. You lose!") : Return
    ComputerTurn()
  End Sub

  Private Sub StickClick(sender As Object, e As EventArgs)
    istuck = True
    ComputerTurn()
  End Sub

  ' The computer picks while under 17, else sticks; once the player has stuck it plays on at once.
  Private Sub ComputerTurn()
    Do Until cstuck
      If Total(cpu) < 17 Then
        Take(cpu)
        If Total(cpu) > 21 Then Finish("The computer went over 21. You win!") : Return
      Else
        cstuck = True
      End If
      ' While the player still picks, the computer makes one move per click; once the player has
      ' stuck, it loops until it sticks or busts, e.g. from 12 it takes a 3 (15), then a 9 (24)
      ' and busts.
      If Not istuck Then Exit Do
    Loop
    ' Once cstuck is set, later picks skip the loop and the status reports that the computer
    ' sticks.
    If Not (istuck And cstuck) Then
      status.Text = If(cstuck, "The computer sticks. Your turn.", "Your turn.")
    ElseIf Total(mine) = Total(cpu) Then
      Finish("Draw!")
    Else
      Finish(If(Total(mine) > Total(cpu), "You win!", "The computer wins!"))
    End If
  End Sub

End Class

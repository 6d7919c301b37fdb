' Builds and shows a modal welcome dialog with how-to-play text, a home-page button and an image
' button for a support link. Show stacks each control below the one before it by adding that
' control's Top and Height, then resizes the form to fit. Both buttons share ButtonClick, which
' picks a link by the button's Name and passes it to openwebpage.
Imports System
Imports System.Windows
Imports System.Windows.Forms
Imports System.Drawing

Public Class Intro
  Dim hdr_font As Font = New Font("Arial", 14, FontStyle.Bold)
  Dim txt_font As Font = New Font("Arial", 12, FontStyle.Regular)
  ''' <summary>
  ''' This image name pairs with the link at the same index in url, and adnum selects the pair.
  ''' </summary>
  Dim mypic As String() = {"topcashback.png"}
  Dim url As String() = {"https://www.topcashback.co.uk/ref/REFERRAL_ID"}
  Const adnum = 0

  Sub Show()
    Dim adbutton As Button
    Dim introform As New Form With {.Text = "Welcome to Twenty One v0.3a (06/10/2024)", .ClientSize = New Size(480, 335), .FormBorderStyle = FormBorderStyle.FixedDialog, .MaximizeBox = False, .MinimizeBox = False, .StartPosition = FormStartPosition.CenterParent}

    Dim rand As Random

    Dim label, label2, label3, label4, label5 As Label

    label5 = New Label With {.Width = introform.ClientRectangle.Width, .Font = hdr_font, .Text = "How To Play", .Top = 10, .Left = 10}
    introform.Controls.Add(label5)

    label2 = New Label With {.Font = txt_font, .Width = introform.ClientRectangle.Width, .Text = "* Take turns picking cards against the computer." & vbCrLf, .Left = 10, .Top = label5.Top + label5.Height, .AutoSize = True}
    label2.Text &= "* Score the highest without going over 21 to win!" & vbCrLf
    label2.Text &= "* Deck statistics are displayed to help you!" & vbCrLf
    label2.Text &= "* Aces are low (worth 1)!"
    introform.Controls.Add(label2)

    label = New Label With {.Width = introform.ClientRectangle.Width, .Font = hdr_font, .Text = "Home Page", .Left = 10, .Top = label2.Top + label2.Height + 20}
    introform.Controls.Add(label)

    label3 = New Label With {.Font = txt_font, .AutoSize = True, .Text = "Click the button below to find updates and more applications!", .Top = label.Top + label.Height, .Left = 10}
    introform.Controls.Add(label3)

    Dim homebutton As New Button With {.Name = "homepage", .Text = "https://www.home-page.example", .Font = txt_font, .AutoSize = True, .Top = label3.Top + label3.Height, .Left = 10}
    AddHandler homebutton.Click, AddressOf ButtonClick
    introform.Controls.Add(homebutton)


    label4 = New Label With {.Width = introform.ClientRectangle.Width, .Font = hdr_font, .Top = homebutton.Top + homebutton.Height + 20, .Left = 10, .Text = "Support This Application"}
    introform.Controls.Add(label4)

    rand = New Random
    ' label5 is reassigned here, but the first label is already in the form's Controls, so its
    ' header stays. A MaximumSize with zero height caps only the width, so AutoSize wraps the text
    ' onto more lines.
    label5 = New Label With {.Font = txt_font, .Width = introform.ClientRectangle.Width - 20, .MaximumSize = New Size(introform.ClientRectangle.Width - 20, 0), .AutoSize = True}
    label5.Text &= "Save money shopping online with the UK's"
    label5.Text &= " leading cashback website! Click the button below to find out more!"
    label5.Top = label4.Top + label4.Height
    label5.Left = 10

    introform.Controls.Add(label5)
    Console.WriteLine("Pic:{0}", mypic(adnum))
    ' The Bitmap(Type, String) constructor loads the image as an embedded resource scoped to this
    ' class's namespace. The button takes the image's size and is centred using integer division.
    Dim playbtn As Image = New Bitmap(Me.GetType, mypic(adnum))
    adbutton = New Button
    With adbutton
      .Name = "playasia"
      .BackgroundImage = playbtn
      .Width = playbtn.Width
      .Height = playbtn.Height
      .Left = (introform.ClientSize.Width - adbutton.Width) \ 2
      .Top = label5.Top + label5.Height + 10
    End With
    AddHandler adbutton.Click, AddressOf ButtonClick
    introform.Controls.Add(adbutton)
    ' The height is recomputed from the image button's bottom edge, so the dialog fits however
    ' tall the wrapped text and image turn out.
    introform.ClientSize = New Size(480, adbutton.Top + adbutton.Height + 10)
    ' ShowDialog blocks until the dialog closes. The image is disposed after the form, because the
    ' button paints it until then.
    introform.ShowDialog()
    introform.Dispose()
    playbtn.Dispose()

  End Sub

  Sub update()
  End Sub

  Private Function openwebpage(ByVal myurl As String) As Boolean
    ' UseShellExecute makes the system open the address with its default handler rather than run
    ' it as a program path.
    Dim webprocess As New System.Diagnostics.ProcessStartInfo With {
        .FileName = myurl,
        .UseShellExecute = True
    }
    Process.Start(webprocess)
    Return True
  End Function

  Private Sub ButtonClick(sender As Object, e As EventArgs)
    ' Each case must match a Name set in Show. Any other name does nothing.
    Select Case sender.Name
      Case "homepage"
        openwebpage("https://www.home-page.example")
      Case "playasia"
        openwebpage(url(adnum))
    End Select
  End Sub

End Class

Module Program
  ''' <summary>
  ''' Kicks off the whole operation
  ''' </summary>
  Friend Sub Main(args As String())
    ' Must run before any form or control is created.
    Application.EnableVisualStyles()
    Application.Run(New Form1)
  End Sub

End Module

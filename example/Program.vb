''' <summary>
''' Hides the taskbar and Start button, waits for Enter, then shows them again.
''' </summary>
Module Program
    Sub Main()
        APIs.Hideit()
        Console.WriteLine("The taskbar and Start button are hidden. Press Enter to show them again.")
        Console.ReadLine()
        APIs.Showit()
    End Sub
End Module

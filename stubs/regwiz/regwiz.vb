' Stand-in for the maker's registration wizard, which can't be had here. It always refuses: it
' registers nothing, appends its command line to regwiz.log in the current directory and says that
' registration is not available here.
Module regwiz

    Sub Main()
        IO.File.AppendAllText("regwiz.log", Command() & vbCrLf)
        Console.WriteLine("Registration is not available here.")
    End Sub

End Module

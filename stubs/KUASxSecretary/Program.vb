' Stand-in for KUASxSecretary, the program that AutoUpdate updates: shows that it started.
Module Program

    Sub Main()
        Console.WriteLine("KUASxSecretary " & GetType(Program).Assembly.GetName().Version.ToString() & " started")
    End Sub

End Module

' Prints md5_PPC, md5_16 and the text for each command-line argument.
Module Program

    Sub Main(args As String())
        For Each sarg As String In args
            Console.WriteLine(modMD5.md5_PPC(sarg) & " " & modMD5.md5_16(sarg) & " " & sarg)
        Next
    End Sub

End Module

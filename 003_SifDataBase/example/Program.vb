''' <summary>
''' Builds the SpecPrint database from an INI and a SIF file: SifExample INI SIF
''' </summary>
Module Program
    Sub Main(ByVal args As String())
        If args.Length < 2 Then
            Console.WriteLine("usage: SifExample INI SIF")
            Environment.Exit(2)
        End If
        Dim created As Boolean = New clsMain().CreateSifDatabase(args(0), args(1))
        Console.WriteLine("CreateSifDatabase returned " & created)
        Console.WriteLine("Database: " & New clsFile().MDBPath())
    End Sub
End Module

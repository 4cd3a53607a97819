''' <summary>
''' Loads a MIB, or a CSV export when the name ends in .csv, as a COM client does, and prints every
''' record. Arguments: the file to load, and the folder whose Mibs subfolder holds the imports.
''' </summary>
Module Program

    Sub Main(ByVal args() As String)
        Dim mib As Object = CreateObject("peltefen.load")

        If args(0).EndsWith(".csv") Then
            mib.LoadCsv(args(0))
        Else
            mib.LoadMib(args(0), args(1))
        End If

        Console.WriteLine("CountOfObjects: " & mib.CountOfObjects)
        Console.WriteLine("CountOfExcludeObjects: " & mib.CountOfExcludeObjects)
        Do
            Console.WriteLine(String.Join(" | ", mib.OID, mib.Name, mib.Syntax, mib.Units, mib.Access, mib.Status, mib.Parent, mib.Description))
        Loop While mib.Next
        Console.WriteLine("Unknown_Parents: " & mib.Unknown_Parents)
        Console.WriteLine("NotFound_Mibs: " & mib.NotFound_Mibs)
    End Sub

End Module

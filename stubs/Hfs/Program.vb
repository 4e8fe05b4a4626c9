' Starts the HFS stand-in: dotnet run --project stubs/Hfs -- FOLDER PORT
Module Program
    Function Main(args As String()) As Integer
        If args.Length <> 2 Then
            Console.Error.WriteLine("usage: Hfs FOLDER PORT")
            Return 2
        End If
        Dim server As New HfsServer(args(0), CInt(args(1)))
        Console.WriteLine("HFS stand-in sharing " & IO.Path.GetFullPath(args(0)) & " at http://127.0.0.1:" & args(1) & "/")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
        Return 0
    End Function
End Module

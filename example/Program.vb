' Plays the part of the calling program: Example <file> <kind> [YupaMidasi]
Module Program
    Function Main(ByVal args As String()) As Integer
        Dim RetPath As String = ""
        Dim RetKind As String = ""
        Dim YupaMidasi As String = Nothing
        ' The optional third argument becomes YupaMidasi; without it the value stays Nothing.
        If args.Length > 2 Then YupaMidasi = args(2)
        Dim ErrMsg As String = YPRFileConvert.BusClass.Main(IO.Path.GetFullPath(args(0)), args(1), RetPath, RetKind, YupaMidasi)
        ' A non-empty message means failure and exit code 1; otherwise the output path and the
        ' kind are printed.
        If ErrMsg <> "" Then
            Console.WriteLine(ErrMsg)
            Return 1
        End If
        Console.WriteLine(RetPath)
        Console.WriteLine(RetKind)
        Return 0
    End Function
End Module

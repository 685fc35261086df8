''' <summary>
''' Converts as the calling program does: the files are written into a folder of their own, the
''' first is given to BusClass.Main, and the output is read back.
''' </summary>
Friend Class Conv
    Public Err As String
    Public Kind As String = ""
    Public Lines As String()
    Public Folder As String

    Public Shared Function Run(ByVal argKind As String, ByVal text As String, Optional ByVal YupaMidasi As String = Nothing,
                               Optional ByVal enc As Encoding = Nothing, Optional ByVal others As String() = Nothing) As Conv
        Dim c As New Conv
        c.Folder = Path.Combine(Path.GetTempPath(), "yprfc_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(c.Folder)
        Dim input As String = Path.Combine(c.Folder, "in.csv")
        File.WriteAllText(input, text, If(enc, New UTF8Encoding(False)))
        If others IsNot Nothing Then
            For i As Integer = 0 To others.Length - 1
                File.WriteAllText(Path.Combine(c.Folder, "other" & i & ".csv"), others(i), New UTF8Encoding(False))
            Next
        End If
        Dim RetPath As String = ""
        c.Err = BusClass.Main(input, argKind, RetPath, c.Kind, YupaMidasi)
        If c.Err = "" Then
            Dim outEnc As Encoding = If(c.Kind = "AMAZON", Encoding.UTF8, Encoding.GetEncoding("Shift_JIS"))
            c.Lines = File.ReadAllText(RetPath, outEnc).Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        End If
        Return c
    End Function

    ''' <summary>The value under an output header, in the data line numbered from 1.</summary>
    Public Function Cell(ByVal line As Integer, ByVal header As String) As String
        Dim heads As String() = Lines(0).Split(","c)
        Return Lines(line).Split(","c)(Array.IndexOf(heads, """" & header & """")).Trim(""""c)
    End Function

    ''' <summary>The values under the headers, in the data line numbered from 1.</summary>
    Public Function Cells(ByVal line As Integer, ByVal ParamArray headers As String()) As String()
        Return headers.Select(Function(h) Cell(line, h)).ToArray()
    End Function

    ''' <summary>The values under a header, in every data line.</summary>
    Public Function Column(ByVal header As String) As String()
        Return Enumerable.Range(1, Lines.Length - 1).Select(Function(i) Cell(i, header)).ToArray()
    End Function

    ''' <summary>Files other than the input left in the folder.</summary>
    Public Function Outputs() As String()
        Return Directory.GetFiles(Folder, "YPRFC_*")
    End Function
End Class

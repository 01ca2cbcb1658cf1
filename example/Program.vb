' Copies a file the way SolvaRa's callers use fFILE: pick it, read it, pick where to save it, write the copy.
Module Program
    ''' <summary>
    ''' WithEvents lets the Handles clauses below receive the onError and onClose events of this one
    ''' shared instance.
    ''' </summary>
    Private WithEvents Files As New SolvaRa.fFILE

    Private Sub Files_onError(Description As String) Handles Files.onError
        Console.WriteLine("onError: " & Description)
    End Sub

    Private Sub Files_onClose() Handles Files.onClose
        Console.WriteLine("onClose")
    End Sub

    Sub Main()
        Files.FileDialog_Filter = "Text files|*.txt|All files|*.*"
        Dim source = Files.OpenFileDialog()
        ' Cancelling the dialog gives an empty path, so the program stops before any file is
        ' opened.
        If source = "" OrElse Not Files.Open(source, IO.FileAccess.Read) Then Return
        Console.WriteLine("Picked " & source)
        ' The upper bound is rwLength minus one, so an 11-byte file gives data(10), which is
        ' exactly 11 bytes.
        Dim data(Files.rwLength() - 1) As Byte
        Files.ReadByte(data, data.Length)
        ' Create returns False while a file is still open, so this Close must come first.
        Files.Close()

        Files.FileDialog_DefaultExt = "txt"
        ' Because DefaultExt is "txt", accepting the extensionless name "copy" yields "copy.txt".
        Dim copy = Files.SaveFileDialog(IO.Path.Combine(IO.Path.GetDirectoryName(source), "copy"))
        If copy = "" OrElse Not Files.Create(copy) Then Return
        Files.Write(data, data.Length)
        Files.Close()
        Console.WriteLine("Saved " & copy)
        Console.WriteLine("Length of " & source & ": " & Files.Length(source))
        Console.WriteLine("Length of " & copy & ": " & Files.Length(copy))
    End Sub
End Module

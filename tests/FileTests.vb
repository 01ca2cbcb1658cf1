Imports System.IO
Imports Xunit

' Exists, Renname, Delete, Length, Create and Open on real files in a folder of their own.
Public Class FileTests
    Inherits Caller
    ''' <summary>
    ''' Counts onClose events, so the test can show that a second Close does not raise another one.
    ''' </summary>
    Private Closes As Integer

    Public Sub New()
        AddHandler F.onClose, Sub() Closes += 1
    End Sub

    ''' <summary>
    ''' Make returns the full path by assigning to the function name. The default text is 11 bytes
    ''' long, which Length_ReturnsTheSize relies on.
    ''' </summary>
    Private Function Make(Name As String, Optional Text As String = "hello world") As String
        Make = Path.Combine(Dir, Name)
        File.WriteAllText(Make, Text)
    End Function

    <Fact>
    Public Sub Exists_TellsWhetherTheFileIsThere()
        Assert.True(F.Exists(Make("a.txt")))
        Assert.False(F.Exists(Path.Combine(Dir, "none.txt")))
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub Renname_MovesTheFile()
        Dim src = Make("a.txt")
        Dim dest = Path.Combine(Dir, "b.txt")
        F.Renname(src, dest)
        Assert.False(File.Exists(src))
        Assert.Equal("hello world", File.ReadAllText(dest))
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub Renname_FailureRaisesOnErrorWithNumberFirst()
        F.Renname(Path.Combine(Dir, "none.txt"), Path.Combine(Dir, "b.txt"))
        ' The single message must start with digits, then a space, then a non-space character.
        Assert.Matches("^\d+ \S", Assert.Single(Errors))
    End Sub

    <Fact>
    Public Sub Delete_RemovesTheFile_AMissingFileIsNoError()
        Dim name = Make("a.txt")
        F.Delete(name)
        Assert.False(File.Exists(name))
        ' Deleting a file that is already gone raises no onError.
        F.Delete(name)
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub Length_ReturnsTheSize()
        ' The 11 is the byte length of "hello world".
        Assert.Equal(11L, F.Length(Make("a.txt")))
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub Length_MissingFileRaisesOnErrorAndReturnsZero()
        Assert.Equal(0L, F.Length(Path.Combine(Dir, "none.txt")))
        Assert.Single(Errors)
    End Sub

    <Fact>
    Public Sub Create_WritesTheFile_CloseFiresOnClose()
        Dim name = Path.Combine(Dir, "new.txt")
        Assert.True(F.Create(name))
        ' The count of 3 limits the write to "ABC", dropping the 68.
        Assert.True(F.Write(New Byte() {65, 66, 67, 68}, 3))
        Assert.True(F.WriteString("xyz"))
        F.Close()
        ' The second Close has nothing open, so Closes stays at 1.
        F.Close()
        Assert.Equal(1, Closes)
        Assert.Equal("ABCxyz", File.ReadAllText(name))
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub Create_TruncatesAnExistingFile()
        Dim name = Make("a.txt")
        Assert.True(F.Create(name))
        F.Close()
        Assert.Equal(0L, New FileInfo(name).Length)
    End Sub

    <Fact>
    Public Sub CreateOrOpen_WhileAFileIsOpenReturnsFalseWithoutOnError()
        Dim other = Make("b.txt")
        Assert.True(F.Create(Path.Combine(Dir, "a.txt")))
        ' While a.txt is open, every Create and Open returns False quietly, and c.txt is never
        ' made.
        Assert.False(F.Create(Path.Combine(Dir, "c.txt")))
        Assert.False(F.Open(other))
        Assert.False(F.Open(other, FileAccess.Read))
        Assert.False(File.Exists(Path.Combine(Dir, "c.txt")))
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub Open_SeeksReadsAndWrites()
        Dim name = Make("a.txt")
        Assert.True(F.Open(name))
        Assert.Equal(11, F.rwLength())
        ' Position 6 is just after "hello ". Asking for 10 bytes gets only the 5 that remain, and
        ' the count read is returned.
        Assert.True(F.Seek(6))
        Dim text As String = ""
        Assert.Equal(5, F.ReadString(text, 10))
        Assert.Equal("world", text)
        Dim bytes(1) As Byte
        Assert.True(F.Seek(0))
        Assert.Equal(2, F.ReadByte(bytes, 2))
        ' These are the ASCII codes of "h" and "e".
        Assert.Equal(New Byte() {104, 101}, bytes)
        Assert.True(F.Seek(0))
        ' Open without an access argument allows writing. The write replaces byte 0 in place
        ' without truncating, giving "Jello world".
        Assert.True(F.WriteString("J"))
        F.Close()
        Assert.Equal("Jello world", File.ReadAllText(name))
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub Open_ErrorPathsRaiseOnError()
        ' rwLength with nothing open returns 0 and is the first of the three expected onError
        ' events. The missing file and the write to a read-only handle are the other two.
        Assert.Equal(0, F.rwLength())
        Assert.False(F.Open(Path.Combine(Dir, "none.txt")))
        Dim name = Make("a.txt")
        Assert.True(F.Open(name, FileAccess.Read))
        ' The write fails on a read-only handle, so the file keeps its text.
        Assert.False(F.Write(New Byte() {65}, 1))
        F.Close()
        Assert.Equal(3, Errors.Count)
        Assert.Equal("hello world", File.ReadAllText(name))
    End Sub
End Class

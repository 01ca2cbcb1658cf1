Imports System.IO
Imports Xunit

' OpenFileDialog, SaveFileDialog and OpenFolderDialog on Mono's real dialogs, answered through xdotool as a user would (needs an X display).
Public Class DialogTests
    Inherits Caller

    ''' <summary>
    ''' The Filter and DefaultExt set here are expected to be empty again after each file dialog
    ''' call.
    ''' </summary>
    Public Sub New()
        F.FileDialog_Filter = "Text|*.txt|All files|*.*"
        F.FileDialog_DefaultExt = "csv"
    End Sub

    ' Has answer.sh answer the next dialog titled Title: type Keys and press Return, or press Escape when Keys is Nothing.
    Private Shared Function Answer(Title As String, Optional Keys As String = "") As Process
        ' The script path, Title and Keys are each wrapped in single quotes for bash. Keys set to
        ' Nothing drops the third argument, which means Escape. The default "" passes an empty
        ' one, so Return accepts what is preselected.
        Dim script = "'" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "answer.sh") & "' '" & Title & If(Keys Is Nothing, "'", "' '" & Keys & "'")
        Dim answering = Process.Start(New ProcessStartInfo("bash", script) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' This waits for answer.sh's first output line before the test goes on to show a dialog.
        answering.StandardOutput.ReadLine()
        Return answering
    End Function

    Private Sub AssertClearedWithoutError()
        Assert.Equal("", F.FileDialog_Filter)
        Assert.Equal("", F.FileDialog_DefaultExt)
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub OpenFileDialog_ReturnsChosenPath()
        Dim chosen = Path.Combine(Dir, "a.txt")
        File.WriteAllText(chosen, "a")
        Answer("Open", chosen)
        Assert.Equal(chosen, F.OpenFileDialog())
        AssertClearedWithoutError()
    End Sub

    <Fact>
    Public Sub OpenFileDialog_CancelReturnsEmpty()
        Answer("Open", Nothing)
        Assert.Equal("", F.OpenFileDialog())
        AssertClearedWithoutError()
    End Sub

    <Fact>
    Public Sub OpenFileDialog_InvalidFilterRaisesOnError()
        F.FileDialog_Filter = "no separator"
        ' The process is kept so it can be killed, since no dialog may appear for it to answer.
        Dim answering = Answer("Open", Nothing) ' cancels the dialog, should one be shown
        Assert.Equal("", F.OpenFileDialog())
        ' An invalid filter raises exactly one onError and returns "".
        Assert.Single(Errors)
        answering.Kill()
        Assert.Equal("", F.FileDialog_Filter)
        Assert.Equal("", F.FileDialog_DefaultExt)
    End Sub

    <Fact>
    Public Sub SaveFileDialog_AppendsDefaultExtToPreselectedName()
        Answer("Save As")
        ' Returning the preselected "report" unchanged gets DefaultExt "csv" appended.
        Assert.Equal(Dir & "/report.csv", F.SaveFileDialog(Dir & "/report"))
        AssertClearedWithoutError()
    End Sub

    <Fact>
    Public Sub SaveFileDialog_KeepsChosenNameWithDot()
        Answer("Save As", Dir & "/data.txt")
        ' A typed name that already has an extension keeps it and does not gain ".csv".
        Assert.Equal(Dir & "/data.txt", F.SaveFileDialog(Dir & "/report"))
        AssertClearedWithoutError()
    End Sub

    <Fact>
    Public Sub SaveFileDialog_CancelReturnsEmpty()
        Answer("Save As", Nothing)
        Assert.Equal("", F.SaveFileDialog(Dir & "/report"))
        AssertClearedWithoutError()
    End Sub

    <Fact>
    Public Sub OpenFolderDialog_ReturnsPreselectedFolder()
        Answer("Browse For Folder")
        ' OpenFolderDialog is not checked for clearing Filter or DefaultExt, only for raising no
        ' errors.
        Assert.Equal(Dir, F.OpenFolderDialog(Dir))
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub OpenFolderDialog_CancelReturnsEmpty()
        Answer("Browse For Folder", Nothing)
        Assert.Equal("", F.OpenFolderDialog(Dir))
        Assert.Empty(Errors)
    End Sub
End Class

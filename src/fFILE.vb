' Wraps a single FileStream in a small open/closed state machine, alongside helpers for file and
' folder dialogs and whole-file operations. Create or Open sets State from fClosed to fOpen, but
' only when it was fClosed. Write and WriteString work on that stream only while State is fOpen,
' and Close releases it, resets State and raises onClose. Seek, rwLength, ReadString and ReadByte
' use the stream without checking State. Each public method catches its own exceptions and raises
' onError with the error text instead of throwing, so functions hand back False, 0 or an empty
' string.
Imports System
Imports System.IO

Public Class fFILE
    ''' <summary>
    ''' A filter applies to the next dialog only, because both file dialog methods clear it and
    ''' DefaultExt afterwards, on success and on error alike, so set them before every call.
    ''' </summary>
    Public FileDialog_Filter As String = ""
    Public FileDialog_DefaultExt As String = ""
    Private fStream As FileStream
    ''' <summary>
    ''' Only Create and Open set this to fOpen, and only Close sets it back to fClosed.
    ''' </summary>
    Public State As Integer = fState.fClosed
    ''' <summary>
    ''' Carries the exception text, because errors are reported here rather than thrown.
    ''' </summary>
    Public Event onError(ByVal Description As String)
    Public Event onClose()
    Public Function OpenFileDialog() As String
        Dim fname As String = ""

        Try
            Dim oFileDialog As New System.Windows.Forms.OpenFileDialog()
            If FileDialog_Filter <> "" Then
                oFileDialog.Filter = FileDialog_Filter
                oFileDialog.FilterIndex = 1
            End If
            oFileDialog.AddExtension = False

            ' fname stays empty when the user cancels, so callers get "" both for a cancel and for
            ' an error.
            If oFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                fname = oFileDialog.FileName
            End If
            FileDialog_Filter = ""
            FileDialog_DefaultExt = ""
        Catch
            FileDialog_Filter = ""
            FileDialog_DefaultExt = ""
            RaiseEvent onError(Err.Description)
        End Try

        Return fname
    End Function
    Public Function SaveFileDialog(ByVal Filename As String) As String
        Dim fname As String = ""

        Try
            Dim oFileDialog As New System.Windows.Forms.SaveFileDialog()
            ' Extension handling is done in code below, using FileDialog_DefaultExt, rather than
            ' by the dialog.
            oFileDialog.AddExtension = False
            oFileDialog.FileName = Filename

            If FileDialog_Filter <> "" Then
                oFileDialog.Filter = FileDialog_Filter
                oFileDialog.FilterIndex = 1
            End If


            If oFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' Any dot in the chosen file name, not its folder, keeps the name as chosen;
                ' otherwise the default extension is appended, so "C:\data\report" with "csv"
                ' becomes "C:\data\report.csv".
                If IO.Path.GetFileName(oFileDialog.FileName).IndexOf(".") >= 0 Then
                    fname = oFileDialog.FileName
                Else
                    fname = oFileDialog.FileName + "." + FileDialog_DefaultExt
                End If
            End If
            FileDialog_Filter = ""
            FileDialog_DefaultExt = ""
        Catch
            FileDialog_Filter = ""
            FileDialog_DefaultExt = ""
            RaiseEvent onError(Err.Description)
        End Try

        Return fname
    End Function

    Public Function OpenFolderDialog(ByVal Folder As String) As String
        Dim fname As String = ""

        Try
            Dim oFolderDialog As New System.Windows.Forms.FolderBrowserDialog()
            oFolderDialog.Description = "Select the directory that you want to use As the default."
            oFolderDialog.ShowNewFolderButton = True
            oFolderDialog.RootFolder = System.Environment.SpecialFolder.MyComputer
            ' Opens the browser at Folder; the result is "" on cancel or error.
            oFolderDialog.SelectedPath = Folder

            If oFolderDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                fname = oFolderDialog.SelectedPath
            End If

        Catch
            RaiseEvent onError(Err.Description)
        End Try

        Return fname

    End Function

    ''' <summary>
    ''' When an exception occurs the function ends without a Return, so the caller receives the
    ''' default False after onError.
    ''' </summary>
    Public Function Exists(ByVal FileName As String) As Boolean
        Try
            If IO.File.Exists(FileName) Then
                Return True
            Else
                Return False
            End If
        Catch
            RaiseEvent onError(Err.Description)
        End Try
    End Function
    Public Sub Renname(ByVal SrcFileName As String, ByVal DestFileName As String)
        Try
            Dim fInfo As New IO.FileInfo(SrcFileName)

            fInfo.MoveTo(DestFileName)
        Catch
            ' Unlike the other handlers, this one prefixes Err.Number to the description.
            RaiseEvent onError(Err.Number & " " & Err.Description)
        End Try
    End Sub
    Public Sub Delete(ByVal FileName As String)
        Try
            Dim fInfo As New IO.FileInfo(FileName)

            fInfo.Delete()
        Catch
            RaiseEvent onError(Err.Description)
        End Try
    End Sub
    ''' <summary>
    ''' On failure, such as a missing file, the function falls through to the default 0, which
    ''' cannot be told apart from an empty file.
    ''' </summary>
    Public Function Length(ByVal FileName As String) As Long
        Try
            Dim fInfo As New IO.FileInfo(FileName)

            Return fInfo.Length
        Catch
            RaiseEvent onError(Err.Description)
        End Try
    End Function

    ''' <summary>
    ''' FileMode.Create truncates an existing file or makes a new one, and FileShare.Read lets
    ''' others read it meanwhile. If a file is already open, the function returns False without
    ''' raising onError.
    ''' </summary>
    Public Function Create(ByVal FileName As String) As Boolean
        Create = False
        Try
            If State = fState.fClosed Then
                fStream = File.Open(FileName, FileMode.Create, FileAccess.Write, FileShare.Read)
                State = fState.fOpen
                Create = True
            End If
        Catch
            RaiseEvent onError(Err.Description)
        End Try
    End Function

    ''' <summary>
    ''' Writes Count bytes from the start of Data, then flushes so the bytes reach the file before
    ''' the function returns.
    ''' </summary>
    Public Function Write(ByVal Data() As Byte, ByVal Count As Integer) As Boolean
        Write = False
        Try
            If State = fState.fOpen Then
                fStream.Write(Data, 0, Count)
                fStream.Flush()
                Write = True
            End If
        Catch
            RaiseEvent onError(Err.Description)
        End Try
    End Function

    ''' <summary>
    ''' Encodes with Encoding.Default, the same encoding BytesToString uses, so text written here
    ''' decodes the same way through ReadString.
    ''' </summary>
    Public Function WriteString(ByVal Data As String) As Boolean
        WriteString = False
        Try
            If State = fState.fOpen Then
                Dim Buffer() As Byte = StringToBytes(Data)
                fStream.Write(Buffer, 0, Buffer.Length)
                fStream.Flush()
                WriteString = True
            End If
        Catch
            RaiseEvent onError(Err.Description)
        End Try
    End Function


    ''' <summary>
    ''' When already closed, this does nothing and raises no onClose.
    ''' </summary>
    Public Sub Close()
        Try
            If State <> fState.fClosed Then
                fStream.Close()
                State = fState.fClosed
                RaiseEvent onClose()
            End If
        Catch
            RaiseEvent onError(Err.Description)
        End Try
    End Sub

    Public Function rwLength() As Long
        Try
            rwLength = fStream.Length
        Catch
            RaiseEvent onError(Err.Description)
            rwLength = 0
        End Try
    End Function

    ''' <summary>
    ''' FileMode.Open requires the file to exist; this overload asks for read and write access.
    ''' </summary>
    Public Function Open(ByVal FileName As String) As Boolean

        Open = False
        Try
            If State = fState.fClosed Then
                fStream = File.Open(FileName, FileMode.Open, FileAccess.ReadWrite, FileShare.Read)
                State = fState.fOpen
                Open = True
            End If
        Catch
            RaiseEvent onError(Err.Description)
        End Try
    End Function
    ''' <summary>
    ''' Same as the overload above, except the caller picks the access, for example FileAccess.Read
    ''' for a file that cannot be written.
    ''' </summary>
    Public Function Open(ByVal FileName As String, ByVal fa As FileAccess) As Boolean

        Open = False
        Try
            If State = fState.fClosed Then
                fStream = File.Open(FileName, FileMode.Open, fa, FileShare.Read)
                State = fState.fOpen
                Open = True
            End If
        Catch
            RaiseEvent onError(Err.Description)
        End Try
    End Function

    ''' <summary>
    ''' Offset is always measured from the start of the file.
    ''' </summary>
    Public Function Seek(ByVal Offset As Long) As Boolean
        Try
            fStream.Seek(Offset, SeekOrigin.Begin)
            Return True
        Catch
            RaiseEvent onError(Err.Description)
            Return False
        End Try
    End Function

    Public Function ReadString(ByRef Buffer As String, ByVal Count As Integer) As Integer
        ' A VB array bound is the last index, so Count 10 allocates 11 bytes. Only up to Count are
        ' read, and only the ReadString bytes actually read are decoded, so a short read at the
        ' end of the file gives a shorter string.
        Dim Data(Count) As Byte

        Try
            ReadString = fStream.Read(Data, 0, Count)
            Buffer = BytesToString(Data, ReadString)
        Catch
            RaiseEvent onError(Err.Description)

            ReadString = 0
        End Try

    End Function

    ''' <summary>
    ''' Buffer must already hold at least Count bytes; the return is the number of bytes read, or 0
    ''' at end of file or on error.
    ''' </summary>
    Public Function ReadByte(ByRef Buffer() As Byte, ByVal Count As Integer) As Integer
        Try
            ReadByte = fStream.Read(Buffer, 0, Count)
        Catch
            RaiseEvent onError(Err.Description)

            ReadByte = 0
        End Try
    End Function

    Private Function StringToBytes(ByVal Data As String) As Byte()
        Return System.Text.Encoding.Default.GetBytes(Data)
    End Function

    Private Function BytesToString(ByVal Data() As Byte, ByVal Count As Integer) As String
        Return System.Text.Encoding.Default.GetString(Data, 0, Count)
    End Function
End Class

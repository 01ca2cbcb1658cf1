Imports System.IO
Imports SolvaRa

' What each test class shares: a real fFILE whose onError messages are collected, and a folder of its own.
' The folders stay: Mono's file dialog reopens the last folder it showed, and fails on one that is gone.
Public MustInherit Class Caller
    Protected ReadOnly Errors As New List(Of String)
    Protected ReadOnly F As New fFILE
    Protected ReadOnly Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName

    Protected Sub New()
        AddHandler F.onError, AddressOf Errors.Add
    End Sub
End Class

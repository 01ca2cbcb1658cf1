''' <summary>
''' Values held by fFILE.State; fFILE assigns only fClosed and fOpen.
''' </summary>
Public Enum fState
    fClosed = 0
    fOpen = 1
    fError = 9
End Enum

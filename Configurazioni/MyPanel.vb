''' <summary>
''' Container of controls laid out by row and column; the standard layout sizes it to fit them.
''' </summary>
Public Class MyPanel
    Inherits Panel
    Implements IMyObj

    Public Property PosizioneRiga As Integer Implements IMyObj.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyObj.PosizioneColonna
End Class

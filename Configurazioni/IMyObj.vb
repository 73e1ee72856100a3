''' <summary>
''' Place of a control in the layout grid of its form or MyPanel, read by
''' ConfigurazioniSoftware.ConfigurazioneStandardOggetti. 0 means not placed by it.
''' </summary>
Public Interface IMyObj
    Property PosizioneRiga As Integer
    Property PosizioneColonna As Integer
End Interface

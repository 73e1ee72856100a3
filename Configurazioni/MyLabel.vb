''' <summary>
''' Label whose text is the description IndiceDescrizione in the user's language; its width is the
''' standard width times Fattore.
''' </summary>
Public Class MyLabel
    Inherits Label
    Implements IMyObj

    Public Property PosizioneRiga As Integer Implements IMyObj.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyObj.PosizioneColonna
    Public Property IndiceDescrizione As Integer

    Public Sub New(Fattore As Double)
        Size = New Size(MyObjDefinition.WidthStd.Label * Fattore, MyObjDefinition.HeightStd.Oggetto)
        TextAlign = ContentAlignment.MiddleLeft
        AutoEllipsis = True
    End Sub
End Class

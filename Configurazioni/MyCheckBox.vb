''' <summary>
''' Check box laid out by row and column; it starts square, each side the standard control height.
''' </summary>
Public Class MyCheckBox
    Inherits CheckBox
    Implements IMyObj

    Public Property PosizioneRiga As Integer Implements IMyObj.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyObj.PosizioneColonna

    Public Sub New()
        Size = New Size(MyObjDefinition.HeightStd.Oggetto, MyObjDefinition.HeightStd.Oggetto)
    End Sub
End Class

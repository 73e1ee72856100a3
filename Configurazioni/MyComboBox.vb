''' <summary>
''' Combo box whose width is the standard width times Fattore; its style is set as Telerik's
''' RadDropDownStyle.
''' </summary>
Public Class MyComboBox
    Inherits ComboBox
    Implements IMyObj

    Public Property PosizioneRiga As Integer Implements IMyObj.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyObj.PosizioneColonna

    Public Sub New(Fattore As Double)
        Width = MyObjDefinition.WidthStd.ComboBox * Fattore
    End Sub

    Public Shadows Property DropDownStyle As RadDropDownStyle
        Get
            Return If(MyBase.DropDownStyle = ComboBoxStyle.DropDownList, RadDropDownStyle.DropDownList, RadDropDownStyle.DropDown)
        End Get
        Set(Value As RadDropDownStyle)
            MyBase.DropDownStyle = If(Value = RadDropDownStyle.DropDownList, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
        End Set
    End Property

    Public Sub Definisci_MaxLenght(Lunghezza As Integer)
        MaxLength = Lunghezza
    End Sub
End Class

''' <summary>
''' Text box for numbers: it takes digits only (and the decimal separator when decimals are
''' allowed), and a value left outside the limits, or empty, is brought back within them.
''' </summary>
Public Class MyNumericBox
    Inherits TextBox
    Implements IMyObj

    Private Massimo As Double = Double.MaxValue
    Private Minimo As Double = Double.MinValue
    Private Decimali As Integer

    Public Property PosizioneRiga As Integer Implements IMyObj.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyObj.PosizioneColonna

    Public Sub New()
        Width = MyObjDefinition.WidthStd.NumericBox
        TextAlign = HorizontalAlignment.Right
    End Sub

    Public Sub Definisci_Limiti(Massimo As Double, Minimo As Double, Decimali As Integer)
        Me.Massimo = Massimo
        Me.Minimo = Minimo
        Me.Decimali = Decimali
    End Sub

    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) AndAlso Not (Decimali > 0 AndAlso e.KeyChar = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator) Then
            e.Handled = True
        End If
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub OnValidating(e As ComponentModel.CancelEventArgs)
        Dim Valore As Double
        If Not Double.TryParse(Text, Valore) OrElse Valore < Minimo Then Valore = Minimo
        If Valore > Massimo Then Valore = Massimo
        Text = Math.Round(Valore, Decimali).ToString
        MyBase.OnValidating(e)
    End Sub
End Class

''' <summary>
''' A month of ConfigurazioniSoftware.GlobalMesi: its number and its name in the user's language.
''' </summary>
Public Class MeseClass
    Public Property ID As Integer
    Public Property Descrizione As String
End Class

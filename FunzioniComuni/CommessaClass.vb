''' <summary>A job (table commesse); Codice -99 stands for every job.</summary>
Public Class CommessaClass
    Public Property Codice As Integer
    Public Property Descrizione As String
End Class

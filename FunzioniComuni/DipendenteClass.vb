''' <summary>An employee (table dipendenti).</summary>
Public Class DipendenteClass
    Public Property Codice As Integer
    ''' <summary>Surname and name.</summary>
    Public Property NomeCompleto As String
End Class

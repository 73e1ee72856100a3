''' <summary>Reads the employees (table dipendenti).</summary>
Public Class Dipendenti
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>Every employee, sorted by Ordinamento (columns of dipendenti, such as "Cognome, Nome").</summary>
    Public Function Load(Ordinamento As String) As List(Of DipendenteClass)
        Return ConfigurazioniSoftware.EseguiQuery("SELECT codice, cognome || ' ' || nome AS nomecompleto FROM dipendenti ORDER BY " & If(Ordinamento = String.Empty, "codice", Ordinamento)).Rows.Cast(Of DataRow).Select(Function(Riga) New DipendenteClass With {.Codice = Riga("codice"), .NomeCompleto = Riga("nomecompleto")}).ToList
    End Function
End Class

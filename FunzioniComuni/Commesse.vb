''' <summary>Reads the jobs (table commesse).</summary>
Public Class Commesse
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>
    ''' Every job, sorted by Ordinamento (columns of commesse); with ConTutte, first an entry with
    ''' Codice -99 that stands for every job.
    ''' </summary>
    Public Function Load(Ordinamento As String, Attive As Boolean, Chiuse As Boolean, DataRiferimento As Date, ConTutte As Boolean) As List(Of CommessaClass)
        Dim Lista As List(Of CommessaClass) = ConfigurazioniSoftware.EseguiQuery("SELECT codice, descrizione FROM commesse ORDER BY " & If(Ordinamento = String.Empty, "codice", Ordinamento)).Rows.Cast(Of DataRow).Select(Function(Riga) New CommessaClass With {.Codice = Riga("codice"), .Descrizione = Riga("descrizione")}).ToList
        If ConTutte Then Lista.Insert(0, New CommessaClass With {.Codice = -99, .Descrizione = "*"})
        Return Lista
    End Function
End Class

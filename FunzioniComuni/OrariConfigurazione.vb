''' <summary>Reads the schedules (table orari).</summary>
Public Class OrariConfigurazione
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>
    ''' Every schedule, sorted by Ordinamento (columns of orari); with ConTutti, first an entry with
    ''' Codice -99 that stands for every schedule.
    ''' </summary>
    Public Function Load(Ordinamento As String, SoloAttivi As Boolean, ConTutti As Boolean, SoloOre As Boolean, SoloGiorni As Boolean) As List(Of OrarioConfigurazioneClass)
        Dim Lista As List(Of OrarioConfigurazioneClass) = ConfigurazioniSoftware.EseguiQuery("SELECT codice, descrizione, colore_sfondo, colore_testo, giorni FROM orari ORDER BY " & If(Ordinamento = String.Empty, "codice", Ordinamento)).Rows.Cast(Of DataRow).Select(Function(Riga) New OrarioConfigurazioneClass With {.Codice = Riga("codice"), .Descrizione = Riga("descrizione"), .ColoreSfondo = Riga("colore_sfondo").ToString, .ColoreTesto = Riga("colore_testo").ToString, .HasGiorniDefinition = Riga("giorni")}).ToList
        If ConTutti Then Lista.Insert(0, New OrarioConfigurazioneClass With {.Codice = -99, .Descrizione = "*"})
        Return Lista
    End Function
End Class

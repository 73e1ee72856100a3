''' <summary>Reads the time records (table ore) and sums them.</summary>
Public Class Ore
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>
    ''' The time records dated from DataDal to DataAl, both included, in date order; CodiceOrario 0
    ''' or -99 means every schedule.
    ''' </summary>
    Public Function Load(DataDal As Date, DataAl As Date, Ordinato As Boolean, Riservato As Integer, CodiceOrario As Integer) As List(Of OraClass)
        Return ConfigurazioniSoftware.EseguiQuery("SELECT data, dipendente, commessa, orario, ore, minuti, giorni, costo, ricavo FROM ore WHERE data BETWEEN @p0 AND @p1 AND (@p2 IN (0, -99) OR orario = @p2) ORDER BY data, id", DataDal.Date, DataAl.Date, CodiceOrario).Rows.Cast(Of DataRow).Select(Function(Riga) New OraClass With {
            .Data = Riga("data"), .Dipendente = Riga("dipendente"), .Commessa = Riga("commessa"), .CodiceOrario = Riga("orario"),
            .Ore = Riga("ore"), .Minuti = Riga("minuti"), .Giorni = Riga("giorni"), .Costo = Riga("costo"), .Ricavo = Riga("ricavo")}).ToList
    End Function

    ''' <summary>
    ''' The sums per schedule of the records in ListaOre that match: Dipendente 0 means every
    ''' employee, Commessa -1 every job, Date.MinValue no bound and CodiceOrario 0 every schedule.
    ''' Costo and Ricavo are summed only with ConCosti. The key is the schedule code as text, or
    ''' "schedule_employee_job" where one employee and one job are both given. No match gives an
    ''' empty dictionary.
    ''' </summary>
    Public Function GetTotaliForDipendenteCommessa(ListaOre As List(Of OraClass), Dipendente As Integer, Commessa As Integer, DataDal As Date, DataAl As Date, CodiceOrario As Integer, ConCosti As Boolean) As Dictionary(Of String, OrariTotaliClass)
        Dim Totali As New Dictionary(Of String, OrariTotaliClass)
        For Each Ora As OraClass In ListaOre
            If Dipendente <> 0 AndAlso Ora.Dipendente <> Dipendente Then Continue For
            If Commessa <> -1 AndAlso Ora.Commessa <> Commessa Then Continue For
            If DataDal <> Date.MinValue AndAlso Ora.Data < DataDal Then Continue For
            If DataAl <> Date.MinValue AndAlso Ora.Data > DataAl Then Continue For
            If CodiceOrario <> 0 AndAlso Ora.CodiceOrario <> CodiceOrario Then Continue For
            Dim Chiave As String = Ora.CodiceOrario.ToString
            If Dipendente <> 0 AndAlso Commessa <> -1 Then Chiave &= "_" & Dipendente & "_" & Commessa
            If Not Totali.ContainsKey(Chiave) Then Totali.Add(Chiave, New OrariTotaliClass)
            With Totali(Chiave)
                .Giorni += Ora.Giorni
                .Ore += Ora.Ore
                .Minuti += Ora.Minuti
                If ConCosti Then
                    .Costo += Ora.Costo
                    .Ricavo += Ora.Ricavo
                End If
            End With
        Next
        Return Totali
    End Function
End Class

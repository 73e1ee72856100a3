''' <summary>
''' The rules of FunzioniComuni that the reports rest on: the totals per schedule of
''' Ore.GetTotaliForDipendenteCommessa, the date range of Ore.Load and the -99 entries.
''' </summary>
Public Class FunzioniComuniTest
    ''' <summary>
    ''' xUnit makes a new instance of the class for each test, so each test gets its own Ore.
    ''' </summary>
    Private ReadOnly Gestione As New Ore With {.ConfigurazioniSoftware = Configurazione()}

    ''' <summary>
    ''' There are four records in February 2030. Employee 1 has 1:50 on job 10 and 2:20 on job 20,
    ''' both under schedule 1. Employee 2 has one day on job 10 under schedule 2. Employee 1 also
    ''' has 3 hours under schedule 2 on job 0.
    ''' </summary>
    Private Shared Function Registrazioni() As List(Of OraClass)
        Return New List(Of OraClass) From {
            New OraClass With {.Data = #2/1/2030#, .Dipendente = 1, .Commessa = 10, .CodiceOrario = 1, .Ore = 1, .Minuti = 50, .Costo = 10, .Ricavo = 20},
            New OraClass With {.Data = #2/2/2030#, .Dipendente = 1, .Commessa = 20, .CodiceOrario = 1, .Ore = 2, .Minuti = 20, .Costo = 5, .Ricavo = 7},
            New OraClass With {.Data = #2/5/2030#, .Dipendente = 2, .Commessa = 10, .CodiceOrario = 2, .Giorni = 1, .Costo = 100},
            New OraClass With {.Data = #2/6/2030#, .Dipendente = 1, .Commessa = 0, .CodiceOrario = 2, .Ore = 3}}
    End Function

    <Fact>
    Public Sub GetTotali_KeysBySchedule_OrByScheduleEmployeeAndJob()
        ' After the list come the employee (0 for any), the job (-1 for any), the two dates
        ' (MinValue for no limit), the schedule (0 for any) and the flag that sums costs.
        Dim PerDipendente = Gestione.GetTotaliForDipendenteCommessa(Registrazioni, 1, -1, Date.MinValue, Date.MinValue, 0, False)
        ' For employee 1 under schedule 1, 1:50 plus 2:20 gives Ore 3 and Minuti 70.
        Assert.Equal({"1", "2"}, PerDipendente.Keys.OrderBy(Function(k) k))
        ' Minutes are summed, not carried into hours.
        Assert.Equal(3, PerDipendente("1").Ore)
        Assert.Equal(70, PerDipendente("1").Minuti)
        Dim PerCommessa = Gestione.GetTotaliForDipendenteCommessa(Registrazioni, 0, 10, Date.MinValue, Date.MinValue, 0, False)
        Assert.Equal({"1", "2"}, PerCommessa.Keys.OrderBy(Function(k) k))
        Assert.Equal(1.0, PerCommessa("2").Giorni)
        ' With both an employee and a job set, only employee 1's record on job 10 matches. It is
        ' keyed by schedule, employee and job.
        Dim PerCoppia = Gestione.GetTotaliForDipendenteCommessa(Registrazioni, 1, 10, Date.MinValue, Date.MinValue, 0, False)
        Assert.Equal({"1_1_10"}, PerCoppia.Keys)
        Assert.Equal(50, PerCoppia("1_1_10").Minuti)
    End Sub

    <Fact>
    Public Sub GetTotali_FiltersByDatesAndSchedule_AndGivesNothingWithoutAMatch()
        ' Only the record of 2 February falls between 2 and 5 February for employee 1. The record
        ' of 6 February is past the end.
        Dim DaDue = Gestione.GetTotaliForDipendenteCommessa(Registrazioni, 1, -1, #2/2/2030#, #2/5/2030#, 0, False)
        Assert.Equal({"1"}, DaDue.Keys)
        Assert.Equal(2, DaDue("1").Ore)
        Dim SoloOrario2 = Gestione.GetTotaliForDipendenteCommessa(Registrazioni, 0, -1, Date.MinValue, Date.MinValue, 2, False)
        Assert.Equal({"2"}, SoloOrario2.Keys)
        Assert.Equal(3, SoloOrario2("2").Ore)
        ' Employee 2 has no record on job 20, so the result is an empty dictionary, not Nothing.
        Assert.Empty(Gestione.GetTotaliForDipendenteCommessa(Registrazioni, 2, 20, Date.MinValue, Date.MinValue, 0, False))
    End Sub

    <Fact>
    Public Sub GetTotali_SumsCostsOnlyWhenAsked()
        ' Without the flag, Costo stays 0 even though the records carry costs.
        Assert.Equal(0.0, Gestione.GetTotaliForDipendenteCommessa(Registrazioni, 1, -1, Date.MinValue, Date.MinValue, 0, False)("1").Costo)
        Dim ConCosti = Gestione.GetTotaliForDipendenteCommessa(Registrazioni, 1, -1, Date.MinValue, Date.MinValue, 0, True)
        ' The costs are 10 plus 5 and the revenues are 20 plus 7. The record of 3 hours under
        ' schedule 2 has neither.
        Assert.Equal(15.0, ConCosti("1").Costo)
        Assert.Equal(27.0, ConCosti("1").Ricavo)
    End Sub

    <Fact>
    Public Sub Load_TakesBothEndDays_AndFiltersBySchedule()
        ' Both the first and the last day of the month come back, so the range includes both ends.
        Dim Febbraio = Gestione.Load(#2/1/2030#, #2/28/2030#, True, 0, 0)
        Assert.Equal({1, 28}, {Febbraio.First.Giorno, Febbraio.Last.Giorno})
        Assert.Equal(5, Febbraio.Count)
        ' -99 as the schedule gives the same five records as 0, so it also selects every schedule.
        Assert.Equal(5, Gestione.Load(#2/1/2030#, #2/28/2030#, True, 0, -99).Count)
        Assert.Equal({3}, Gestione.Load(#2/1/2030#, #2/28/2030#, True, 0, 3).Select(Function(o) o.CodiceOrario))
    End Sub

    <Fact>
    Public Sub Load_PutsTheEveryEntryFirstOnlyWhenAsked()
        Dim Configurazioni As ConfigurazioniSoftware = Configurazione()
        Dim Lavori As New Commesse With {.ConfigurazioniSoftware = Configurazioni}
        ' The last argument alone decides whether the -99 entry comes before the real codes.
        Assert.Equal({-99, 10, 20}, Lavori.Load("", True, False, Date.MinValue, True).Select(Function(c) c.Codice))
        Assert.Equal({10, 20}, Lavori.Load("", True, False, Date.MinValue, False).Select(Function(c) c.Codice))
        Dim Orari As New OrariConfigurazione With {.ConfigurazioniSoftware = Configurazioni}
        Assert.Equal({-99, 1, 2, 3, 4}, Orari.Load("", False, True, False, False).Select(Function(o) o.Codice))
        Assert.Equal({1, 2, 3, 4}, Orari.Load("", False, False, False, False).Select(Function(o) o.Codice))
    End Sub
End Class

''' <summary>
''' Jobs 6 and 7: TotaliGiornalieri by job and by schedule, for February 2030.
''' </summary>
Public Class TotaliGiornalieriTest
    <Fact>
    Public Sub Commesse_ShowsDailyTotalsOfAJobAndTheGrandTotal()
        Using Modulo As Form = TotaliGiornalieri("COMMESSE", 10, False)
            Dim Vista As DataGridView = Griglia(Modulo)
            ' Bianchi worked no hour on job 10 and is left out; the grand-total row comes last.
            Assert.Equal({"Rossi Mario", "Totale"}, Colonna(Vista, "DipendenteDescrizione"))
            Assert.Equal({"7.75", "7.75"}, Colonna(Vista, "G-1--1"))
            Assert.Equal({"1.5", "1.5"}, Colonna(Vista, "G-28--1"))
            Assert.Equal({"9.25", "9.25"}, Colonna(Vista, "Totali"))
            ' A day without records is hidden, and so is the employee code.
            Assert.False(Vista.Columns.Contains("G-2--1"))
            Assert.False(Vista.Columns.Contains("DipendenteCodice"))
            ' A year that is not a number shows nothing and gives the cursor back.
            Trova(Of MyComboBox)(Modulo)(1).Text = "abc"
            Clicca(Modulo, "Visualizza")
            Assert.False(Trova(Of MyDataGrid)(Modulo).Any(Function(g) g.Visible))
            Assert.Equal(Cursors.Default, Modulo.Cursor)
        End Using
    End Sub

    <Fact>
    Public Sub Commesse_SplitsEveryJobBySchedule()
        Using Modulo As Form = TotaliGiornalieri("COMMESSE", -99, True)
            Dim Vista As DataGridView = Griglia(Modulo)
            Assert.Equal({"Bianchi Anna", "Rossi Mario", "Totale"}, Colonna(Vista, "DipendenteDescrizione"))
            ' The Ferie day of no job counts as 1 under -99, every job.
            Assert.Equal({"1", "", "1"}, Colonna(Vista, "G-4-3"))
            Assert.Equal({"", "1.5", "1.5"}, Colonna(Vista, "G-28-2"))
            Assert.Equal("28" & vbCrLf & "Str.", Vista.Columns("G-28-2").HeaderText)
            Assert.False(Vista.Columns.Contains("G-28-1"))
        End Using
    End Sub

    <Fact>
    Public Sub Orari_ShowsDailyTotalsOfAScheduleSplitByJob()
        Using Modulo As Form = TotaliGiornalieri("ORARI", 1, True)
            Dim Vista As DataGridView = Griglia(Modulo)
            Assert.Equal({"Bianchi Anna", "Rossi Mario", "Totale"}, Colonna(Vista, "DipendenteDescrizione"))
            Assert.Equal({"", "7.75", "7.75"}, Colonna(Vista, "G-1-10"))
            ' Only Ordinario records with a job count: Straordinario on the 28th and the Ferie day are left out.
            Assert.Equal({6.67, 8.58, 15.25}, Colonna(Vista, "Totali").Select(Function(v) Math.Round(Double.Parse(v, CultureInfo.InvariantCulture), 2)))
            Assert.False(Vista.Columns.Contains("G-28-10"))
        End Using
    End Sub

    <Fact>
    Public Sub Orari_SplitsEveryScheduleByJob_LeavingOutTheRecordOfNoJob()
        Using Modulo As Form = TotaliGiornalieri("ORARI", -99, True)
            Dim Vista As DataGridView = Griglia(Modulo)
            Assert.Equal({"Bianchi Anna", "Rossi Mario", "Totale"}, Colonna(Vista, "DipendenteDescrizione"))
            ' Every schedule counts, Straordinario on the 28th too; the Ferie day of no job has no job column.
            Assert.Equal({"", "1.5", "1.5"}, Colonna(Vista, "G-28-10"))
            Assert.Equal({6.67, 10.08, 16.75}, Colonna(Vista, "Totali").Select(Function(v) Math.Round(Double.Parse(v, CultureInfo.InvariantCulture), 2)))
            Assert.False(Vista.Columns.Contains("G-4-0"))
        End Using
    End Sub
End Class

''' <summary>
''' Jobs 1 to 5 and 8: TotaliDipendente in each mode, for February 2030, and its export to Excel.
''' </summary>
Public Class TotaliDipendenteTest
    <Fact>
    Public Sub Dipendente_ShowsHoursMinutesAndDaysPerEmployee()
        ' The helper asks for months 2 to 2 of 2030, so only February records count.
        Using Modulo As Form = TotaliDipendente("Dipendente")
            Dim Vista As DataGridView = Griglia(Modulo)
            Assert.Equal({"Bianchi Anna", "Rossi Mario"}, Colonna(Vista, "DipendenteCommessa_Descrizione"))
            ' Rossi: 7:45 and 0:50 of Ordinario carry into 8 h 35 min; 31 January and 1 March are outside.
            Assert.Equal({"6", "8"}, Colonna(Vista, "Ore_0"))
            Assert.Equal({"40", "35"}, Colonna(Vista, "Minuti_0"))
            ' An employee with no record under a schedule gets an empty cell, not 0.
            Assert.Equal({"", "1"}, Colonna(Vista, "Ore_1"))
            Assert.Equal({"", "30"}, Colonna(Vista, "Minuti_1"))
            Assert.Equal({"1", ""}, Colonna(Vista, "Giorni_2"))
            ' The totals add hours and minutes across schedules and carry the minutes. For Rossi,
            ' 8 h 35 min plus 1 h 30 min gives 10 h 5 min.
            Assert.Equal({"6", "10"}, Colonna(Vista, "@Totale1"))
            Assert.Equal({"40", "5"}, Colonna(Vista, "@Totale2"))
            Assert.Equal({"1", ""}, Colonna(Vista, "@Totale3"))
            ' Notturno has no records: its split is hidden; the code column is never shown.
            Assert.False(Vista.Columns.Contains("Ore_3"))
            Assert.False(Vista.Columns.Contains("DipendenteCommessa_Codice"))
            ' The header puts the schedule name above the measure, joined by a line feed.
            Assert.Equal("Ordinario" & vbLf & "Ore", Vista.Columns("Ore_0").HeaderText)
        End Using
    End Sub

    <Fact>
    Public Sub Dipendente_ColoursOnlyPositiveScheduleCellsWithTheScheduleColours()
        Using Modulo As Form = TotaliDipendente("Dipendente")
            Dim Vista As DataGridView = Griglia(Modulo)
            Dim Colori As New Dictionary(Of String, Color)
            ' The handler records the back colour of each cell as it is formatted, keyed by column
            ' name and row index.
            AddHandler Vista.CellFormatting, Sub(sender, e) Colori($"{Vista.Columns(e.ColumnIndex).Name}/{e.RowIndex}") = e.CellStyle.BackColor
            Vista.ClearSelection()
            ' Refresh makes the form repaint, so every visible cell goes through CellFormatting.
            Modulo.Refresh()
            Application.DoEvents()
            ' Row 1 is Rossi. A positive schedule cell takes its schedule's colour, while
            ' Bianchi's empty cell and the total column do not.
            Assert.Equal(Color.FromArgb(-3342388).ToArgb, Colori("Ore_0/1").ToArgb)
            Assert.Equal(Color.FromArgb(-13312).ToArgb, Colori("Minuti_1/1").ToArgb)
            Assert.NotEqual(Color.FromArgb(-13312).ToArgb, Colori("Minuti_1/0").ToArgb)
            Assert.NotEqual(Color.FromArgb(-3342388).ToArgb, Colori("@Totale1/1").ToArgb)
        End Using
    End Sub

    <Fact>
    Public Sub Commessa_ShowsTotalsPerJobWithoutRecordsOfNoJob()
        Using Modulo As Form = TotaliDipendente("Commessa")
            Dim Vista As DataGridView = Griglia(Modulo)
            Assert.Equal({"Cantiere", "Ufficio"}, Colonna(Vista, "DipendenteCommessa_Descrizione"))
            ' Ufficio: 0:50 and 6:40 of two employees give 7 h 30 min.
            Assert.Equal({"7", "7"}, Colonna(Vista, "Ore_0"))
            Assert.Equal({"45", "30"}, Colonna(Vista, "Minuti_0"))
            Assert.Equal({"9", "7"}, Colonna(Vista, "@Totale1"))
            Assert.Equal({"15", "30"}, Colonna(Vista, "@Totale2"))
            ' The Ferie record has no job, so the Ferie split is hidden.
            Assert.False(Vista.Columns.Contains("Giorni_2"))
        End Using
    End Sub

    <Fact>
    Public Sub DipendenteCommessa_ShowsOneRowPerJobAndEmployee()
        Using Modulo As Form = TotaliDipendente("DipendenteCommessa")
            Dim Vista As DataGridView = Griglia(Modulo)
            Assert.Equal({"Cantiere", "Ufficio", "Ufficio"}, Colonna(Vista, "DipendenteCommessa_Descrizione"))
            Assert.Equal({"Rossi Mario", "Bianchi Anna", "Rossi Mario"}, Colonna(Vista, "DipendenteCommessa_Descrizione2"))
            ' Rossi's 0 h 50 min on Ufficio shows 0, not an empty cell. Added to Bianchi's 6:40,
            ' it gives Ufficio's 7:30 in the Commessa mode.
            Assert.Equal({"7", "6", "0"}, Colonna(Vista, "Ore_0"))
            Assert.Equal({"45", "40", "50"}, Colonna(Vista, "Minuti_0"))
            Assert.Equal({"1", "", ""}, Colonna(Vista, "Ore_1"))
            Assert.Equal({"9", "6", "0"}, Colonna(Vista, "@Totale1"))
            Assert.Equal({"15", "40", "50"}, Colonna(Vista, "@Totale2"))
            ' The header is compared after Trim, so spaces around it do not matter.
            Assert.Equal("Commessa", Vista.Columns("DipendenteCommessa_Descrizione").HeaderText.Trim)
        End Using
    End Sub

    <Fact>
    Public Sub CostiRicaviDipendente_ShowsCostAndRevenuePerEmployee()
        Using Modulo As Form = TotaliDipendente("CostiRicaviDipendente")
            Dim Vista As DataGridView = Griglia(Modulo)
            Assert.Equal({"Bianchi Anna", "Rossi Mario"}, Colonna(Vista, "DipendenteCommessa_Descrizione"))
            Assert.Equal({"120", "175"}, Colonna(Vista, "Costo_0"))
            Assert.Equal({"200", "260"}, Colonna(Vista, "Ricavo_0"))
            ' Bianchi's Ferie costs 100 and earns nothing: the revenue cell stays empty.
            Assert.Equal({"100", ""}, Colonna(Vista, "Costo_2"))
            Assert.Equal({"", ""}, Colonna(Vista, "Ricavo_2"))
            ' Bianchi's cost is 120 plus the Ferie 100, which gives 220. The revenue is only the
            ' 200 of the first schedule.
            Assert.Equal({"220", "220"}, Colonna(Vista, "@Totale1"))
            Assert.Equal({"200", "320"}, Colonna(Vista, "@Totale2"))
            Assert.False(Vista.Columns.Contains("Ore_0"))
        End Using
    End Sub

    <Fact>
    Public Sub CostiRicaviCommessa_ShowsCostAndRevenuePerJob()
        Using Modulo As Form = TotaliDipendente("CostiRicaviCommessa")
            Dim Vista As DataGridView = Griglia(Modulo)
            Assert.Equal({"Cantiere", "Ufficio"}, Colonna(Vista, "DipendenteCommessa_Descrizione"))
            ' The job costs add up to 340, which is 100 less than the employees' 440: the Ferie
            ' cost of the record with no job is left out. The revenues still match, since 290 plus
            ' 230 equals 200 plus 320.
            Assert.Equal({"200", "140"}, Colonna(Vista, "@Totale1"))
            Assert.Equal({"290", "230"}, Colonna(Vista, "@Totale2"))
            Assert.Equal({"45", ""}, Colonna(Vista, "Costo_1"))
        End Using
    End Sub

    <Fact>
    Public Sub Dipendente_TakesTheWholeEndMonth()
        ' Ending at month 3 takes in March as well, which adds Verdi Luca, who has no February
        ' record.
        Using Modulo As Form = TotaliDipendente("Dipendente", MeseAl:=3)
            Assert.Equal({"Bianchi Anna", "Rossi Mario", "Verdi Luca"}, Colonna(Griglia(Modulo), "DipendenteCommessa_Descrizione"))
        End Using
    End Sub

    <Fact>
    Public Sub Excel_WritesTheGridAsShown()
        Dim File As String = IO.Path.Combine(IO.Path.GetTempPath(), $"export-{Guid.NewGuid}.xlsx")
        Using Modulo As Form = TotaliDipendente("Dipendente")
            ' The answer has to be set up before the button is pressed, because the save dialog is
            ' modal. The timer then fills in the file name from within the dialog's own message
            ' loop.
            RispondiAlSalvataggio(File)
            Dim Barra As MyToolBar = Trova(Of MyToolBar)(Modulo).Single
            Premi(Barra, "EXCEL")
            ' Exporting leaves the form open.
            Assert.True(Modulo.Visible)
        End Using
        ' The workbook is read only after the form is disposed, from the file written by the
        ' export.
        Using Cartella As New ClosedXML.Excel.XLWorkbook(File)
            Dim Foglio = Cartella.Worksheet(1)
            Assert.Equal("Dipendente", Foglio.Cell(1, 1).GetString)
            ' The line feed of the grid header becomes a space in the sheet. Row 1 holds the
            ' headers, and the rows of the grid follow in the order shown.
            Assert.Equal("Ordinario Ore", Foglio.Cell(1, 2).GetString)
            Assert.Equal("Bianchi Anna", Foglio.Cell(2, 1).GetString)
            Assert.Equal(8.0, Foglio.Cell(3, 2).GetDouble)
            Assert.Equal(35.0, Foglio.Cell(3, 3).GetDouble)
            ' Bianchi's empty Ore_1 cell stays empty in the sheet instead of becoming 0.
            Assert.True(Foglio.Cell(2, 4).IsEmpty)
            ' The last three columns hold the totals, so the one two places before the last is
            ' @Totale1, which is 10 for Rossi.
            Assert.Equal(10.0, Foglio.Cell(3, Foglio.LastColumnUsed.ColumnNumber - 2).GetDouble)
        End Using
        ' The exported file is deleted at the end.
        IO.File.Delete(File)
    End Sub
End Class

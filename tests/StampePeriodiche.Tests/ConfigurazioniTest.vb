''' <summary>
''' The rules of Configurazioni that the forms rest on: texts per language, the limits of
''' MyNumericBox, and the standard pass that places controls and shows grid columns in their split.
''' </summary>
Public Class ConfigurazioniTest
    <Fact>
    Public Sub DescrizioniInLingua_GivesTheTextOfTheUserLanguage()
        ' Each call builds a ConfigurazioniSoftware for its language, so one index, 737, gives the
        ' Italian and the English text of the same label. An index with no text gives String.Empty
        ' rather than failing.
        Assert.Equal("Visualizza", Configurazione("ITALIANO").DescrizioniInLingua(737))
        Assert.Equal("Show", Configurazione("ENGLISH").DescrizioniInLingua(737))
        Assert.Equal(String.Empty, Configurazione("ENGLISH").DescrizioniInLingua(99999))
    End Sub

    <Fact>
    Public Sub MyNumericBox_TakesDigitsOnly_AndBringsAValueBackWithinItsLimits()
        Using Modulo As New Form, Anno As New MyNumericBox, Altro As New TextBox
            ' The upper limit comes first and the lower second, as the cases below show: the box
            ' keeps years from 2000 to 9999.
            Anno.Definisci_Limiti(9999, 2000, 0)
            Modulo.Controls.AddRange({Anno, Altro})
            Modulo.Show()
            ' Each pair is the text put in and the text expected once the box has lost the focus.
            ' 1999 and an empty box both rise to 2000, 12000 falls to 9999, and 2031 stays as it
            ' is.
            For Each Prova In {({"1999", "2000"}), ({"", "2000"}), ({"12000", "9999"}), ({"2031", "2031"})}
                Anno.Focus()
                Anno.Text = Prova(0)
                ' The value is brought within its limits only after the focus leaves the box,
                ' which is why the form holds a second control.
                Altro.Focus()
                Application.DoEvents()
                Assert.Equal(Prova(1), Anno.Text)
            Next
            Anno.Text = String.Empty
            ' Real keystrokes pass through the key handling that a Text assignment skips. The
            ' letters a and x are dropped, so only three digits arrive and the wait ends at length
            ' 3.
            Digita(Anno, "type 2a0x3", Function() Anno.Text.Length = 3)
            Assert.Equal("203", Anno.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ConfigurazioneStandardOggetti_PlacesRowsAndColumns_AndShowsEachColumnInItsSplit()
        Dim Configurazioni As ConfigurazioniSoftware = Configurazione()
        Using Modulo As New MyForm
            Dim Pannello As New MyPanel With {.PosizioneRiga = 1}
            Dim Etichetta As New MyLabel(1) With {.PosizioneRiga = 1, .PosizioneColonna = 1, .IndiceDescrizione = 82}
            ' The constructor argument is a multiple of the standard combo width, as the width
            ' check below expects.
            Dim Scelta As New MyComboBox(2) With {.PosizioneRiga = 1, .PosizioneColonna = 2}
            Dim Sotto As New MyLabel(1) With {.PosizioneRiga = 2, .PosizioneColonna = 1}
            Pannello.Controls.AddRange({Etichetta, Scelta, Sotto})
            ' InsertHorizontalSplit(1) gives the grid a second split. Ore is given Split 1, and
            ' Nome keeps split 0.
            Dim Griglia As New MyDataGrid With {.PosizioneRiga = 2, .PosizioneColonna = 1, .MaxRow = 5}
            Griglia.InsertHorizontalSplit(1)
            Dim Nome As New MyDataGridTextColumn With {.DataField = "Nome", .Width = 80}
            Dim Ore As New MyDataGridNumericColumn With {.DataField = "Ore", .Width = 40, .Split = 1, .IndiceDescrizione = 701}
            Dim Nascosta As New MyDataGridNumericColumn With {.DataField = "Codice", .Visibile = False}
            Griglia.Columns.Add(Nome)
            Griglia.Columns.Add(Ore)
            Griglia.Columns.Add(Nascosta)
            Modulo.Controls.AddRange({Pannello, Griglia})
            ' One call both places the controls by PosizioneRiga and PosizioneColonna and fills
            ' texts from IndiceDescrizione.
            Configurazioni.ConfigurazioneStandardOggetti(Modulo, Nothing)

            Assert.Equal("Mese", Etichetta.Text)
            ' Controls in the same row share a top edge, and the next column starts at or after
            ' the right edge of the label.
            Assert.Equal(Etichetta.Top, Scelta.Top)
            Assert.True(Scelta.Left >= Etichetta.Right)
            Assert.Equal(MyObjDefinition.WidthStd.ComboBox * 2, Scelta.Width)
            Assert.True(Sotto.Top >= Etichetta.Bottom)
            Assert.True(Pannello.Width >= Scelta.Right AndAlso Pannello.Height >= Sotto.Bottom)
            Assert.True(Griglia.Top >= Pannello.Bottom)
            Assert.Equal("Ore", Ore.Caption)
            ' A column is visible only in its own split, and a column with Visibile False is
            ' visible in none.
            Assert.Equal({True, False}, Griglia.Splits.Select(Function(s) s.DisplayColumns(Nome).Visible))
            Assert.Equal({False, True}, Griglia.Splits.Select(Function(s) s.DisplayColumns(Ore).Visible))
            Assert.Equal({False, False}, Griglia.Splits.Select(Function(s) s.DisplayColumns(Nascosta).Visible))
            Assert.Equal(40, Griglia.Splits(1).DisplayColumns(Ore).Width)
            ' 120 is the sum of the widths of the two visible columns, 80 and 40.
            Assert.True(Griglia.Width >= 120)
        End Using
    End Sub

    <Fact>
    Public Sub ConfigurazioneStandardOggetti_KeepsAGridWiderThanTheScreenWithin93PercentOfIt()
        Using Modulo As New MyForm
            Dim Griglia As New MyDataGrid With {.PosizioneRiga = 1, .PosizioneColonna = 1}
            Griglia.Columns.Add(New MyDataGridTextColumn With {.DataField = "Nome", .Width = Screen.PrimaryScreen.Bounds.Width})
            Modulo.Controls.Add(Griglia)
            Configurazione().ConfigurazioneStandardOggetti(Modulo, Nothing)
            ' The width is capped at 93% of the primary screen, so it can be at most 1785.6 pixels
            ' on a screen 1920 pixels wide.
            Assert.True(Griglia.Width <= Screen.PrimaryScreen.Bounds.Width * 0.93)
        End Using
    End Sub
End Class

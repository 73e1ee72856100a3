Imports System.Globalization
Imports Configurazioni
Imports FunzioniComuni

''' <summary>
''' Form that builds a grid of period totals and fills it on demand. TipoVisualizzazione must be set
''' before the form loads, because Load and DefinizioneGrid read it once to choose the title, the
''' columns and the splits. AggiornaGrid reads it again on every refresh to choose how rows are
''' filled.
''' </summary>
Public Class TotaliDipendente
    Inherits MyForm
    ''' <summary>
    ''' Shared configuration object that supplies texts, formats, screen factors, help and lookup
    ''' lists. It must be assigned before Load, since nearly every setup step dereferences it.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property

    'Oggetto per contenere i filtri impostabili nella parte superiore della form
    Private ReadOnly panelLimiti As New MyPanel
    ''' <summary>
    ''' Filter controls for the start and end of the month range. They are placed by row and column
    ''' position inside panelLimiti, and AggiornaGrid reads them when the user asks for totals.
    ''' </summary>
    Private ReadOnly panelLimiti_lblMeseDal As New MyLabel(1)
    Private ReadOnly panelLimiti_lblMeseAl As New MyLabel(1)
    Private ReadOnly panelLimiti_cmbMeseDal As New MyComboBox(1)
    Private ReadOnly panelLimiti_cmbMeseAl As New MyComboBox(1)
    Private ReadOnly panelLimiti_lblAnnoDal As New MyLabel(1)
    Private ReadOnly panelLimiti_lblAnnoAl As New MyLabel(1)
    Private ReadOnly panelLimiti_txtAnnoDal As New MyNumericBox
    Private ReadOnly panelLimiti_txtAnnoAl As New MyNumericBox

    'Oggetti per la visualizzazione dei totali
    Private ReadOnly gridTotali As New MyDataGrid
    ''' <summary>
    ''' Hidden code column of the first entity: the employee code in Dipendente and
    ''' CostiRicaviDipendente modes, the job code in the other modes.
    ''' </summary>
    Private ReadOnly gridTotali_colDipendenti_Codice As New MyDataGridNumericColumn
    ''' <summary>
    ''' Second-entity columns (code and name). They are added to the grid only in DipendenteCommessa
    ''' mode, where each row is a job and employee pair.
    ''' </summary>
    Private ReadOnly gridTotali_colDipendenti_Codice2 As New MyDataGridNumericColumn
    Private ReadOnly gridTotali_colDipendenti_Descrizione As New MyDataGridTextColumn
    Private ReadOnly gridTotali_colDipendenti_Descrizione2 As New MyDataGridTextColumn
    ''' <summary>
    ''' Fixed columns in the last split. In the hours modes they hold total hours, leftover minutes
    ''' and total days. In the cost modes the first two hold total cost and total revenue.
    ''' </summary>
    Private ReadOnly gridTotali_colTotale1 As New MyDataGridNumericColumn
    Private ReadOnly gridTotali_colTotale2 As New MyDataGridNumericColumn
    Private ReadOnly gridTotali_colTotale3 As New MyDataGridNumericColumn
    ''' <summary>
    ''' Table behind the grid. It has fixed descriptive and total columns, plus five columns per
    ''' schedule named with the suffix _0, _1, and so on. Rows are cleared and rebuilt on every
    ''' refresh.
    ''' </summary>
    Private ReadOnly dtTotali As New DataTable
    ''' <summary>
    ''' Parallel arrays indexed by schedule position, the same index used in the column suffixes.
    ''' The colour strings are parsed as integer ARGB values when cells are styled. The codes are
    ''' turned into text and used to look up the totals dictionaries.
    ''' </summary>
    Private Orario_ColoreSfondo() As String
    Private Orario_ColoreTesto() As String
    Private Orario_Codice() As Double

    'ToolBar e relativi bottoni
    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton
    Private ReadOnly tlbBtnExcel As New MyToolBarButton

    'Bottoni
    Private ReadOnly btnVisualizza As New MyButton(1)
    Private ReadOnly btnAnnulla As New MyButton(1)

    'Oggetto che consente la gestione della tabelle DIPENDENTE
    Private ReadOnly GestioneDipendenti As New Dipendenti

    'Oggetto che consente la gestione della tabelle COMMESSA
    Private ReadOnly GestioneCommesse As New Commesse

    ''' <summary>
    ''' Display mode, Dipendente by default. It chooses whether rows are employees, jobs or pairs,
    ''' and whether the time or the cost columns are shown.
    ''' </summary>
    Private _TipoVisualizzazione As TipoVisualizzazioneEnum = TipoVisualizzazioneEnum.Dipendente
    Public Property TipoVisualizzazione As TipoVisualizzazioneEnum
        Get
            Return _TipoVisualizzazione
        End Get
        Set(ByVal Value As TipoVisualizzazioneEnum)
            _TipoVisualizzazione = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets up the whole form in a fixed order. Handlers come first, then the toolbar and filter
    ''' panel, then the grid (which needs the panel's row position), then the buttons.
    ''' ConfiguraOggetti runs last because it sizes everything from the final positions of the panel
    ''' and the grid.
    ''' </summary>
    Private Sub TotaliDipendente_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler gridTotali.FetchCellStyle, AddressOf gridTotali_FetchCellStyle
        AddHandler btnVisualizza.Click, AddressOf btnVisualizza_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        'Spengo il form per evitare che venga eseguito il Resize con le dimensioni precedenti (dovute alle dimensioni della form in fase di progettazione)
        Visible = False

        ' Standard object setup applied to the form before any child control is created.
        ConfigurazioniSoftware.DefinizioneObjStd(Me, String.Empty)

        'Definizione della form
        Select Case TipoVisualizzazione
            Case TipoVisualizzazioneEnum.Commessa, TipoVisualizzazioneEnum.CostiRicaviCommessa
                ' The job-based modes share one title text and the employee-based modes use
                ' another. Each title gets the version appended in brackets.
                Text = ConfigurazioniSoftware.DescrizioniInLingua(795) & " (" & ConfigurazioniSoftware.DescrizioniInLingua(1) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"
            Case Else
                Text = ConfigurazioniSoftware.DescrizioniInLingua(751) & " (" & ConfigurazioniSoftware.DescrizioniInLingua(1) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"
        End Select

        'Definizione degli oggetti per la gestione dei dipendenti
        GestioneDipendenti.ConfigurazioniSoftware = ConfigurazioniSoftware

        'Definizione degli oggetti per la gestione delle commesse
        GestioneCommesse.ConfigurazioniSoftware = ConfigurazioniSoftware

        'Definizione ToolBar
        With tlbStandard
            ' The button order here is the toolbar order. The Tag values set below are the keys
            ' that tlbStandard_ButtonClick switches on.
            With .Buttons
                .Add(tlbBtnHelp)
                .Add(tlbBtnExcel)
            End With
            .ImageList = ConfigurazioniSoftware.imlStandard
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 3
                .Tag = "HELP"
            End With
            With tlbBtnExcel
                .ImageKey = "EXCEL"
                .IndiceDescrizione = 749
                .Tag = "EXCEL"
            End With
        End With
        Controls.Add(tlbStandard)

        'Definizione del panel che contiene i limiti
        With panelLimiti
            ' The panel takes layout row 1. The grid is later placed at the next row,
            ' PosizioneRiga + 1.
            .PosizioneRiga = 1
        End With
        Controls.Add(panelLimiti)
        'Qua definisco i limiti
        'Mese da
        With panelLimiti_lblMeseDal
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 733
        End With
        panelLimiti.Controls.Add(panelLimiti_lblMeseDal)
        'Mese da - Combobox
        With panelLimiti_cmbMeseDal
            ' Each filter control takes the row of the first label and the next column after the
            ' control before it. The controls therefore run left to right: from-month, from-year,
            ' to-month, to-year.
            .PosizioneRiga = panelLimiti_lblMeseDal.PosizioneRiga
            .PosizioneColonna = 2
            .DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList
        End With
        panelLimiti.Controls.Add(panelLimiti_cmbMeseDal)
        With panelLimiti_cmbMeseDal
            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            .DataSource = ConfigurazioniSoftware.GlobalMesi
            ' The range starts at month 1 by default. The ValueMember "ID" is what AggiornaGrid
            ' reads back as the month number.
            .SelectedValue = 1
        End With
        'Anno da
        With panelLimiti_lblAnnoDal
            .PosizioneRiga = panelLimiti_lblMeseDal.PosizioneRiga
            .PosizioneColonna = panelLimiti_cmbMeseDal.PosizioneColonna + 1
            .IndiceDescrizione = 735
        End With
        panelLimiti.Controls.Add(panelLimiti_lblAnnoDal)
        With panelLimiti_txtAnnoDal
            .PosizioneRiga = panelLimiti_lblAnnoDal.PosizioneRiga
            .PosizioneColonna = panelLimiti_lblAnnoDal.PosizioneColonna + 1
            ' The year boxes get limits through Definisci_Limiti and start on the current year, so
            ' the default range runs from the start of this year to the current month.
            .Definisci_Limiti(9999, 2000, 0)
            .Text = Now.Date.Year.ToString
        End With
        panelLimiti.Controls.Add(panelLimiti_txtAnnoDal)
        'Mese Al
        With panelLimiti_lblMeseAl
            .PosizioneRiga = panelLimiti_lblMeseDal.PosizioneRiga
            .PosizioneColonna = panelLimiti_txtAnnoDal.PosizioneColonna + 1
            .IndiceDescrizione = 734
        End With
        panelLimiti.Controls.Add(panelLimiti_lblMeseAl)
        'Mese Al - Combobox
        With panelLimiti_cmbMeseAl
            .PosizioneRiga = panelLimiti_lblMeseAl.PosizioneRiga
            .PosizioneColonna = panelLimiti_lblMeseAl.PosizioneColonna + 1
            .DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList
        End With
        panelLimiti.Controls.Add(panelLimiti_cmbMeseAl)
        With panelLimiti_cmbMeseAl
            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            ' The end month uses a different list (GlobalMesi2) and defaults to the current month.
            .DataSource = ConfigurazioniSoftware.GlobalMesi2
            .SelectedValue = Date.Now.Date.Month
        End With
        'Anno al
        With panelLimiti_lblAnnoAl
            .PosizioneRiga = panelLimiti_lblMeseAl.PosizioneRiga
            .PosizioneColonna = panelLimiti_cmbMeseAl.PosizioneColonna + 1
            .IndiceDescrizione = 735
        End With
        panelLimiti.Controls.Add(panelLimiti_lblAnnoAl)
        With panelLimiti_txtAnnoAl
            .PosizioneRiga = panelLimiti_lblAnnoAl.PosizioneRiga
            .PosizioneColonna = panelLimiti_lblAnnoAl.PosizioneColonna + 1
            .Definisci_Limiti(9999, 2000, 0)
            .Text = Now.Date.Year.ToString
        End With
        panelLimiti.Controls.Add(panelLimiti_txtAnnoAl)

        'Configurabilità degli oggetti
        DefinizioneGrid()

        'Visualizzazione
        With btnVisualizza
            ' Text index 737 labels the button that runs AggiornaGrid. By this point
            ' DefinizioneGrid has already built the grid, so only the buttons and the final layout
            ' are left.
            .IndiceDescrizione = 737
        End With
        Controls.Add(btnVisualizza)

        'Chiudi
        btnAnnulla.IndiceDescrizione = 9
        Controls.Add(btnAnnulla)

        'Configurazione degli oggetti
        ConfiguraOggetti()

        ' The form was hidden at the start of Load so that the layout settles before anything is
        ' shown. It becomes visible only after ConfiguraOggetti has set the final size and
        ' position.
        Visible = True
    End Sub

    ''' <summary>
    ''' Turns Enter into Tab, so pressing Enter on any control moves focus to the next one.
    ''' </summary>
    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
        'Su qualunque oggetto venga premuto il tasto INVIO si va al successivo oggetto. 
        'Inoltre su qualunque oggetto si intercetti il tasto INVIO il Bip viene disattivato
        If e.KeyChar = ControlChars.Cr Then
            'invia il tasto TAB
            SendKeys.Send(ControlChars.Tab)
        End If
    End Sub

    ''' <summary>
    ''' The configured help key opens the help topic for this section. The topic name depends on
    ''' whether the user's language is Italian.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        'Richiamo Help in linea
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Stampe Periodiche")
            Else
                ConfigurazioniSoftware.Help_Avvia("Regular Printing")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Disposes the form as it closes, which raises Disposed below.
    ''' </summary>
    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        Dispose()
    End Sub

    ''' <summary>
    ''' Releases the totals DataTable, which is a field created with the form and not part of the
    ''' designer's components container.
    ''' </summary>
    Private Sub Form_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed
        dtTotali.Dispose()
    End Sub


    ''' <summary>
    ''' Lays out the form from the sizes the controls have after standard configuration. Order
    ''' matters: each control's top depends on the bottom of the control above it, and the form size
    ''' depends on where btnAnnulla ends up.
    ''' </summary>
    Private Sub ConfiguraOggetti()
        'Configurazione di base
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        'Suggerimento dei bottoni toolbar
        tlbBtnHelp.ToolTipText = tlbBtnHelp.ToolTipText & " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"

        ' If the grid is narrower than the filter panel, the difference is added to display column
        ' 1 of split 0 (the description column, after the hidden code), and the grid is stretched
        ' to the panel width. Example: panel 800, grid 650 gives a description 150 wider and a
        ' grid 800 wide.
        If gridTotali.Width < panelLimiti.Width Then
            gridTotali.Splits(0).DisplayColumns(1).Width += (panelLimiti.Width - gridTotali.Width)
            gridTotali.Width = panelLimiti.Width
        End If

        'Resize dei bottoni in modo da allargare di 20 pixel le possibilità del loro schermo
        btnVisualizza.Top = panelLimiti.Top + panelLimiti.Height + 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        ' The "show" button is made three times wider, and every vertical gap below is 20 units
        ' scaled by the screen height factor.
        With btnVisualizza
            .Width = .Width * 3
            ' The grid starts hidden and is only shown by AggiornaGrid once it has data. Its space
            ' is still reserved, because the positions below use its height.
            gridTotali.Visible = False
            gridTotali.Top = btnVisualizza.Top + btnVisualizza.Height + 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            ' The close button sits under the grid and is right-aligned with the grid's right
            ' edge.
            btnAnnulla.Top = gridTotali.Top + gridTotali.Height + 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            btnAnnulla.Left = gridTotali.Left + gridTotali.Width - btnAnnulla.Width
            ' The form size is derived from the close button's bottom-right corner plus scaled
            ' margins: 20 horizontally and 25 vertically.
            Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            Height = btnAnnulla.Top + btnAnnulla.Height + 25 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            ' The panel and the show button are centred in the final form width. This only works
            ' after Width has been computed on the line above.
            panelLimiti.Left = (Width - panelLimiti.Width) / 2
            btnVisualizza.Left = (Width - btnVisualizza.Width) / 2
            ' The toolbar's tooltip area is moved to the right edge and given the toolbar's
            ' height.
            tlbStandard.ToolTip.Left = Width - tlbStandard.ToolTip.Width
            tlbStandard.ToolTip.Height = tlbStandard.Height
            Call CenterToScreen()
        End With
    End Sub

    ''' <summary>
    ''' Closing raises FormClosing, which disposes the form.
    ''' </summary>
    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As EventArgs)
        'Chiudo la form
        Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the totals for the chosen range, with a wait cursor while AggiornaGrid runs.
    ''' </summary>
    Private Sub btnVisualizza_Click(sender As Object, e As EventArgs)
        Cursor = Cursors.WaitCursor
        AggiornaGrid()
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Builds the table schema and the grid once, when the form loads. Split 0 holds the
    ''' descriptive columns, split i+1 holds the five columns of schedule i, and the split after the
    ''' last schedule holds the three total columns. AggiornaGrid only fills rows and resizes these
    ''' splits, so the schedule list is fixed for the life of the form.
    ''' </summary>
    Private Sub DefinizioneGrid()
        'DataTable contenente i totali
        With dtTotali.Columns
            ' The fixed columns come first. The names starting with "@" are the row totals, which
            ' AggiornaGrid fills on its own.
            .Add("DipendenteCommessa_Codice", GetType(Double))
            .Add("DipendenteCommessa_Descrizione", GetType(String))
            .Add("DipendenteCommessa_Codice2", GetType(Double))
            .Add("DipendenteCommessa_Descrizione2", GetType(String))
            .Add("DipendenteCommessa_Note", GetType(String))
            .Add("@Totale1", GetType(Double))
            .Add("@Totale2", GetType(Double))
            .Add("@Totale3", GetType(Double))
        End With

        ' Loads the configured schedules. Their count and order fix the suffix numbering, the
        ' split numbering and the parallel arrays used later.
        Dim objOrari As New OrariConfigurazione With {
            .ConfigurazioniSoftware = ConfigurazioniSoftware
        }
        Dim lstOrari As List(Of OrarioConfigurazioneClass) = objOrari.Load(String.Empty, False, False, False, False)
        ' Base column width shrinks as schedules grow, so that all groups fit: up to 5 schedules
        ' use 60, 6–8 use 40, 9–10 use 35, and more than 10 use 20. Example: with 7 schedules a
        ' days column is 40 × 2 = 80, times the screen width factor.
        Dim DimensioniOre As Integer = 60
        If lstOrari.Count > 10 Then
            DimensioniOre = 20
        ElseIf lstOrari.Count > 8 Then
            DimensioniOre = 35
        ElseIf lstOrari.Count > 5 Then
            DimensioniOre = 40
        End If
        ' The arrays are sized to the schedule count. With no schedules they are empty and the
        ' loop below adds nothing.
        ReDim Orario_Codice(lstOrari.Count - 1)
        ReDim Orario_ColoreSfondo(lstOrari.Count - 1)
        ReDim Orario_ColoreTesto(lstOrari.Count - 1)
        ' Split counts the schedules done so far. Inside the loop, schedule i's columns are
        ' assigned to split i + 1, which is the split inserted right after them.
        Dim Split As Integer = 0
        'Per ogni ORARIO
        gridTotali.Splits(0).CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
        ' The blank caption is a placeholder. It is replaced after the loop only in Dipendente and
        ' Commessa modes.
        gridTotali.Splits(0).Caption = " "
        Dim lstds_colGiorni As New List(Of MyDataGridNumericColumn)
        Dim lstds_colOre As New List(Of MyDataGridNumericColumn)
        Dim lstds_colMinuti As New List(Of MyDataGridNumericColumn)
        Dim lstds_colCosto As New List(Of MyDataGridNumericColumn)
        Dim lstds_colRicavo As New List(Of MyDataGridNumericColumn)
        ' These are the employees considered by the grid setup: the full list in
        ' DipendenteCommessa mode, otherwise a single entry with code 0. The list is not read
        ' again in this method.
        Dim lstDipendenti As New List(Of DipendenteClass)
        If TipoVisualizzazione = TipoVisualizzazioneEnum.DipendenteCommessa Then
            lstDipendenti = GestioneDipendenti.Load("Cognome, Nome")
        Else
            Dim objDipendente As New DipendenteClass
            objDipendente.Codice = 0
            lstDipendenti.Add(objDipendente)
        End If
        ' For each schedule, record its code and colours at index Split. Then add its five table
        ' columns with suffix "_" and Split, build its five grid columns, and insert the split
        ' that will hold them.
        For Each objOrario As OrarioConfigurazioneClass In lstOrari
            Orario_Codice(Split) = objOrario.Codice
            Orario_ColoreSfondo(Split) = objOrario.ColoreSfondo
            Orario_ColoreTesto(Split) = objOrario.ColoreTesto
            ' The suffix is the schedule's position, not its code. FetchCellStyle and AggiornaGrid
            ' parse the text after "_" back into this position.
            Dim Suffisso As String = "_" & Split.ToString.Trim
            With dtTotali.Columns
                ' Days and money are Double, while hours and minutes are Integer. AggiornaGrid
                ' writes whole hours and leftover minutes into the Integer columns.
                .Add("Giorni" & Suffisso, GetType(Double))
                .Add("Ore" & Suffisso, GetType(Integer))
                .Add("Minuti" & Suffisso, GetType(Integer))
                .Add("Costo" & Suffisso, GetType(Double))
                .Add("Ricavo" & Suffisso, GetType(Double))
            End With

            Dim ds_ColGiorni As New MyDataGridNumericColumn
            With ds_ColGiorni
                Select Case TipoVisualizzazione
                    Case TipoVisualizzazioneEnum.Dipendente, TipoVisualizzazioneEnum.DipendenteCommessa, TipoVisualizzazioneEnum.Commessa
                        ' In the hours modes a schedule shows either a days column (if it has a
                        ' days definition) or an hours-and-minutes pair, never both. The days
                        ' column is twice as wide, so both choices take the same space.
                        If objOrario.HasGiorniDefinition Then
                            .IndiceDescrizione = 724
                            .DataField = "Giorni" & Suffisso
                            .Width = DimensioniOre * 2 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                            .Split = Split + 1
                        Else
                            .Visibile = False
                        End If
                    Case Else
                        .Visibile = False
                End Select
            End With
            lstds_colGiorni.Add(ds_ColGiorni)
            Dim ds_ColOre As New MyDataGridNumericColumn
            With ds_ColOre
                Select Case TipoVisualizzazione
                    Case TipoVisualizzazioneEnum.Dipendente, TipoVisualizzazioneEnum.DipendenteCommessa, TipoVisualizzazioneEnum.Commessa
                        If Not objOrario.HasGiorniDefinition Then
                            .IndiceDescrizione = 701
                            .DataField = "Ore" & Suffisso
                            .Width = DimensioniOre * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                            .Split = Split + 1
                        Else
                            .Visibile = False
                        End If
                    Case Else
                        .Visibile = False
                End Select
            End With
            lstds_colOre.Add(ds_ColOre)
            Dim ds_ColMinuti As New MyDataGridNumericColumn
            With ds_ColMinuti
                Select Case TipoVisualizzazione
                    Case TipoVisualizzazioneEnum.Dipendente, TipoVisualizzazioneEnum.DipendenteCommessa, TipoVisualizzazioneEnum.Commessa
                        If Not objOrario.HasGiorniDefinition Then
                            .IndiceDescrizione = 702
                            .DataField = "Minuti" & Suffisso
                            .Width = DimensioniOre * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                            .Split = Split + 1
                        Else
                            .Visibile = False
                        End If
                    Case Else
                        .Visibile = False
                End Select
            End With
            lstds_colMinuti.Add(ds_ColMinuti)
            Dim ds_ColCosto As New MyDataGridNumericColumn
            With ds_ColCosto
                Select Case TipoVisualizzazione
                    ' Cost and revenue columns appear only in the two cost modes. There they
                    ' replace the time columns, which are hidden in those modes.
                    Case TipoVisualizzazioneEnum.CostiRicaviDipendente, TipoVisualizzazioneEnum.CostiRicaviCommessa
                        .IndiceDescrizione = 846
                        .DataField = "Costo" & Suffisso
                        ' Money columns use the configured number format, while the hours and
                        ' minutes totals use "#,##0".
                        .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
                        .Width = DimensioniOre * 2 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                        .Split = Split + 1
                    Case Else
                        .Visibile = False
                End Select
            End With
            lstds_colCosto.Add(ds_ColCosto)
            Dim ds_ColRicavo As New MyDataGridNumericColumn
            With ds_ColRicavo
                Select Case TipoVisualizzazione
                    Case TipoVisualizzazioneEnum.CostiRicaviDipendente, TipoVisualizzazioneEnum.CostiRicaviCommessa
                        .IndiceDescrizione = 847
                        .DataField = "Ricavo" & Suffisso
                        .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
                        .Width = DimensioniOre * 2 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                        .Split = Split + 1
                    Case Else
                        .Visibile = False
                End Select
            End With
            lstds_colRicavo.Add(ds_ColRicavo)

            ' The split is inserted after its columns are built, and its caption shows the
            ' schedule description above the schedule's column group.
            Split += 1
            Call gridTotali.InsertHorizontalSplit(Split)
            gridTotali.Splits(Split).CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
            gridTotali.Splits(Split).Caption = objOrario.Descrizione
        Next
        gridTotali.Splits(0).CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
        ' Split 0 is captioned only when rows are a single kind of entity (employees or jobs). In
        ' DipendenteCommessa mode the column headers below name the two entities instead.
        Select Case TipoVisualizzazione
            Case TipoVisualizzazioneEnum.Dipendente
                gridTotali.Splits(0).Caption = ConfigurazioniSoftware.DescrizioniInLingua(796)
            Case TipoVisualizzazioneEnum.Commessa
                gridTotali.Splits(0).Caption = ConfigurazioniSoftware.DescrizioniInLingua(797)
        End Select
        'Inserimento delle colonne nel DataGrid - Delle colonne di selezione
        With gridTotali_colDipendenti_Codice
            ' Code columns are bound but hidden and locked. They let each row carry its identity
            ' while only the names show.
            .DataField = "DipendenteCommessa_Codice"
            .Locked = True
            .Visibile = False
        End With
        With gridTotali_colDipendenti_Descrizione
            .DataField = "DipendenteCommessa_Descrizione"
            ' Name column widths are fractions of the screen width: 15% for the first entity and
            ' 12% for the second.
            .Width = My.Computer.Screen.Bounds.Width * 0.15
            .Locked = True
            ' In DipendenteCommessa mode the first pair holds the job and the second the employee.
            ' They get the same two header texts that caption split 0 in Commessa and Dipendente
            ' modes.
            If TipoVisualizzazione = TipoVisualizzazioneEnum.DipendenteCommessa Then .IndiceDescrizione = 797
        End With
        With gridTotali_colDipendenti_Codice2
            .DataField = "DipendenteCommessa_Codice2"
            .Locked = True
            .Visibile = False
        End With
        With gridTotali_colDipendenti_Descrizione2
            .DataField = "DipendenteCommessa_Descrizione2"
            .Width = My.Computer.Screen.Bounds.Width * 0.12
            .Locked = True
            If TipoVisualizzazione = TipoVisualizzazioneEnum.DipendenteCommessa Then .IndiceDescrizione = 796
        End With
        ' The totals split comes right after the last schedule split (Split + 1 once the loop has
        ' ended). The totals reuse the headers of the per-schedule hours/minutes or cost/revenue
        ' columns so they read alike.
        With gridTotali_colTotale1
            .DataField = "@Totale1"
            .Width = DimensioniOre * 1.5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Split = Split + 1
            .Locked = True
            Select Case TipoVisualizzazione
                Case TipoVisualizzazioneEnum.CostiRicaviDipendente, TipoVisualizzazioneEnum.CostiRicaviCommessa
                    .IndiceDescrizione = 846
                    .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
                Case Else
                    .IndiceDescrizione = 701
                    .NumberFormat = "#,##0"
            End Select
        End With
        With gridTotali_colTotale2
            .DataField = "@Totale2"
            .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
            .Width = gridTotali_colTotale1.Width
            .Split = Split + 1
            .Locked = True
            Select Case TipoVisualizzazione
                Case TipoVisualizzazioneEnum.CostiRicaviDipendente, TipoVisualizzazioneEnum.CostiRicaviCommessa
                    .IndiceDescrizione = 847
                    .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
                Case Else
                    .IndiceDescrizione = 702
                    .NumberFormat = "#,##0"
            End Select
        End With
        With gridTotali_colTotale3
            .DataField = "@Totale3"
            .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
            ' The days total is half the width of the other totals.
            .Width = gridTotali_colTotale1.Width / 2
            .Split = Split + 1
            .Locked = True
        End With
        ' Adds the totals split. It has no scroll bars and is sized by number of columns, so it
        ' stays a fixed block on the right.
        Call gridTotali.InsertHorizontalSplit(Split + 1)
        With gridTotali.Splits(Split + 1)
            .CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
            .Caption = ConfigurazioniSoftware.DescrizioniInLingua(303)
            .SplitSizeMode = C1.Win.C1TrueDBGrid.SizeModeEnum.NumberOfColumns
            .HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
            .VScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
        End With
        With gridTotali
            .AllowAddNew = False
            .AllowColMove = False
            .AllowColSelect = False
            .MaxRow = 30
            .Splits(0).MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
            .PosizioneRiga = panelLimiti.PosizioneRiga + 1
            .PosizioneColonna = 1
            ' Columns are added in table order: code, name, the optional second entity, the five
            ' columns of each schedule, then the totals. Each column is shown in the split set in
            ' its Split value.
            .Columns.Add(gridTotali_colDipendenti_Codice)
            .Columns.Add(gridTotali_colDipendenti_Descrizione)
            If TipoVisualizzazione = TipoVisualizzazioneEnum.DipendenteCommessa Then
                .Columns.Add(gridTotali_colDipendenti_Codice2)
                .Columns.Add(gridTotali_colDipendenti_Descrizione2)
            End If
            For I As Integer = 0 To lstds_colGiorni.Count - 1
                Dim objColGiorni As MyDataGridNumericColumn = lstds_colGiorni(I)
                .Columns.Add(objColGiorni)
                ' FetchStyle makes the grid raise FetchCellStyle for these cells, which applies
                ' the schedule colours. Horizontal scroll bars are turned off in every schedule
                ' split.
                .Splits(objColGiorni.Split).DisplayColumns(objColGiorni).FetchStyle = True
                .Splits(objColGiorni.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None

                Dim objColOre As MyDataGridNumericColumn = lstds_colOre(I)
                .Columns.Add(objColOre)
                .Splits(objColOre.Split).DisplayColumns(objColOre).FetchStyle = True
                .Splits(objColOre.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None

                Dim objColMinuti As MyDataGridNumericColumn = lstds_colMinuti(I)
                .Columns.Add(objColMinuti)
                .Splits(objColMinuti.Split).DisplayColumns(objColMinuti).FetchStyle = True
                .Splits(objColMinuti.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None

                Dim objColCosto As MyDataGridNumericColumn = lstds_colCosto(I)
                .Columns.Add(objColCosto)
                .Splits(objColCosto.Split).DisplayColumns(objColCosto).FetchStyle = True
                .Splits(objColCosto.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None

                Dim objColRicavo As MyDataGridNumericColumn = lstds_colRicavo(I)
                .Columns.Add(objColRicavo)
                .Splits(objColRicavo.Split).DisplayColumns(objColRicavo).FetchStyle = True
                .Splits(objColRicavo.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
                ' Sizing the schedule split by number of columns lets AggiornaGrid later shrink it
                ' or hide it as a whole.
                .Splits(objColRicavo.Split).SplitSizeMode = C1.Win.C1TrueDBGrid.SizeModeEnum.NumberOfColumns
            Next
            .Columns.Add(gridTotali_colTotale1)
            .Columns.Add(gridTotali_colTotale2)
            .Columns.Add(gridTotali_colTotale3)
            .Splits(0).SplitSizeMode = C1.Win.C1TrueDBGrid.SizeModeEnum.NumberOfColumns
            .Splits(gridTotali_colTotale1.Split).SplitSizeMode = C1.Win.C1TrueDBGrid.SizeModeEnum.NumberOfColumns
            ' Only split 0 always shows a vertical scroll bar.
            .Splits(0).VScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.Always
        End With
        ' The grid is added to the form here. ConfiguraOggetti then positions it relative to the
        ' button above.
        Controls.Add(gridTotali)
    End Sub

    ''' <summary>
    ''' Colours a schedule cell with that schedule's text and background colours, only when the cell
    ''' holds a positive number. Empty, null and zero cells keep the default style.
    ''' </summary>
    Private Sub gridTotali_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs)
        'Estraggo il valore della griglia (paginata)
        Dim NomeColonna As String = gridTotali.Columns(e.Col).DataField.ToUpper
        ' Only the per-schedule columns pass this prefix check, so names and totals are never
        ' coloured. OrElse stops at the first match, so "ORE_n" never reaches the six-character
        ' checks.
        If NomeColonna.Substring(0, 3) = "ORE" OrElse NomeColonna.Substring(0, 6) = "GIORNI" OrElse NomeColonna.Substring(0, 6) = "MINUTI" OrElse NomeColonna.Substring(0, 5) = "COSTO" OrElse NomeColonna.Substring(0, 6) = "RICAVO" Then
            With e.CellStyle
                If gridTotali.Item(e.Row, e.Col) IsNot DBNull.Value Then
                    ' The cell must be non-empty and greater than zero, so schedules where a row
                    ' has no value stay uncoloured.
                    If gridTotali.Item(e.Row, e.Col).ToString.Length > 0 AndAlso CDbl(gridTotali.Item(e.Row, e.Col)) > 0 Then
                        ' InStr returns the 1-based position of "_", and used as a 0-based
                        ' Substring start it skips past the underscore. Example: "GIORNI_12" gives
                        ' InStr 7 and Substring(7) "12", so colours come from index 12 of the
                        ' colour arrays.
                        .ForeColor = Drawing.Color.FromArgb(Integer.Parse(Orario_ColoreTesto(Integer.Parse(NomeColonna.Substring(InStr(NomeColonna, "_"))))))
                        .BackColor = Drawing.Color.FromArgb(Integer.Parse(Orario_ColoreSfondo(Integer.Parse(NomeColonna.Substring(InStr(NomeColonna, "_"))))))
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds all rows for the chosen month range. It loads every time record in the range once.
    ''' Then, per mode, it asks for per-schedule totals for each employee, job or pair, writes
    ''' positive values into the schedule columns and row totals, and hides the splits of schedules
    ''' with no values. Finally it binds a sorted view.
    ''' </summary>
    Private Sub AggiornaGrid()
        ' Months are read from the combos' ID values, and years from the numeric boxes' text,
        ' which is converted implicitly to Integer.
        Dim MeseDal As Integer = DirectCast(panelLimiti_cmbMeseDal.SelectedValue, Integer)
        Dim MeseAl As Integer = DirectCast(panelLimiti_cmbMeseAl.SelectedValue, Integer)
        Dim AnnoDal As Integer = panelLimiti_txtAnnoDal.Text
        Dim AnnoAl As Integer = panelLimiti_txtAnnoAl.Text

        ' The grid stays hidden while rows are rebuilt and is shown again at the end.
        gridTotali.Visible = False
        dtTotali.Rows.Clear()

        'Eseguo il caricamento di tutti gli ORARI del periodo e distribuisco le valorizzazioni nel DataTable
        Dim objOre As New Ore With {
            .ConfigurazioniSoftware = ConfigurazioniSoftware
        }
        ' The range runs from day 1 of the start month to the last day of the end month, using
        ' DaysInMonth, so the whole end month is included. Example: end month 2 in a leap year
        ' ends on day 29.
        Dim lstOre As List(Of OraClass) = objOre.Load(New DateTime(AnnoDal, MeseDal, 1, New GregorianCalendar), New DateTime(AnnoAl, MeseAl, DateTime.DaysInMonth(AnnoAl, MeseAl), New GregorianCalendar), True, 0, 0)
        Dim rw As DataRow

        ' dv receives the view built by the chosen mode and is then bound to the grid.
        Dim dv As DataView
        'Tengo un indice degli ORARI che devono essere visualizzati, in modo da nascondere le colonne non necessarie
        Dim lstOrariVisualizzare As New List(Of Integer)
        ' lstOrariVisualizzare gathers the positions of schedules that got any positive value in
        ' any row. The split sizing after each mode's loop uses it.
        Select Case TipoVisualizzazione
            Case TipoVisualizzazioneEnum.Commessa
                ' Commessa mode: one row per job loaded by this call. The totals are requested
                ' with employee 0.
                For Each objCommessa As CommessaClass In GestioneCommesse.Load("Descrizione", True, False, Date.MinValue, False)
                    ' The dictionary is keyed by the schedule code as text, and each value carries
                    ' days, hours, minutes, cost and revenue for that schedule.
                    Dim TotaliCommessa As Dictionary(Of String, OrariTotaliClass) = objOre.GetTotaliForDipendenteCommessa(lstOre, 0, objCommessa.Codice, Date.MinValue, Date.MinValue, 0, False)
                    ' A row is added as soon as the dictionary has any entry, even if none of its
                    ' values turn out positive.
                    If TotaliCommessa.Count > 0 Then
                        rw = dtTotali.Rows.Add()
                        rw.Item("DipendenteCommessa_Codice") = objCommessa.Codice
                        rw.Item("DipendenteCommessa_Descrizione") = objCommessa.Descrizione
                        For I As Integer = 0 To Orario_Codice.Length - 1
                            ' The lookup key is the code of the schedule at position I, while the
                            ' column written is "_" plus I. This keeps the value under its
                            ' schedule's header.
                            Dim Chiave As String = Orario_Codice(I).ToString.Trim
                            If TotaliCommessa.ContainsKey(Chiave) Then
                                ' In this mode days are checked before hours and minutes. A
                                ' schedule with days is shown only in its days column and adds to
                                ' @Totale3.
                                If TotaliCommessa(Chiave).Giorni > 0 Then
                                    rw.Item("Giorni_" & I.ToString.Trim) = TotaliCommessa(Chiave).Giorni
                                    If rw.Item("@Totale3") Is DBNull.Value Then
                                        rw.Item("@Totale3") = 0
                                    End If
                                    rw.Item("@Totale3") = DirectCast(rw.Item("@Totale3"), Double) + TotaliCommessa(Chiave).Giorni
                                    If Not lstOrariVisualizzare.Contains(I) Then lstOrariVisualizzare.Add(I)
                                ElseIf TotaliCommessa(Chiave).Ore > 0 OrElse TotaliCommessa(Chiave).Minuti > 0 Then
                                    ' The Ore cell carries whole hours out of the minutes, and the
                                    ' Minuti cell keeps the rest. Example: 7 h and 135 min give
                                    ' Ore 7 + 2 = 9 and Minuti 135 − 120 = 15.
                                    rw.Item("Ore_" & I.ToString.Trim) = TotaliCommessa(Chiave).Ore + Decimal.Truncate(TotaliCommessa(Chiave).Minuti / 60)
                                    If rw.Item("@Totale1") Is DBNull.Value Then
                                        rw.Item("@Totale1") = 0
                                    End If
                                    ' Row totals add the raw hours and the raw minutes, not the
                                    ' carried values. The carry is done once in the pass below, so
                                    ' minutes are never counted twice.
                                    rw.Item("@Totale1") = DirectCast(rw.Item("@Totale1"), Double) + TotaliCommessa(Chiave).Ore
                                    rw.Item("Minuti_" & I.ToString.Trim) = TotaliCommessa(Chiave).Minuti - (Decimal.Truncate(TotaliCommessa(Chiave).Minuti / 60) * 60)
                                    If rw.Item("@Totale2") Is DBNull.Value Then
                                        rw.Item("@Totale2") = 0
                                    End If
                                    rw.Item("@Totale2") = DirectCast(rw.Item("@Totale2"), Double) + TotaliCommessa(Chiave).Minuti
                                    If Not lstOrariVisualizzare.Contains(I) Then lstOrariVisualizzare.Add(I)
                                End If
                            End If
                        Next
                    End If
                Next
                ' Normalises each row's totals: whole hours from @Totale2 go into @Totale1, and
                ' the rest stays in minutes. Example: raw 10 h and 185 min become 13 h and 5 min.
                ' @Totale1 is always set together with @Totale2, so it is never null here.
                For Each rw In dtTotali.Rows
                    If rw.Item("@Totale2") IsNot DBNull.Value Then
                        With rw
                            .Item("@Totale1") = DirectCast(.Item("@Totale1"), Double) + Decimal.Truncate(DirectCast(.Item("@Totale2"), Double) / 60)
                            .Item("@Totale2") = DirectCast(.Item("@Totale2"), Double) - (Decimal.Truncate(DirectCast(.Item("@Totale2"), Double) / 60) * 60)
                        End With
                    End If
                Next
                ' Walks all grid columns and sizes each schedule's split by its days or hours
                ' column. The index parsed from the DataField decides whether that schedule had
                ' data.
                For I As Integer = gridTotali.Columns.Count - 1 To 0 Step -1
                    Dim objCol As C1.Win.C1TrueDBGrid.C1DataColumn = gridTotali.Columns(I)
                    If objCol.DataField.StartsWith("Ore") OrElse objCol.DataField.StartsWith("Giorni") Then
                        Dim objCol2 As MyDataGridNumericColumn = objCol
                        If lstOrariVisualizzare.Contains(Integer.Parse(objCol2.DataField.Substring(InStr(objCol2.DataField, "_")))) Then
                            If objCol.DataField.StartsWith("Giorni") Then
                                ' A days schedule gets its days column width. An hours schedule
                                ' gets twice the hours width, room for the hours and minutes pair.
                                ' A schedule with no values gets 0 and is hidden.
                                gridTotali.Splits(objCol2.Split).SplitSize = objCol2.Width
                            Else
                                gridTotali.Splits(objCol2.Split).SplitSize = objCol2.Width * 2
                            End If
                        Else
                            gridTotali.Splits(objCol2.Split).SplitSize = 0
                        End If
                    End If
                Next
                ' The rows are shown through a view sorted by job description, so their order does
                ' not depend on load order.
                dv = New DataView(dtTotali, String.Empty, "DipendenteCommessa_Descrizione", DataViewRowState.CurrentRows)
            Case TipoVisualizzazioneEnum.DipendenteCommessa
                ' DipendenteCommessa mode: every job is crossed with every employee, and only
                ' pairs with at least one totals entry become rows.
                For Each objCommessa As CommessaClass In GestioneCommesse.Load("Descrizione", True, False, Date.MinValue, False)
                    For Each objDipendente As DipendenteClass In GestioneDipendenti.Load("Cognome, Nome")
                        'Cerco i totali per il DIPENDENTE e la COMMESSA
                        Dim TotaliCommessaDipendente As Dictionary(Of String, OrariTotaliClass) = objOre.GetTotaliForDipendenteCommessa(lstOre, objDipendente.Codice, objCommessa.Codice, Date.MinValue, Date.MinValue, 0, False)
                        ' The job fills the first pair of columns and the employee the second,
                        ' matching the headers set in DefinizioneGrid.
                        If TotaliCommessaDipendente.Count > 0 Then
                            rw = dtTotali.Rows.Add()
                            rw.Item("DipendenteCommessa_Codice") = objCommessa.Codice
                            rw.Item("DipendenteCommessa_Descrizione") = objCommessa.Descrizione
                            rw.Item("DipendenteCommessa_Codice2") = objDipendente.Codice
                            rw.Item("DipendenteCommessa_Descrizione2") = objDipendente.NomeCompleto
                            For I As Integer = 0 To Orario_Codice.Length - 1
                                ' Here the dictionary key joins schedule code, employee code and
                                ' job code with "_", unlike the other modes where it is the
                                ' schedule code alone.
                                Dim Chiave As String = Orario_Codice(I).ToString.Trim & "_" & objDipendente.Codice.ToString.Trim & "_" & objCommessa.Codice.ToString.Trim
                                If TotaliCommessaDipendente.ContainsKey(Chiave) Then
                                    ' Hours and minutes are checked before days in this mode. A
                                    ' schedule with both fills only its hours and minutes columns.
                                    If TotaliCommessaDipendente(Chiave).Ore > 0 OrElse TotaliCommessaDipendente(Chiave).Minuti > 0 Then
                                        rw.Item("Ore_" & I.ToString.Trim) = TotaliCommessaDipendente(Chiave).Ore + Decimal.Truncate(TotaliCommessaDipendente(Chiave).Minuti / 60)
                                        rw.Item("Minuti_" & I.ToString.Trim) = TotaliCommessaDipendente(Chiave).Minuti - (Decimal.Truncate(TotaliCommessaDipendente(Chiave).Minuti / 60) * 60)
                                        If Not lstOrariVisualizzare.Contains(I) Then lstOrariVisualizzare.Add(I)
                                        If rw.Item("@Totale1") Is DBNull.Value Then
                                            rw.Item("@Totale1") = 0
                                        End If
                                        rw.Item("@Totale1") = DirectCast(rw.Item("@Totale1"), Double) + TotaliCommessaDipendente(Chiave).Ore
                                        If rw.Item("@Totale2") Is DBNull.Value Then
                                            rw.Item("@Totale2") = 0
                                        End If
                                        rw.Item("@Totale2") = DirectCast(rw.Item("@Totale2"), Double) + TotaliCommessaDipendente(Chiave).Minuti
                                    ElseIf TotaliCommessaDipendente(Chiave).Giorni > 0 Then
                                        rw.Item("Giorni_" & I.ToString.Trim) = TotaliCommessaDipendente(Chiave).Giorni
                                        If Not lstOrariVisualizzare.Contains(I) Then lstOrariVisualizzare.Add(I)
                                        If rw.Item("@Totale3") Is DBNull.Value Then
                                            rw.Item("@Totale3") = 0
                                        End If
                                        rw.Item("@Totale3") = DirectCast(rw.Item("@Totale3"), Double) + TotaliCommessaDipendente(Chiave).Giorni
                                    End If
                                End If
                            Next
                        End If
                    Next
                Next
                ' Same hours-and-minutes carry on the row totals as in Commessa mode.
                For Each rw In dtTotali.Rows
                    If rw.Item("@Totale2") IsNot DBNull.Value Then
                        With rw
                            .Item("@Totale1") = DirectCast(.Item("@Totale1"), Double) + Decimal.Truncate(DirectCast(.Item("@Totale2"), Double) / 60)
                            .Item("@Totale2") = DirectCast(.Item("@Totale2"), Double) - (Decimal.Truncate(DirectCast(.Item("@Totale2"), Double) / 60) * 60)
                        End With
                    End If
                Next
                ' Same split sizing as in Commessa mode, based on the schedules that got data.
                For I As Integer = gridTotali.Columns.Count - 1 To 0 Step -1
                    Dim objCol As C1.Win.C1TrueDBGrid.C1DataColumn = gridTotali.Columns(I)
                    If objCol.DataField.StartsWith("Ore") OrElse objCol.DataField.StartsWith("Giorni") Then
                        Dim objCol2 As MyDataGridNumericColumn = objCol
                        If lstOrariVisualizzare.Contains(Integer.Parse(objCol2.DataField.Substring(InStr(objCol2.DataField, "_")))) Then
                            If objCol.DataField.StartsWith("Giorni") Then
                                gridTotali.Splits(objCol2.Split).SplitSize = objCol2.Width
                            Else
                                gridTotali.Splits(objCol2.Split).SplitSize = objCol2.Width * 2
                            End If
                        Else
                            gridTotali.Splits(objCol2.Split).SplitSize = 0
                        End If
                    End If
                Next
                ' Sorted by job and then by employee name, so each job's employees are grouped
                ' together.
                dv = New DataView(dtTotali, String.Empty, "DipendenteCommessa_Descrizione, DipendenteCommessa_Descrizione2", DataViewRowState.CurrentRows)
            Case TipoVisualizzazioneEnum.Dipendente
                ' Dipendente mode: one row per employee with any totals entry, with the employee's
                ' full name as the description. The job argument is −1.
                For Each objDipendente As DipendenteClass In GestioneDipendenti.Load("Cognome, Nome")
                    Dim TotaliDipendente As Dictionary(Of String, OrariTotaliClass) = objOre.GetTotaliForDipendenteCommessa(lstOre, objDipendente.Codice, -1, Date.MinValue, Date.MinValue, 0, False)
                    If TotaliDipendente.Count > 0 Then
                        rw = dtTotali.Rows.Add()
                        rw.Item("DipendenteCommessa_Codice") = objDipendente.Codice
                        rw.Item("DipendenteCommessa_Descrizione") = objDipendente.NomeCompleto
                        For I As Integer = 0 To Orario_Codice.Length - 1
                            Dim Chiave As String = Orario_Codice(I).ToString.Trim
                            If TotaliDipendente.ContainsKey(Chiave) Then
                                ' Hours and minutes take priority over days, as in
                                ' DipendenteCommessa. The same carry rule splits the values into
                                ' the Ore and Minuti cells.
                                If TotaliDipendente(Chiave).Ore > 0 OrElse TotaliDipendente(Chiave).Minuti > 0 Then
                                    rw.Item("Ore_" & I.ToString.Trim) = TotaliDipendente(Chiave).Ore + Decimal.Truncate(TotaliDipendente(Chiave).Minuti / 60)
                                    rw.Item("Minuti_" & I.ToString.Trim) = TotaliDipendente(Chiave).Minuti - (Decimal.Truncate(TotaliDipendente(Chiave).Minuti / 60) * 60)
                                    If Not lstOrariVisualizzare.Contains(I) Then lstOrariVisualizzare.Add(I)
                                    If rw.Item("@Totale1") Is DBNull.Value Then
                                        rw.Item("@Totale1") = 0
                                    End If
                                    rw.Item("@Totale1") = DirectCast(rw.Item("@Totale1"), Double) + TotaliDipendente(Chiave).Ore
                                    If rw.Item("@Totale2") Is DBNull.Value Then
                                        rw.Item("@Totale2") = 0
                                    End If
                                    rw.Item("@Totale2") = DirectCast(rw.Item("@Totale2"), Double) + TotaliDipendente(Chiave).Minuti
                                ElseIf TotaliDipendente(Chiave).Giorni > 0 Then
                                    rw.Item("Giorni_" & I.ToString.Trim) = TotaliDipendente(Chiave).Giorni
                                    If Not lstOrariVisualizzare.Contains(I) Then lstOrariVisualizzare.Add(I)
                                    If rw.Item("@Totale3") Is DBNull.Value Then
                                        rw.Item("@Totale3") = 0
                                    End If
                                    rw.Item("@Totale3") = DirectCast(rw.Item("@Totale3"), Double) + TotaliDipendente(Chiave).Giorni
                                End If
                            End If
                        Next
                    End If
                Next
                ' Same carry of whole hours out of the minutes total.
                For Each rw In dtTotali.Rows
                    If rw.Item("@Totale2") IsNot DBNull.Value Then
                        With rw
                            .Item("@Totale1") = DirectCast(.Item("@Totale1"), Double) + Decimal.Truncate(DirectCast(.Item("@Totale2"), Double) / 60)
                            .Item("@Totale2") = DirectCast(.Item("@Totale2"), Double) - (Decimal.Truncate(DirectCast(.Item("@Totale2"), Double) / 60) * 60)
                        End With
                    End If
                Next
                ' Same split sizing as the other hours modes.
                For I As Integer = gridTotali.Columns.Count - 1 To 0 Step -1
                    Dim objCol As C1.Win.C1TrueDBGrid.C1DataColumn = gridTotali.Columns(I)
                    If objCol.DataField.StartsWith("Ore") OrElse objCol.DataField.StartsWith("Giorni") Then
                        Dim objCol2 As MyDataGridNumericColumn = objCol
                        If lstOrariVisualizzare.Contains(Integer.Parse(objCol2.DataField.Substring(InStr(objCol2.DataField, "_")))) Then
                            If objCol.DataField.StartsWith("Giorni") Then
                                gridTotali.Splits(objCol2.Split).SplitSize = objCol2.Width
                            Else
                                gridTotali.Splits(objCol2.Split).SplitSize = objCol2.Width * 2
                            End If
                        Else
                            gridTotali.Splits(objCol2.Split).SplitSize = 0
                        End If
                    End If
                Next
                dv = New DataView(dtTotali, String.Empty, "DipendenteCommessa_Descrizione", DataViewRowState.CurrentRows)
            Case TipoVisualizzazioneEnum.CostiRicaviDipendente
                ' CostiRicaviDipendente mode: per employee, totals are requested with the last
                ' argument True. Only cost and revenue are read.
                For Each objDipendente As DipendenteClass In GestioneDipendenti.Load("Cognome, Nome")
                    Dim Totali As Dictionary(Of String, OrariTotaliClass) = objOre.GetTotaliForDipendenteCommessa(lstOre, objDipendente.Codice, -1, Date.MinValue, Date.MinValue, 0, True)
                    If Totali.Count > 0 Then
                        rw = dtTotali.Rows.Add()
                        rw.Item("DipendenteCommessa_Codice") = objDipendente.Codice
                        rw.Item("DipendenteCommessa_Descrizione") = objDipendente.NomeCompleto
                        For I As Integer = 0 To Orario_Codice.Length - 1
                            Dim Chiave As String = Orario_Codice(I).ToString.Trim
                            If Totali.ContainsKey(Chiave) Then
                                ' Only positive costs are written and added to @Totale1. Otherwise
                                ' the cell is set to DBNull, so it shows empty and stays
                                ' uncoloured.
                                If Totali(Chiave).Costo > 0 Then
                                    rw.Item("Costo_" & I.ToString.Trim) = Totali(Chiave).Costo
                                    If Not lstOrariVisualizzare.Contains(I) Then lstOrariVisualizzare.Add(I)
                                    If rw.Item("@Totale1") Is DBNull.Value Then
                                        rw.Item("@Totale1") = 0
                                    End If
                                    rw.Item("@Totale1") = DirectCast(rw.Item("@Totale1"), Double) + Totali(Chiave).Costo
                                Else
                                    rw.Item("Costo_" & I.ToString.Trim) = DBNull.Value
                                End If
                                ' Revenue is handled the same way into @Totale2. A schedule
                                ' becomes visible if either its cost or its revenue is positive.
                                If Totali(Chiave).Ricavo > 0 Then
                                    rw.Item("Ricavo_" & I.ToString.Trim) = Totali(Chiave).Ricavo
                                    If Not lstOrariVisualizzare.Contains(I) Then lstOrariVisualizzare.Add(I)
                                    If rw.Item("@Totale2") Is DBNull.Value Then
                                        rw.Item("@Totale2") = 0
                                    End If
                                    rw.Item("@Totale2") = DirectCast(rw.Item("@Totale2"), Double) + Totali(Chiave).Ricavo
                                Else
                                    rw.Item("Ricavo_" & I.ToString.Trim) = DBNull.Value
                                End If
                            End If
                        Next
                    End If
                Next
                ' Cost splits are sized from the Costo column alone: twice its width, since cost
                ' and revenue are equally wide. Schedules without money values get 0 and are
                ' hidden.
                For I As Integer = gridTotali.Columns.Count - 1 To 0 Step -1
                    Dim objCol As C1.Win.C1TrueDBGrid.C1DataColumn = gridTotali.Columns(I)
                    If objCol.DataField.StartsWith("Costo") Then
                        Dim objCol2 As MyDataGridNumericColumn = objCol
                        If lstOrariVisualizzare.Contains(Integer.Parse(objCol2.DataField.Substring(InStr(objCol2.DataField, "_")))) Then
                            gridTotali.Splits(objCol2.Split).SplitSize = objCol2.Width * 2
                        Else
                            gridTotali.Splits(objCol2.Split).SplitSize = 0
                        End If
                    End If
                Next
                dv = New DataView(dtTotali, String.Empty, "DipendenteCommessa_Descrizione", DataViewRowState.CurrentRows)
            Case TipoVisualizzazioneEnum.CostiRicaviCommessa
                ' CostiRicaviCommessa mode: jobs load without a sort order, but the view below
                ' still sorts the rows by description.
                For Each objCommessa As CommessaClass In GestioneCommesse.Load(String.Empty, True, False, Date.MinValue, False)
                    ' Job totals with employee 0 and the last argument True. This mirrors Commessa
                    ' mode, but only cost and revenue are read.
                    Dim TotaliCommessa As Dictionary(Of String, OrariTotaliClass) = objOre.GetTotaliForDipendenteCommessa(lstOre, 0, objCommessa.Codice, Date.MinValue, Date.MinValue, 0, True)
                    If TotaliCommessa.Count > 0 Then
                        rw = dtTotali.Rows.Add()
                        rw.Item("DipendenteCommessa_Codice") = objCommessa.Codice
                        rw.Item("DipendenteCommessa_Descrizione") = objCommessa.Descrizione
                        For I As Integer = 0 To Orario_Codice.Length - 1
                            Dim Chiave As String = Orario_Codice(I).ToString.Trim
                            If TotaliCommessa.ContainsKey(Chiave) Then
                                If TotaliCommessa(Chiave).Costo > 0 Then
                                    rw.Item("Costo_" & I.ToString.Trim) = TotaliCommessa(Chiave).Costo
                                    If Not lstOrariVisualizzare.Contains(I) Then lstOrariVisualizzare.Add(I)
                                    If rw.Item("@Totale1") Is DBNull.Value Then
                                        rw.Item("@Totale1") = 0
                                    End If
                                    rw.Item("@Totale1") = DirectCast(rw.Item("@Totale1"), Double) + TotaliCommessa(Chiave).Costo
                                Else
                                    rw.Item("Costo_" & I.ToString.Trim) = DBNull.Value
                                End If
                                If TotaliCommessa(Chiave).Ricavo > 0 Then
                                    rw.Item("Ricavo_" & I.ToString.Trim) = TotaliCommessa(Chiave).Ricavo
                                    If Not lstOrariVisualizzare.Contains(I) Then lstOrariVisualizzare.Add(I)
                                    If rw.Item("@Totale2") Is DBNull.Value Then
                                        rw.Item("@Totale2") = 0
                                    End If
                                    rw.Item("@Totale2") = DirectCast(rw.Item("@Totale2"), Double) + TotaliCommessa(Chiave).Ricavo
                                Else
                                    rw.Item("Ricavo_" & I.ToString.Trim) = DBNull.Value
                                End If
                            End If
                        Next
                    End If
                Next
                ' Same cost split sizing as CostiRicaviDipendente.
                For I As Integer = gridTotali.Columns.Count - 1 To 0 Step -1
                    Dim objCol As C1.Win.C1TrueDBGrid.C1DataColumn = gridTotali.Columns(I)
                    If objCol.DataField.StartsWith("Costo") Then
                        Dim objCol2 As MyDataGridNumericColumn = objCol
                        If lstOrariVisualizzare.Contains(Integer.Parse(objCol2.DataField.Substring(InStr(objCol2.DataField, "_")))) Then
                            gridTotali.Splits(objCol2.Split).SplitSize = objCol2.Width * 2
                        Else
                            gridTotali.Splits(objCol2.Split).SplitSize = 0
                        End If
                    End If
                Next
                dv = New DataView(dtTotali, String.Empty, "DipendenteCommessa_Descrizione", DataViewRowState.CurrentRows)
        End Select

        ' Binding with holdFields True keeps the columns built in DefinizioneGrid instead of
        ' letting the grid regenerate columns from the view.
        gridTotali.SetDataBinding(dv, String.Empty, True)

        gridTotali.Visible = True
    End Sub

    ''' <summary>
    ''' Handles the toolbar buttons by the Tag strings set in Load.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As ToolBarButtonClickEventArgs)
        Select Case e.Button.Tag.ToString
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Stampe Periodiche")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Regular Printing")
                End If
            ' Passes the grid itself to the export dialog, so the export reflects the rows last
            ' built by AggiornaGrid.
            Case "EXCEL"
                'Esportazione del GRID selezionato in EXCEL
                Dim objExportGrid As New Excel.ExportGrid
                'Prima dell'esportazione spengo lo schermo
                Visible = False
                objExportGrid.ConfigurazioniSoftware = ConfigurazioniSoftware
                objExportGrid.GridToExport = gridTotali
                objExportGrid.HasImmediateRun = True
                ' The form stays hidden while the modal export dialog is open and is shown again
                ' when the dialog closes.
                objExportGrid.ShowDialog()
                Visible = True
        End Select
    End Sub
End Class

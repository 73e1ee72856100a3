Imports Configurazioni
Imports C1.Win.C1TrueDBGrid

''' <summary>
''' Each Visualizza click rebuilds the grid and its DataTable. DefinizioneGrid defines one column
''' per day and category, and the month's time records are summed into one row per employee plus a
''' grand-total row. TipoStampa, the filter combo and the split checkbox are read again on every
''' click, and together they decide both the column set and which records count.
''' </summary>
Public Class TotaliGiornalieri
    Inherits MyForm

#Region "Proprieta"
    ''' <summary>
    ''' Starts True and is set False only in Form_Disposed, so callers can tell whether this
    ''' instance has been disposed.
    ''' </summary>
    Public Property IsOpen As Boolean = True

    ''' <summary>
    ''' Must be assigned before the form is shown, because Form_Load reads it at once and hands it
    ''' to the four data managers, and later to the export dialog.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
    ''' <summary>
    ''' "COMMESSE" makes the combo list jobs and makes the optional split run by schedule type; any
    ''' other value swaps the two roles. Form_Load reads it to bind the combo, so it has to be set
    ''' before the form loads and left unchanged afterwards.
    ''' </summary>
    Public Property TipoStampa As String = "COMMESSE"

#Region "Oggetti"

    Private ReadOnly panelLimiti As New MyPanel
    Private ReadOnly lblMese As New MyLabel(1.0)
    Private ReadOnly lblAnno As New MyLabel(1.0)
    Private ReadOnly cmbMese As New MyComboBox(1.0)
    Private ReadOnly cmbAnno As New MyComboBox(1.0)
    Private ReadOnly cmbCommesseOrari As New MyComboBox(1.0)
    Private ReadOnly lblSuddividiPerTipoOrarioCommessa As New MyLabel(1.0)
    Private ReadOnly chkSuddividiPerTipoOrarioCommessa As New MyCheckBox

    ''' <summary>
    ''' Replaced by DefinizioneGrid on every Visualizza. Its columns are DipendenteCodice,
    ''' DipendenteDescrizione, one Double column per day and category named "G-day-code", and
    ''' Totali.
    ''' </summary>
    Private dtStatistiche As New DataTable
    ''' <summary>
    ''' Not ReadOnly because btnVisualizza_Click swaps in a new grid each time; the export button
    ''' and the layout code use whatever instance this holds at that moment.
    ''' </summary>
    Private gridStatistiche As New MyDataGrid
    ''' <summary>
    ''' These column objects are created once and added again to every new grid that DefinizioneGrid
    ''' fills.
    ''' </summary>
    Private ReadOnly gridStatistiche_colDipendente_Codice As New MyDataGridNumericColumn
    Private ReadOnly gridStatistiche_colDipendente_Descrizione As New MyDataGridTextColumn
    Private ReadOnly gridStatistiche_colTotale As New MyDataGridNumericColumn
    Private ReadOnly GestioneDipendenti As New Dipendenti
    Private ReadOnly GestioneCommesse As New Commesse
    Private ReadOnly GestioneOrariConfigurazione As New OrariConfigurazione
    Private ReadOnly GestioneOre As New Ore
#End Region

    ''' <summary>
    ''' Maps a schedule code to "ForeColor|BackColor", both stored as integer strings that
    ''' Color.FromArgb reads. It is filled by DefinizioneGrid in job mode only and read by
    ''' gridStatistiche_FetchCellStyle. It lives across clicks, so the ContainsKey check keeps a
    ''' code from being added twice.
    ''' </summary>
    Private Orari_Colore As New Dictionary(Of Integer, String)

#Region "ToolBar"

    Private ReadOnly tlbStandard As New MyToolBar

    Private ReadOnly tlbBtnHelp As New MyToolBarButton
    Private ReadOnly tlbBtnExcel As New MyToolBarButton


#End Region

#Region "Bottoni"
    Private ReadOnly btnVisualizza As New MyButton(1.0)
    Private ReadOnly btnAnnulla As New MyButton(1.0)

#End Region

#End Region

#Region "Funzioni e Procedure"

#Region "Eventi"

    ''' <summary>
    ''' Handlers are attached with AddHandler because these controls are plain fields created in
    ''' code, not WithEvents members.
    ''' </summary>
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load

        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler gridStatistiche.FetchCellStyle, AddressOf gridStatistiche_FetchCellStyle

        AddHandler btnVisualizza.Click, AddressOf btnVisualizza_Click

        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        ' The form stays hidden while controls are created and laid out, and is shown again as the
        ' last step.
        Me.Visible = False

        ConfigurazioniSoftware.DefinizioneObjStd(Me, "")

        Me.Text = ConfigurazioniSoftware.DescrizioniInLingua(897) & " (" & ConfigurazioniSoftware.DescrizioniInLingua(1) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"
        GestioneDipendenti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneCommesse.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneOrariConfigurazione.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneOre.ConfigurazioniSoftware = ConfigurazioniSoftware
        ' tlbStandard_ButtonClick tells the buttons apart by Tag, so these Tag strings must match
        ' the cases there.
        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .Buttons.Add(tlbBtnExcel)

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

        Me.Controls.Add(tlbStandard)

        ' Row and column positions are chained from earlier controls (lblAnno sits at cmbMese's
        ' column plus one, and so on), so moving one control shifts those placed after it.
        panelLimiti.PosizioneRiga = 1
        Me.Controls.Add(panelLimiti)

        With lblMese
            .IndiceDescrizione = 82
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelLimiti.Controls.Add(lblMese)
        With cmbMese
            .PosizioneRiga = lblMese.PosizioneRiga
            .PosizioneColonna = 2
            .DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList
        End With
        panelLimiti.Controls.Add(cmbMese)
        With cmbMese
            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            ' The month is selected by value here, but btnVisualizza_Click derives it from
            ' SelectedIndex + 1, so GlobalMesi must list the months in order starting from the
            ' first.
            .DataSource = ConfigurazioniSoftware.GlobalMesi
            .SelectedValue = Now.Date.Month
        End With
        With lblAnno
            .IndiceDescrizione = 83
            .PosizioneRiga = lblMese.PosizioneRiga
            .PosizioneColonna = cmbMese.PosizioneColonna + 1
        End With
        panelLimiti.Controls.Add(lblAnno)
        With cmbAnno
            .PosizioneRiga = lblAnno.PosizioneRiga
            .PosizioneColonna = lblAnno.PosizioneColonna + 1
            .Definisci_MaxLenght(4)
            .Width = CInt(50 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            ' Years from GetAnniDefiniti are added in the order given, and the current year is
            ' selected. If the current year is not among them, it is inserted just before the
            ' first later year. For example, defined years "previous, next" give the list
            ' previous, current, next, with current selected.
            Dim IndexDefault As Integer = -1
            For Each AnnoCorrente As Integer In ConfigurazioniSoftware.GetAnniDefiniti
                Select Case AnnoCorrente
                    Case Now.Date.Year
                        .Items.Add(AnnoCorrente.ToString)
                        IndexDefault = .Items.Count - 1
                    Case Is > Now.Date.Year
                        If IndexDefault = -1 Then
                            .Items.Add(Now.Date.Year.ToString)
                            IndexDefault = .Items.Count - 1
                        End If
                        .Items.Add(AnnoCorrente.ToString)
                    Case Else
                        .Items.Add(AnnoCorrente.ToString)
                End Select
            Next
            If IndexDefault >= 0 Then
                .SelectedIndex = IndexDefault
            Else
                ' No year equal to or after the current one was listed, so the current year is
                ' appended last and selected.
                .Items.Add(Now.Date.Year.ToString)
                .SelectedIndex = .Items.Count - 1
            End If
        End With
        panelLimiti.Controls.Add(cmbAnno)
        With cmbCommesseOrari
            .PosizioneRiga = lblAnno.PosizioneRiga
            .PosizioneColonna = cmbAnno.PosizioneColonna + 1
            .DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList
            .Definisci_MaxLenght(30)
        End With
        panelLimiti.Controls.Add(cmbCommesseOrari)
        With cmbCommesseOrari
            .DisplayMember = "Descrizione"
            .ValueMember = "Codice"
            If TipoStampa = "COMMESSE" Then
                .DataSource = GestioneCommesse.Load("", True, False, System.DateTime.MinValue, True)
            Else
                .DataSource = GestioneOrariConfigurazione.Load("", False, True, False, False)
            End If
            ' Selection starts empty. Until an item is chosen, btnVisualizza_Click builds only the
            ' empty columns. A selected value of -99 turns off the per-record filter.
            .SelectedIndex = -1
        End With
        With btnVisualizza
            .IndiceDescrizione = 737
            .PosizioneRiga = lblAnno.PosizioneRiga
            .PosizioneColonna = cmbCommesseOrari.PosizioneColonna + 1
        End With
        panelLimiti.Controls.Add(btnVisualizza)

        ' The checkbox label depends on TipoStampa because the split category is schedules in job
        ' mode and jobs otherwise.
        With lblSuddividiPerTipoOrarioCommessa
            .PosizioneRiga = lblAnno.PosizioneRiga + 1

            If TipoStampa = "COMMESSE" Then
                .IndiceDescrizione = 905
            Else
                .IndiceDescrizione = 907
            End If
        End With
        panelLimiti.Controls.Add(lblSuddividiPerTipoOrarioCommessa)
        chkSuddividiPerTipoOrarioCommessa.PosizioneRiga = lblSuddividiPerTipoOrarioCommessa.PosizioneRiga
        panelLimiti.Controls.Add(chkSuddividiPerTipoOrarioCommessa)

        ' The grid stays hidden until the first Visualizza; btnVisualizza_Click copies this grid's
        ' bounds into each replacement.
        With gridStatistiche
            .PosizioneRiga = panelLimiti.PosizioneRiga + 1
            .PosizioneColonna = 1
            .MaxRow = 30
            .AllowAddNew = False
            .EditActive = False
            .Visible = False
        End With
        Me.Controls.Add(gridStatistiche)

        With btnAnnulla
            .IndiceDescrizione = 9
            .PosizioneRiga = gridStatistiche.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnAnnulla)
        ' Must run after every control is added, because it sizes the form from the grid and
        ' button positions.
        ConfiguraOggetti()
        Me.Visible = True
    End Sub

    Private Sub Form_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' Enter is turned into Tab, so pressing Enter moves focus to the next control.
        If e.KeyChar = vbCr Then
            SendKeys.Send(vbTab)
        End If
    End Sub


    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Uses the same help topics as the toolbar HELP button: the Italian topic for Italian
        ' users, the English one for everyone else.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            Select Case ConfigurazioniSoftware.CurrentOptions.LinguaUtente
                Case "ITALIANO"
                    ConfigurazioniSoftware.Help_Avvia("Stampe Periodiche")
                Case Else
                    ConfigurazioniSoftware.Help_Avvia("Regular Printing")
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Closing disposes the form immediately, which raises Disposed and so runs Form_Disposed.
    ''' </summary>
    Private Sub Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        Me.Dispose()
    End Sub

#Region "Form"

    ''' <summary>
    ''' Marks the form closed for anyone checking IsOpen and disposes the DataTable currently held.
    ''' </summary>
    Private Sub Form_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        IsOpen = False

        dtStatistiche.Dispose()
    End Sub

    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)
        With tlbBtnHelp
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With
        ' The grid is 93% of the screen width; the cancel button is right-aligned to it and the
        ' form width follows from the button. For example, a 1920 px screen gives a grid of about
        ' 1786 px, and the form is that wide plus margins.
        gridStatistiche.Width = My.Computer.Screen.Bounds.Width * 0.93

        lblSuddividiPerTipoOrarioCommessa.Left = lblMese.Left
        chkSuddividiPerTipoOrarioCommessa.Left = lblSuddividiPerTipoOrarioCommessa.Left + lblSuddividiPerTipoOrarioCommessa.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        btnAnnulla.Left = gridStatistiche.Left + gridStatistiche.Width - btnAnnulla.Width
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        ' Centers the filter panel within the final form width.
        panelLimiti.Left = (Me.Width - panelLimiti.Width) / 2

        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height
        Me.CenterToScreen()
    End Sub
#End Region

#Region "Bottoni"

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub
#End Region

#Region "ToolBar"
    Private Sub tlbStandard_ButtonClick(sender As Object, e As ToolBarButtonClickEventArgs)
        Select Case e.Button.Tag.ToString
            Case "HELP"
                Select Case ConfigurazioniSoftware.CurrentOptions.LinguaUtente
                    Case "ITALIANO"
                        ConfigurazioniSoftware.Help_Avvia("Stampe Periodiche")
                    Case Else
                        ConfigurazioniSoftware.Help_Avvia("Regular Printing")
                End Select
            Case "EXCEL"
                ' The form hides while the modal export dialog is open and reappears when it
                ' closes. The dialog gets the current grid instance, so before the first
                ' Visualizza it exports the empty initial grid.
                With New Excel.ExportGrid
                    Me.Visible = False
                    .ConfigurazioniSoftware = ConfigurazioniSoftware
                    .GridToExport = gridStatistiche
                    .HasImmediateRun = True
                    .ShowDialog()
                    Me.Visible = True
                End With
        End Select
    End Sub

#End Region
#End Region


    ''' <summary>
    ''' Builds the DataTable schema and the matching grid columns in step, so each DataTable column
    ''' has a grid column bound by DataField. There are always 31 days per category whatever the
    ''' month; btnVisualizza_Click later hides the days with no data.
    ''' </summary>
    Private Sub DefinizioneGrid()
        With gridStatistiche_colDipendente_Codice
            .DataField = "DipendenteCodice"
            .Locked = True
            .Visibile = False

        End With
        gridStatistiche.Columns.Add(gridStatistiche_colDipendente_Codice)

        With gridStatistiche_colDipendente_Descrizione
            .DataField = "DipendenteDescrizione"
            .Locked = True

        End With
        gridStatistiche.Columns.Add(gridStatistiche_colDipendente_Descrizione)
        ' In job mode the categories are the schedule types when the split box is checked.
        ' Otherwise there is one placeholder with code -1, which yields a single column per day.
        Dim lstOrari As List(Of OrarioConfigurazioneClass)
        If TipoStampa = "COMMESSE" Then

            lstOrari = New List(Of OrarioConfigurazioneClass)
            If chkSuddividiPerTipoOrarioCommessa.Checked Then
                lstOrari = GestioneOrariConfigurazione.Load("", False, False, False, False)
                ' The doubled caption height leaves room for the two-line caption of day plus
                ' abbreviated schedule.
                gridStatistiche.Splits(0).ColumnCaptionHeight = MyObjDefinition.HeightStd.GridCaption * 2
                gridStatistiche.Splits(0).CaptionHeight = MyObjDefinition.HeightStd.GridCaption * 2
            Else
                lstOrari.Add(New OrarioConfigurazioneClass With {.Codice = -1})
                gridStatistiche.Splits(0).ColumnCaptionHeight = MyObjDefinition.HeightStd.GridCaption
                gridStatistiche.Splits(0).CaptionHeight = MyObjDefinition.HeightStd.GridCaption
            End If
            ' Only listed codes are recorded, so with the split off the map gains just -1.
            For Each orario As OrarioConfigurazioneClass In lstOrari
                If Not Orari_Colore.ContainsKey(orario.Codice) Then Orari_Colore.Add(orario.Codice, $"{orario.ColoreTesto}|{orario.ColoreSfondo}")
            Next
            dtStatistiche.Dispose()
            dtStatistiche = New DataTable
            ' A fresh grid has one split, so a horizontal split is inserted. Split 0 holds the
            ' employee columns and is sized exactly (its size is set later from the name column).
            ' Split 1 holds the day and total columns.
            If gridStatistiche.Splits.Count = 1 Then
                gridStatistiche.InsertHorizontalSplit(1)
                gridStatistiche.Splits(0).SplitSizeMode = SizeModeEnum.Exact
            End If
            gridStatistiche.Splits(1).ColumnCaptionHeight = gridStatistiche.Splits(0).ColumnCaptionHeight
            gridStatistiche.Splits(1).CaptionHeight = gridStatistiche.Splits(0).CaptionHeight
            With dtStatistiche
                .Columns.Add("DipendenteCodice", Type.GetType("System.Int32"))
                .Columns.Add("DipendenteDescrizione", Type.GetType("System.String"))
                For numeroGiorno = 1 To 31
                    For Each orario In lstOrari
                        ' Day 5 with schedule code 3 gives "G-5-3". With the placeholder it gives
                        ' "G-5--1", which is exactly what btnVisualizza_Click builds from "G-5-"
                        ' plus "-1".
                        Dim key = $"G-{numeroGiorno}-{orario.Codice}"
                        .Columns.Add(key, Type.GetType("System.Double"))
                        Dim MyColumnGrid = New MyDataGridNumericColumn
                        With MyColumnGrid
                            .Caption = numeroGiorno.ToString()
                            If orario.Codice >= 0 Then
                                ' The caption is the day number, plus a second line with the
                                ' schedule description cut to three letters and a dot when it is
                                ' longer; "Night" becomes "Nig.".
                                If orario.Descrizione.Length > 3 Then
                                    .Caption &= $"{vbNewLine}{orario.Descrizione.Substring(0, 3)}."
                                Else
                                    .Caption &= $"{vbNewLine}{orario.Descrizione}"
                                End If
                            End If
                            .DataField = key
                            ' This width is provisional; btnVisualizza_Click resets visible day
                            ' columns to 3% of the grid width.
                            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.022)

                        End With
                        gridStatistiche.Columns.Add(MyColumnGrid)
                        ' The Tag on the data column keeps a reference to the
                        ' MyDataGridNumericColumn, so btnVisualizza_Click can clear its Visibile
                        ' flag when it hides the column.
                        gridStatistiche.Splits(1).DisplayColumns(MyColumnGrid).Locked = True
                        gridStatistiche.Splits(1).DisplayColumns(MyColumnGrid).FetchStyle = True
                        gridStatistiche.Splits(1).DisplayColumns(MyColumnGrid).DataColumn.Tag = MyColumnGrid
                    Next
                Next
                .Columns.Add("Totali", Type.GetType("System.Double"))
            End With

        Else

            ' Schedule mode mirrors the branch above with the roles swapped. Jobs become the split
            ' categories, captions keep ten characters instead of three, and the header is four
            ' caption heights tall. No Orari_Colore entries are made here.
            Dim lstCommesse = New List(Of CommessaClass)
            If chkSuddividiPerTipoOrarioCommessa.Checked Then
                lstCommesse = GestioneCommesse.Load("", True, False, System.DateTime.MinValue, False)
                gridStatistiche.Splits(0).ColumnCaptionHeight = MyObjDefinition.HeightStd.GridCaption * 4
                gridStatistiche.Splits(0).CaptionHeight = MyObjDefinition.HeightStd.GridCaption * 4
            Else
                lstCommesse.Add(New CommessaClass With {.Codice = -1})
                gridStatistiche.Splits(0).ColumnCaptionHeight = MyObjDefinition.HeightStd.GridCaption
                gridStatistiche.Splits(0).CaptionHeight = MyObjDefinition.HeightStd.GridCaption
            End If
            dtStatistiche.Dispose()
            dtStatistiche = New DataTable
            If gridStatistiche.Splits.Count = 1 Then
                gridStatistiche.InsertHorizontalSplit(1)
                gridStatistiche.Splits(0).SplitSizeMode = SizeModeEnum.Exact
            End If
            gridStatistiche.Splits(1).ColumnCaptionHeight = gridStatistiche.Splits(0).ColumnCaptionHeight
            gridStatistiche.Splits(1).CaptionHeight = gridStatistiche.Splits(0).CaptionHeight
            With dtStatistiche
                .Columns.Add("DipendenteCodice", Type.GetType("System.Int32"))
                .Columns.Add("DipendenteDescrizione", Type.GetType("System.String"))
                For numeroGiorno = 1 To 31
                    For Each commessa As CommessaClass In lstCommesse

                        Dim key = $"G-{numeroGiorno}-{commessa.Codice}"
                        .Columns.Add(key, Type.GetType("System.Double"))
                        Dim MyColumnGrid = New MyDataGridNumericColumn
                        With MyColumnGrid
                            .Caption = numeroGiorno.ToString()
                            If commessa.Codice >= 0 Then
                                If commessa.Descrizione.Length > 10 Then
                                    .Caption &= $"{vbNewLine}{commessa.Descrizione.Substring(0, 10)}."
                                Else
                                    .Caption &= $"{vbNewLine}{commessa.Descrizione}"
                                End If
                            End If
                            .DataField = key
                            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.022)


                        End With
                        gridStatistiche.Columns.Add(MyColumnGrid)
                        gridStatistiche.Splits(1).DisplayColumns(MyColumnGrid).Locked = True
                        gridStatistiche.Splits(1).DisplayColumns(MyColumnGrid).FetchStyle = True
                        gridStatistiche.Splits(1).DisplayColumns(MyColumnGrid).DataColumn.Tag = MyColumnGrid
                    Next

                Next
                .Columns.Add("Totali", Type.GetType("System.Double"))
            End With

        End If
        ' Totali is added last on both paths, so it follows all day columns in split 1.
        With gridStatistiche_colTotale
            .DataField = "Totali"
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.05)
            .Locked = True

        End With
        gridStatistiche.Columns.Add(gridStatistiche_colTotale)
        gridStatistiche.Splits(1).DisplayColumns(gridStatistiche_colTotale).FetchStyle = True

    End Sub

    ''' <summary>
    ''' Recreates the grid and rebuilds the table, sums the month's records into it, hides empty day
    ''' columns, and binds a view of the rows with a positive total. DefinizioneGrid must run after
    ''' the new grid exists, and visibility is decided only after every sum is in.
    ''' </summary>
    Private Sub btnVisualizza_Click(sender As Object, e As EventArgs)
        Me.Cursor = Cursors.WaitCursor
        gridStatistiche.Visible = False
        gridStatistiche.DataSource = Nothing

        Dim PosY = gridStatistiche.Top
        Dim H_grid = gridStatistiche.Height
        Dim PosX = gridStatistiche.Left
        Dim W_grid = gridStatistiche.Width

        ' A new instance means no columns or splits carry over from the previous run. The old grid
        ' is hidden, unbound and disposed (which takes it out of Controls), and the new one takes
        ' its bounds.
        gridStatistiche.Dispose()
        gridStatistiche = New MyDataGrid
        With gridStatistiche
            .Top = PosY
            .Height = H_grid
            .Left = PosX
            .Width = W_grid
            .AllowAddNew = False
            .EditActive = False
            .Visible = False
        End With
        Me.Controls.Add(gridStatistiche)
        ' The year comes from the combo text; one that is not a year from 1 on leaves the grid
        ' hidden, as with nothing selected.
        Dim intAnno As Integer
        If Not Integer.TryParse(cmbAnno.Text, intAnno) OrElse intAnno < 1 Then
            Me.Cursor = Cursors.Default
            Exit Sub
        End If
        Dim intMese As Integer = cmbMese.SelectedIndex + 1
        DefinizioneGrid()
        ' With nothing selected, the columns are defined but no rows are added, and the grid stays
        ' hidden.
        If cmbCommesseOrari.SelectedIndex < 0 Then
            Me.Cursor = Cursors.Default
            Exit Sub
        End If
        Dim dtv As DataView
        ' Adds one row per employee in "Cognome, Nome" order, then a final row with code -1 that
        ' collects the grand totals. It is added last, so it follows the employees in the unsorted
        ' view.
        For Each dipendente As DipendenteClass In GestioneDipendenti.Load("Cognome, Nome")
            With dtStatistiche.Rows.Add
                .Item("DipendenteCodice") = dipendente.Codice
                .Item("DipendenteDescrizione") = dipendente.NomeCompleto
            End With
        Next

        With dtStatistiche.Rows.Add
            .Item("DipendenteCodice") = -1
            .Item("DipendenteDescrizione") = ConfigurazioniSoftware.DescrizioniInLingua(303)
        End With

        ' The view serves both as a lookup (RowFilter is set to one employee code and Item(0) is
        ' read) and, at the end, as the grid's data source.
        dtv = New DataView(dtStatistiche, String.Empty, String.Empty, DataViewRowState.CurrentRows)
        Dim CodOrario,
            CodCommessa As Integer
        If TipoStampa = "COMMESSE" Then
            CodCommessa = DirectCast(cmbCommesseOrari.SelectedValue, Integer)
            ' Loads the records from the first to the last day of the chosen month; DaysInMonth
            ' accounts for month lengths and leap years.
            Dim Ore_List = GestioneOre.Load(New DateTime(intAnno, intMese, 1, New System.Globalization.GregorianCalendar), New DateTime(intAnno, intMese, System.DateTime.DaysInMonth(intAnno, intMese), New System.Globalization.GregorianCalendar), True, 0, 0)

            For Each ora As OraClass In Ore_List
                ' Unless -99 is selected, only records of the chosen job are summed.
                If CodCommessa <> -99 AndAlso ora.Commessa <> CodCommessa Then Continue For

                With dtv
                    .RowFilter = $"DipendenteCodice = {ora.Dipendente}"
                    ' A record whose employee has no row is skipped entirely, so it adds to
                    ' neither that employee nor the grand total.
                    If .Count > 0 Then
                        ' With the split on, the suffix is the record's schedule code. That code
                        ' must be one loaded in DefinizioneGrid, or the column does not exist.
                        Dim nomeColonna As String = $"G-{ora.Giorno}-"
                        If chkSuddividiPerTipoOrarioCommessa.Checked Then
                            nomeColonna &= ora.CodiceOrario.ToString.Trim
                        Else
                            nomeColonna &= "-1"
                        End If

                        ' Cells start as DBNull and become 0 on first touch. This lets the layout
                        ' loop hide day columns that no record reached, while a column whose
                        ' records sum to 0 stays visible.
                        If .Item(0)(nomeColonna) Is System.DBNull.Value Then .Item(0)(nomeColonna) = 0
                        ' A record counts as days when Giorni is positive, otherwise as hours: 7
                        ' hours 30 minutes adds 7 + 30/60 = 7.5. Days and hours share the same
                        ' cell and total.
                        If ora.Giorni > 0 Then
                            .Item(0)(nomeColonna) += ora.Giorni
                        Else
                            .Item(0)(nomeColonna) += ora.Ore + ora.Minuti / 60
                        End If

                        If .Item(0)("Totali") Is System.DBNull.Value Then .Item(0)("Totali") = 0
                        If ora.Giorni > 0 Then
                            .Item(0)("Totali") += ora.Giorni
                        Else
                            .Item(0)("Totali") += ora.Ore + ora.Minuti / 60
                        End If

                        ' The same amount goes into the grand-total row. The next record resets
                        ' the filter to its own employee.
                        .RowFilter = "DipendenteCodice = -1"
                        If .Item(0)(nomeColonna) Is System.DBNull.Value Then .Item(0)(nomeColonna) = 0
                        If ora.Giorni > 0 Then
                            .Item(0)(nomeColonna) += ora.Giorni
                        Else
                            .Item(0)(nomeColonna) += ora.Ore + ora.Minuti / 60
                        End If
                        If .Item(0)("Totali") Is System.DBNull.Value Then .Item(0)("Totali") = 0
                        If ora.Giorni > 0 Then
                            .Item(0)("Totali") += ora.Giorni
                        Else
                            .Item(0)("Totali") += ora.Ore + ora.Minuti / 60
                        End If
                    End If
                End With
            Next
        Else
            ' The chosen schedule code is also passed to GestioneOre.Load. Unless it is -99,
            ' records of another schedule, or with Commessa <= 0, are skipped. With the split by job
            ' on, records with Commessa <= 0 are skipped under -99 too: they have no job column.
            CodOrario = DirectCast(cmbCommesseOrari.SelectedValue, Integer)
            Dim Ore_List = GestioneOre.Load(New DateTime(intAnno, intMese, 1, New System.Globalization.GregorianCalendar), New DateTime(intAnno, intMese, System.DateTime.DaysInMonth(intAnno, intMese), New System.Globalization.GregorianCalendar), True, 0, CodOrario)
            For Each ora As OraClass In Ore_List
                If (CodOrario <> -99 AndAlso (ora.CodiceOrario <> CodOrario OrElse ora.Commessa <= 0)) OrElse (chkSuddividiPerTipoOrarioCommessa.Checked AndAlso ora.Commessa <= 0) Then Continue For

                With dtv
                    .RowFilter = $"DipendenteCodice = {ora.Dipendente}"
                    If .Count > 0 Then
                        Dim nomeColonna As String = $"G-{ora.Giorno}-"
                        If chkSuddividiPerTipoOrarioCommessa.Checked Then
                            ' With the split on, the suffix is the record's job code, matching the
                            ' job columns built in DefinizioneGrid.
                            nomeColonna &= ora.Commessa.ToString.Trim
                        Else
                            nomeColonna &= "-1"
                        End If
                        If .Item(0)(nomeColonna) Is System.DBNull.Value Then .Item(0)(nomeColonna) = 0
                        If ora.Giorni > 0 Then
                            .Item(0)(nomeColonna) += ora.Giorni
                        Else
                            .Item(0)(nomeColonna) += ora.Ore + ora.Minuti / 60
                        End If

                        If .Item(0)("Totali") Is System.DBNull.Value Then .Item(0)("Totali") = 0
                        If ora.Giorni > 0 Then
                            .Item(0)("Totali") += ora.Giorni
                        Else
                            .Item(0)("Totali") += ora.Ore + ora.Minuti / 60
                        End If

                        .RowFilter = "DipendenteCodice = -1"
                        If .Item(0)(nomeColonna) Is System.DBNull.Value Then .Item(0)(nomeColonna) = 0
                        If ora.Giorni > 0 Then
                            .Item(0)(nomeColonna) += ora.Giorni
                        Else
                            .Item(0)(nomeColonna) += ora.Ore + ora.Minuti / 60
                        End If
                        If .Item(0)("Totali") Is System.DBNull.Value Then .Item(0)("Totali") = 0
                        If ora.Giorni > 0 Then
                            .Item(0)("Totali") += ora.Giorni
                        Else
                            .Item(0)("Totali") += ora.Ore + ora.Minuti / 60
                        End If
                    End If
                End With
            Next
        End If
        ' Columns are indexed from 0, hence i - 1. The code column is hidden, the name column
        ' takes 15% of the grid width and sizes split 0, and Totali takes 5.5% in split 1.
        For i = 1 To gridStatistiche.Columns.Count
            Select Case gridStatistiche.Columns(i - 1).DataField.ToLower
                Case "dipendentecodice"
                    gridStatistiche.Splits(0).DisplayColumns(gridStatistiche.Columns(i - 1)).Visible = False
                Case "dipendentedescrizione"
                    With gridStatistiche.Splits(0).DisplayColumns(gridStatistiche.Columns(i - 1))
                        .HeadingStyle.HorizontalAlignment = AlignHorzEnum.Center
                        .Width = gridStatistiche.Width * 0.15
                        gridStatistiche_colDipendente_Descrizione.Caption = ConfigurazioniSoftware.DescrizioniInLingua(301)
                        .Visible = True
                    End With
                    ' A 1786 px grid gives a name column of 268 px, plus 5 px, for a split of 273
                    ' px.
                    gridStatistiche.Splits(0).SplitSize = gridStatistiche.Splits(0).DisplayColumns("DipendenteDescrizione").Width + CInt(gridStatistiche.Width * 0.003)
                Case "totali"
                    With gridStatistiche.Splits(1).DisplayColumns(gridStatistiche.Columns(i - 1))
                        .HeadingStyle.HorizontalAlignment = AlignHorzEnum.Center
                        .Width = gridStatistiche.Width * 0.055
                        gridStatistiche_colTotale.Caption = ConfigurazioniSoftware.DescrizioniInLingua(303)
                        .Visible = True
                    End With
                ' A day column is hidden when the grand-total row is DBNull there, which also
                ' covers days 29 to 31 in shorter months.
                Case Else
                    dtv.RowFilter = "DipendenteCodice = -1"
                    With gridStatistiche.Splits(1).DisplayColumns(gridStatistiche.Columns(i - 1))
                        .HeadingStyle.HorizontalAlignment = AlignHorzEnum.Center
                        If dtv(0)(gridStatistiche.Columns(i - 1).DataField) Is System.DBNull.Value Then
                            .Visible = False
                            DirectCast(.DataColumn.Tag, MyDataGridNumericColumn).Visibile = False
                        Else
                            .Width = gridStatistiche.Width * 0.03
                            .Style.HorizontalAlignment = AlignHorzEnum.Far
                            .Visible = True
                        End If

                    End With
            End Select
        Next
        ' Employees with a DBNull or zero Totali fail "Totali > 0" and are dropped; the
        ' grand-total row stays whenever anything was counted.
        dtv.RowFilter = "Totali > 0"
        gridStatistiche.SetDataBinding(dtv, String.Empty, True)
        gridStatistiche.Visible = True
        Me.Cursor = Cursors.Default
    End Sub


    ''' <summary>
    ''' In job mode, colors positive cells of columns whose DataField starts with ORE, GIORNI,
    ''' MINUTI, COSTO or RICAVO, using the colors in Orari_Colore; "G-" columns are left unstyled.
    ''' </summary>
    Private Sub gridStatistiche_FetchCellStyle(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs)
        If TipoStampa = "COMMESSE" Then
            Dim DataField As String = gridStatistiche.Columns.Item(e.Col).DataField.ToUpper
            If Not DataField.StartsWith("G-") Then
                If DataField.Substring(0, 3) = "ORE" OrElse DataField.Substring(0, 6) = "GIORNI" OrElse DataField.Substring(0, 6) = "MINUTI" OrElse DataField.Substring(0, 5) = "COSTO" OrElse DataField.Substring(0, 6) = "RICAVO" Then
                    With e.CellStyle
                        If gridStatistiche.Item(e.Row, e.Col) IsNot System.DBNull.Value AndAlso gridStatistiche.Item(e.Row, e.Col).ToString.Length > 0 AndAlso CType(gridStatistiche.Item(e.Row, e.Col), Double) > 0 Then
                            ' The code after the first underscore selects the colors. For "ORE_3",
                            ' InStr returns 4 because it counts from 1, so Substring(4) yields
                            ' "3". That code must be a key of Orari_Colore.
                            .ForeColor = Color.FromArgb(Integer.Parse(Orari_Colore(Integer.Parse(DataField.Substring(InStr(DataField, "_")))).Split("|"c)(0)))
                            .BackColor = Color.FromArgb(Integer.Parse(Orari_Colore(Integer.Parse(DataField.Substring(InStr(DataField, "_")))).Split("|"c)(1)))
                        End If
                    End With
                End If
            End If
        End If

    End Sub

#End Region

End Class

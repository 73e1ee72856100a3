''' <summary>
''' What the tests share: the test database (made by database/setup.sh) filled once with dati.sql, the
''' program's forms opened as its start opens them, and the controls and grid rows they show.
''' </summary>
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
Public Module Ambiente
    Public Const StringaConnessione As String = "Host=localhost;Username=stampe;Password=stampe;Database=stampeperiodiche_test"
    Private DatiCaricati As Boolean

    Public Function Configurazione(Optional Lingua As String = "ITALIANO") As ConfigurazioniSoftware
        If Not DatiCaricati Then
            Using Connessione As New NpgsqlConnection(StringaConnessione)
                Connessione.Open()
                Using Comando As New NpgsqlCommand(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "dati.sql")), Connessione)
                    Comando.ExecuteNonQuery()
                End Using
            End Using
            DatiCaricati = True
        End If
        Return New ConfigurazioniSoftware(StringaConnessione, Lingua)
    End Function

    ''' <summary>Opens the form that the start opens for these arguments, and shows it.</summary>
    Public Function Apri(Report As String, Modo As String, Optional Lingua As String = "ITALIANO") As Form
        Dim Modulo As Form = Avvio.CreaForm({Report, Modo}, Configurazione(Lingua))
        Modulo.Show()
        Application.DoEvents()
        Return Modulo
    End Function

    ''' <summary>Every control of type T inside Contenitore, at any depth, in the order they were added.</summary>
    Public Function Trova(Of T As Control)(Contenitore As Control) As List(Of T)
        Dim Lista As New List(Of T)
        For Each Figlio As Control In Contenitore.Controls
            If TypeOf Figlio Is T Then Lista.Add(Figlio)
            Lista.AddRange(Trova(Of T)(Figlio))
        Next
        Return Lista
    End Function

    Public Sub Clicca(Modulo As Form, Testo As String)
        Trova(Of Button)(Modulo).First(Function(Bottone) Bottone.Text = Testo).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>The rows on screen: the DataGridView of the report's visible grid.</summary>
    Public Function Griglia(Modulo As Form) As DataGridView
        Return Trova(Of DataGridView)(Trova(Of MyDataGrid)(Modulo).Last(Function(g) g.Visible)).Single
    End Function

    ''' <summary>The values of a grid column, top to bottom, as invariant text ("" for an empty cell).</summary>
    Public Function Colonna(Vista As DataGridView, DataField As String) As String()
        Return Vista.Rows.Cast(Of DataGridViewRow).Select(Function(Riga) Convert.ToString(Riga.Cells(DataField).Value, CultureInfo.InvariantCulture)).ToArray
    End Function

    ''' <summary>Opens TotaliDipendente in a mode and shows the totals from month 2 to month 2 of 2030.</summary>
    Public Function TotaliDipendente(Modo As String, Optional MeseAl As Integer = 2) As Form
        Dim Modulo As Form = Apri("TotaliDipendente", Modo)
        Dim Mesi = Trova(Of MyComboBox)(Modulo)
        Mesi(0).SelectedValue = 2
        Mesi(1).SelectedValue = MeseAl
        For Each Anno As MyNumericBox In Trova(Of MyNumericBox)(Modulo)
            Anno.Text = "2030"
        Next
        Clicca(Modulo, "Visualizza")
        Return Modulo
    End Function

    ''' <summary>Opens TotaliGiornalieri for a TipoStampa and shows February 2030 for one job or schedule.</summary>
    Public Function TotaliGiornalieri(TipoStampa As String, Codice As Integer, Suddividi As Boolean) As Form
        Dim Modulo As Form = Apri("TotaliGiornalieri", TipoStampa)
        Dim Filtri = Trova(Of MyComboBox)(Modulo)
        Filtri(0).SelectedIndex = 1
        Filtri(1).Text = "2030"
        Filtri(2).SelectedValue = Codice
        Trova(Of MyCheckBox)(Modulo).Single.Checked = Suddividi
        Clicca(Modulo, "Visualizza")
        Return Modulo
    End Function

    ''' <summary>Clicks the tool bar button with this Tag, as a click of the mouse on it does.</summary>
    Public Sub Premi(Barra As ToolBar, Tag As String)
        Dim Bottone As ToolBarButton = Barra.Buttons.Cast(Of ToolBarButton).Single(Function(b) b.Tag = Tag)
        GetType(ToolBar).GetMethod("OnButtonClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Barra, {New ToolBarButtonClickEventArgs(Bottone)})
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Answers the next save dialog as a user does: types File as the file name and presses Save, or
    ''' presses Cancel where File is Nothing.
    ''' </summary>
    Public Sub RispondiAlSalvataggio(File As String)
        Dim Orologio As New Timer With {.Interval = 300}
        AddHandler Orologio.Tick,
            Sub()
                For Each Dialogo As Form In Application.OpenForms
                    Dim Bottoni As List(Of Button) = Trova(Of Button)(Dialogo)
                    Dim Salva As Button = Bottoni.FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Save")
                    If Salva Is Nothing Then Continue For
                    Orologio.Stop()
                    If File Is Nothing Then
                        Bottoni.First(Function(b) b.Text.Replace("&", "") = "Cancel").PerformClick()
                    Else
                        Trova(Of ComboBox)(Dialogo).First(Function(c) c.GetType Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = File
                        Salva.PerformClick()
                    End If
                    Exit For
                Next
            End Sub
        Orologio.Start()
    End Sub

    ''' <summary>
    ''' Types keys on the keyboard of the X display (xdotool) into the form of Controllo, which gets the
    ''' focus, and runs the message loop, as the running program does, until Fatto holds or 5 seconds
    ''' have passed.
    ''' </summary>
    Public Sub Digita(Controllo As Control, Comando As String, Fatto As Func(Of Boolean))
        Controllo.Focus()
        Process.Start("xdotool", $"windowfocus --sync {Controllo.FindForm.Handle}").WaitForExit()
        Process.Start("xdotool", Comando).WaitForExit()
        Dim Ciclo As New ApplicationContext
        Dim Attesa As Stopwatch = Stopwatch.StartNew
        Dim Orologio As New Timer With {.Interval = 50}
        AddHandler Orologio.Tick,
            Sub()
                If Not Fatto() AndAlso Attesa.ElapsedMilliseconds < 5000 Then Return
                Orologio.Stop()
                Ciclo.ExitThread()
            End Sub
        Orologio.Start()
        Application.Run(Ciclo)
    End Sub
End Module

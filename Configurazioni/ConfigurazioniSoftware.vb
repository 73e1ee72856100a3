''' <summary>
''' The settings of a running program of the suite, made once by its start: the database, the user's
''' language, the texts in that language, the constants, the standard images and the standard set-up
''' and layout of its forms.
''' </summary>
Public Class ConfigurazioniSoftware
    Private Const Margine As Integer = 10
    Private Const Spazio As Integer = 6

    Private ReadOnly StringaConnessione As String
    Private Testi As Dictionary(Of Integer, String)

    Public Sub New(StringaConnessione As String, LinguaUtente As String)
        Me.StringaConnessione = StringaConnessione
        CurrentOptions.LinguaUtente = LinguaUtente
        GlobalMesi = Mesi()
        GlobalMesi2 = Mesi()
        imlStandard.Images.Add("HELP", New Bitmap(16, 16))
        imlStandard.Images.Add("EXCEL", New Bitmap(16, 16))
    End Sub

    Public Class Constants
        Public Class Application
            Public Shared ReadOnly Versione As String = System.Windows.Forms.Application.ProductVersion
        End Class

        Public Class Key
            Public Const Help As Keys = Keys.F1
        End Class

        ''' <summary>The screen's size over the size the layouts were designed for (1024 x 768).</summary>
        Public Class Screen
            Public Shared ReadOnly Width_FattoreMoltiplicativo As Double = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width / 1024
            Public Shared ReadOnly Height_FattoreMoltiplicativo As Double = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height / 768
        End Class
    End Class

    Public Class Options
        ''' <summary>"ITALIANO", or the name of another language of the texts table.</summary>
        Public Property LinguaUtente As String
    End Class

    Public ReadOnly Property CurrentOptions As New Options
    Public ReadOnly Property imlStandard As New ImageList
    ''' <summary>The months 1 to 12; two lists, so that two combo boxes keep separate selections.</summary>
    Public ReadOnly Property GlobalMesi As List(Of MeseClass)
    Public ReadOnly Property GlobalMesi2 As List(Of MeseClass)

    ''' <summary>Runs a query whose values are the parameters @p0, @p1, ... and returns its rows.</summary>
    Public Function EseguiQuery(Sql As String, ParamArray Valori() As Object) As DataTable
        Dim Tabella As New DataTable
        Using Connessione As New NpgsqlConnection(StringaConnessione), Adattatore As New NpgsqlDataAdapter(Sql, Connessione)
            For I As Integer = 0 To Valori.Length - 1
                Adattatore.SelectCommand.Parameters.AddWithValue("p" & I, Valori(I))
            Next
            Adattatore.Fill(Tabella)
        End Using
        Return Tabella
    End Function

    ''' <summary>The text of index Indice in the user's language; empty where the texts table lacks it.</summary>
    Public Function DescrizioniInLingua(Indice As Integer) As String
        If Testi Is Nothing Then
            Testi = EseguiQuery("SELECT indice, descrizione FROM testi WHERE lingua = @p0", CurrentOptions.LinguaUtente).Rows.Cast(Of DataRow).ToDictionary(Function(Riga) CInt(Riga("indice")), Function(Riga) CStr(Riga("descrizione")))
        End If
        Return If(Testi.ContainsKey(Indice), Testi(Indice), String.Empty)
    End Function

    Public Function GetFormatoNumeri() As String
        Return "#,##0.00"
    End Function

    ''' <summary>The years that hold time records, ascending.</summary>
    Public Function GetAnniDefiniti() As List(Of Integer)
        Return EseguiQuery("SELECT DISTINCT CAST(EXTRACT(YEAR FROM data) AS integer) AS anno FROM ore ORDER BY anno").Rows.Cast(Of DataRow).Select(Function(Riga) CInt(Riga("anno"))).ToList
    End Function

    ''' <summary>Opens the program's help page (Help.htm beside the program) at Argomento.</summary>
    Public Sub Help_Avvia(Argomento As String)
        Help.ShowHelp(Nothing, IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Help.htm"), Argomento)
    End Sub

    ''' <summary>Standard set-up of a form, before its controls are made.</summary>
    Public Sub DefinizioneObjStd(Modulo As Form, Titolo As String)
        Modulo.KeyPreview = True
        Modulo.Font = New Font(FontFamily.GenericSansSerif, 9)
    End Sub

    ''' <summary>
    ''' Standard pass over a form whose controls exist: texts from IndiceDescrizione, grid columns
    ''' shown in their splits, and rows and columns placed top to bottom and left to right, in the form
    ''' below its tool bar and inside each MyPanel, which is sized to fit.
    ''' </summary>
    Public Sub ConfigurazioneStandardOggetti(Modulo As Form, Opzioni As Object)
        DisponiOggetti(Modulo)
    End Sub

    Private Sub DisponiOggetti(Contenitore As Control)
        Dim Alto As Integer = Margine
        For Each Oggetto As Control In Contenitore.Controls
            Dim Obj As Object = Oggetto
            If TypeOf Oggetto Is MyPanel Then
                DisponiOggetti(Oggetto)
            ElseIf TypeOf Oggetto Is MyLabel OrElse TypeOf Oggetto Is MyButton Then
                If Obj.IndiceDescrizione > 0 Then Oggetto.Text = DescrizioniInLingua(Obj.IndiceDescrizione)
            ElseIf TypeOf Oggetto Is MyToolBar Then
                For Each Bottone As MyToolBarButton In DirectCast(Oggetto, MyToolBar).Buttons
                    Bottone.ToolTipText = DescrizioniInLingua(Bottone.IndiceDescrizione)
                Next
                Alto = Math.Max(Alto, Oggetto.Bottom + Margine)
            ElseIf TypeOf Oggetto Is MyDataGrid Then
                DisponiGriglia(Oggetto)
            End If
        Next
        For Each Riga In Contenitore.Controls.OfType(Of IMyObj).Where(Function(o) o.PosizioneRiga > 0).GroupBy(Function(o) o.PosizioneRiga).OrderBy(Function(g) g.Key)
            Dim Sinistra As Integer = Margine
            For Each Oggetto As Control In Riga.OrderBy(Function(o) o.PosizioneColonna)
                Oggetto.Top = Alto
                If DirectCast(Oggetto, IMyObj).PosizioneColonna > 0 Then
                    Oggetto.Left = Sinistra
                    Sinistra = Oggetto.Right + Spazio
                End If
            Next
            Alto = Riga.Max(Function(o) DirectCast(o, Control).Bottom) + Spazio
        Next
        If TypeOf Contenitore Is MyPanel Then
            Contenitore.Size = New Size(Contenitore.Controls.Cast(Of Control).Max(Function(o) o.Right) + Margine, Contenitore.Controls.Cast(Of Control).Max(Function(o) o.Bottom) + Margine)
        End If
    End Sub

    ''' <summary>
    ''' Shows each column of the grid in its Split, with its caption, Width and Locked, when Visibile,
    ''' and hides it in the other splits; the grid is as wide as its shown columns, but no wider than a
    ''' report grid, 93 % of the screen width (past that its columns scroll), and MaxRow rows high.
    ''' </summary>
    Private Sub DisponiGriglia(Griglia As MyDataGrid)
        Dim Larghezza As Integer = SystemInformation.VerticalScrollBarWidth + 2
        For Each Colonna As C1DataColumn In Griglia.Columns
            If Not (TypeOf Colonna Is MyDataGridNumericColumn OrElse TypeOf Colonna Is MyDataGridTextColumn) Then Continue For
            Dim Obj As Object = Colonna
            If Obj.IndiceDescrizione > 0 Then Colonna.Caption = DescrizioniInLingua(Obj.IndiceDescrizione)
            For I As Integer = 0 To Griglia.Splits.Count - 1
                With Griglia.Splits(I).DisplayColumns(Colonna)
                    .Visible = Obj.Visibile AndAlso Obj.Split = I
                    If .Visible Then
                        .Width = Obj.Width
                        .Locked = Obj.Locked
                        If TypeOf Colonna Is MyDataGridNumericColumn Then .Style.HorizontalAlignment = AlignHorzEnum.Far
                        Larghezza += .Width
                    End If
                End With
            Next
        Next
        Griglia.Width = Math.Min(Larghezza, CInt(My.Computer.Screen.Bounds.Width * 0.93))
        Griglia.Height = MyObjDefinition.HeightStd.GridCaption * 3 + Griglia.MaxRow * MyObjDefinition.HeightStd.GridRiga
    End Sub

    Private Function Mesi() As List(Of MeseClass)
        Dim Cultura As New CultureInfo(If(CurrentOptions.LinguaUtente = "ITALIANO", "it-IT", "en-GB"))
        Return Enumerable.Range(1, 12).Select(Function(Mese) New MeseClass With {.ID = Mese, .Descrizione = Cultura.TextInfo.ToTitleCase(Cultura.DateTimeFormat.GetMonthName(Mese))}).ToList
    End Function
End Class

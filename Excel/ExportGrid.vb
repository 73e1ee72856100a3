''' <summary>
''' Dialog that exports a grid to an .xlsx file as it is shown: the visible columns in split order with
''' their captions, then the rows of the bound view in their order. With HasImmediateRun it asks for the
''' file as soon as it is shown, otherwise when its button is pressed; then it closes. Cancelling the
''' save writes nothing.
''' </summary>
Public Class ExportGrid
    Inherits MyForm

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
    Public Property GridToExport As C1TrueDBGrid
    Public Property HasImmediateRun As Boolean

    Private ReadOnly btnEsporta As New MyButton(2)

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load
        ConfigurazioniSoftware.DefinizioneObjStd(Me, String.Empty)
        Text = ConfigurazioniSoftware.DescrizioniInLingua(749)
        With btnEsporta
            .IndiceDescrizione = 749
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        AddHandler btnEsporta.Click, AddressOf Esporta
        Controls.Add(btnEsporta)
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)
        ClientSize = New Size(btnEsporta.Right + btnEsporta.Left, btnEsporta.Bottom + btnEsporta.Top)
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    Private Sub Form_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If HasImmediateRun Then Esporta()
    End Sub

    Private Sub Esporta()
        Using Dialogo As New SaveFileDialog With {.Filter = "Excel (*.xlsx)|*.xlsx", .DefaultExt = "xlsx", .AddExtension = True}
            If Dialogo.ShowDialog(Me) = DialogResult.OK Then
                Dim Vista As DataView = GridToExport.DataSource
                Using Cartella As New XLWorkbook
                    Dim Foglio As IXLWorksheet = Cartella.Worksheets.Add("Export")
                    Dim NumeroColonna As Integer = 0
                    For Each Parte As Split In GridToExport.Splits.Where(Function(s) s.SplitSize <> 0)
                        For Each Visualizzata As C1DisplayColumn In Parte.DisplayColumns.Where(Function(d) d.Visible)
                            NumeroColonna += 1
                            Foglio.Cell(1, NumeroColonna).SetValue((Parte.Caption & " " & Visualizzata.DataColumn.Caption).Trim)
                            For NumeroRiga As Integer = 0 To If(Vista Is Nothing, 0, Vista.Count) - 1
                                Dim Valore As Object = Vista(NumeroRiga)(Visualizzata.DataColumn.DataField)
                                With Foglio.Cell(NumeroRiga + 2, NumeroColonna)
                                    If TypeOf Valore Is String Then
                                        .SetValue(CStr(Valore))
                                    ElseIf Valore IsNot DBNull.Value Then
                                        .SetValue(CDbl(Valore))
                                        .Style.NumberFormat.Format = Visualizzata.DataColumn.NumberFormat
                                    End If
                                End With
                            Next
                        Next
                    Next
                    Cartella.SaveAs(Dialogo.FileName)
                End Using
            End If
        End Using
        Close()
    End Sub
End Class

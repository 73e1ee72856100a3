''' <summary>
''' Jobs 9 and 10 on both forms: F1 and the HELP button open the help at the topic of the user's
''' language, Enter moves to the next field, Annulla closes.
''' </summary>
Public Class ModuloTest
    <Theory>
    <InlineData("TotaliDipendente", "Dipendente", "ITALIANO", "Stampe Periodiche")>
    <InlineData("TotaliGiornalieri", "ORARI", "ENGLISH", "Regular Printing")>
    Public Sub Help_OpensTheTopicOfTheUserLanguage(Report As String, Modo As String, Lingua As String, Argomento As String)
        ' Under Mono, Help.ShowHelp runs the viewer named in MONO_HELP_VIEWER: here a script that records its argument.
        Dim Visore As String = IO.Path.Combine(IO.Path.GetTempPath(), $"visore-{Guid.NewGuid}.sh")
        IO.File.WriteAllText(Visore, "#!/bin/sh" & vbLf & "printf '%s\n' ""$1"" >> ""$0.log""" & vbLf)
        Process.Start("chmod", $"+x ""{Visore}""").WaitForExit()
        Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", Visore)
        Using Modulo As Form = Apri(Report, Modo, Lingua)
            Digita(Modulo, "key F1", Function() IO.File.Exists(Visore & ".log"))
            Premi(Trova(Of MyToolBar)(Modulo).Single, "HELP")
            Digita(Modulo, "sleep 0", Function() IO.File.ReadAllLines(Visore & ".log").Length = 2)
            Dim Pagina As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Help.htm")
            Assert.Equal({$"{Pagina}::/{Argomento}", $"{Pagina}::/{Argomento}"}, IO.File.ReadAllLines(Visore & ".log"))
            Assert.Contains($"name=""{Argomento}""", IO.File.ReadAllText(Pagina))
        End Using
    End Sub

    <Theory>
    <InlineData("TotaliDipendente", "Commessa")>
    <InlineData("TotaliGiornalieri", "COMMESSE")>
    Public Sub Enter_MovesToTheNextField(Report As String, Modo As String)
        Using Modulo As Form = Apri(Report, Modo)
            Dim Primo As MyComboBox = Trova(Of MyComboBox)(Modulo).First
            Digita(Primo, "key Return", Function() Not Primo.Focused)
            Assert.False(Primo.Focused)
            Assert.True(Trova(Of Control)(Modulo).Single(Function(c) c.Focused).TabIndex > Primo.TabIndex)
        End Using
    End Sub

    <Theory>
    <InlineData("TotaliDipendente", "DipendenteCommessa")>
    <InlineData("TotaliGiornalieri", "ORARI")>
    Public Sub Annulla_ClosesTheForm(Report As String, Modo As String)
        Dim Modulo As Form = Apri(Report, Modo)
        Clicca(Modulo, "Chiudi")
        Assert.True(Modulo.IsDisposed)
    End Sub
End Class

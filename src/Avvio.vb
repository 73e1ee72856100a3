''' <summary>
''' The start: "StampePeriodiche.exe TotaliDipendente Dipendente|Commessa|DipendenteCommessa|
''' CostiRicaviDipendente|CostiRicaviCommessa" or "StampePeriodiche.exe TotaliGiornalieri COMMESSE|ORARI"
''' opens that report in that mode, with the connection string and the user's language of App.config.
''' </summary>
Public Module Avvio
    Public Sub Main(Argomenti As String())
        Application.EnableVisualStyles()
        Application.Run(CreaForm(Argomenti, New ConfigurazioniSoftware(ConfigurationManager.ConnectionStrings("StampePeriodiche").ConnectionString, ConfigurationManager.AppSettings("LinguaUtente"))))
    End Sub

    Public Function CreaForm(Argomenti As String(), ConfigurazioniSoftware As ConfigurazioniSoftware) As Form
        If Argomenti(0) = "TotaliGiornalieri" Then
            Return New TotaliGiornalieri With {.ConfigurazioniSoftware = ConfigurazioniSoftware, .TipoStampa = Argomenti(1)}
        End If
        Return New TotaliDipendente With {.ConfigurazioniSoftware = ConfigurazioniSoftware, .TipoVisualizzazione = [Enum].Parse(GetType(TipoVisualizzazioneEnum), Argomenti(1))}
    End Function
End Module

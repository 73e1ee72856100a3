''' <summary>
''' Members are implicitly numbered 0 to 4 in declaration order.
''' </summary>
Public Enum TipoVisualizzazioneEnum
    ''' <summary>
    ''' Being 0, this is the default value of an unassigned variable.
    ''' </summary>
    Dipendente
    Commessa
    DipendenteCommessa
    CostiRicaviDipendente
    CostiRicaviCommessa
End Enum

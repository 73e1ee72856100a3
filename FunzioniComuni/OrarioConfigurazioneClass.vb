''' <summary>A schedule (table orari); Codice -99 stands for every schedule.</summary>
Public Class OrarioConfigurazioneClass
    Public Property Codice As Integer
    Public Property Descrizione As String
    ''' <summary>The colours of the schedule's cells, as integer ARGB values in text.</summary>
    Public Property ColoreSfondo As String
    Public Property ColoreTesto As String
    ''' <summary>True where the schedule is counted in days rather than hours and minutes.</summary>
    Public Property HasGiorniDefinition As Boolean
End Class

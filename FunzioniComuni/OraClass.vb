''' <summary>A time record (table ore): the time an employee worked on a day, in a schedule and on a job.</summary>
Public Class OraClass
    Public Property Data As Date
    Public Property Dipendente As Integer
    ''' <summary>The job; 0 for none.</summary>
    Public Property Commessa As Integer
    Public Property CodiceOrario As Integer
    Public Property Ore As Integer
    Public Property Minuti As Integer
    Public Property Giorni As Double
    Public Property Costo As Double
    Public Property Ricavo As Double

    ''' <summary>The day of the month.</summary>
    Public ReadOnly Property Giorno As Integer
        Get
            Return Data.Day
        End Get
    End Property
End Class

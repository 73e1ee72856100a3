''' <summary>The sums of the time records of one schedule (Ore.GetTotaliForDipendenteCommessa).</summary>
Public Class OrariTotaliClass
    Public Property Giorni As Double
    Public Property Ore As Integer
    ''' <summary>The minutes as summed, not carried into hours.</summary>
    Public Property Minuti As Integer
    Public Property Costo As Double
    Public Property Ricavo As Double
End Class

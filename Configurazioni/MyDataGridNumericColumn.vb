''' <summary>
''' Numeric grid column, shown right-aligned in its Split with its Width when Visibile, hidden in the
''' other splits; its caption is the description IndiceDescrizione in the user's language.
''' </summary>
Public Class MyDataGridNumericColumn
    Inherits C1DataColumn

    Public Property IndiceDescrizione As Integer
    Public Property Width As Integer
    Public Property Split As Integer
    Public Property Visibile As Boolean = True
    Public Property Locked As Boolean
End Class

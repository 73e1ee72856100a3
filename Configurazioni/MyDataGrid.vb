''' <summary>
''' The suite's grid: the standard layout shows each MyDataGridNumericColumn/MyDataGridTextColumn in
''' its Split and sizes the grid from its shown columns and MaxRow rows.
''' </summary>
Public Class MyDataGrid
    Inherits C1TrueDBGrid
    Implements IMyObj

    Public Property PosizioneRiga As Integer Implements IMyObj.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyObj.PosizioneColonna
    Public Property MaxRow As Integer
End Class

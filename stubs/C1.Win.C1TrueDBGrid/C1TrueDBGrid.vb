' Stand-in for ComponentOne True DBGrid, which no registry serves here: a small working grid built on a
' DataGridView that it holds, with only the members that the program calls. Splits stand left to right;
' each split holds a display column for every data column, hidden until code shows it.

Public Enum AlignHorzEnum
    General
    Near
    Center
    Far
End Enum

Public Enum SizeModeEnum
    Scalable
    Exact
    NumberOfColumns
End Enum

Public Enum ScrollBarStyleEnum
    Automatic
    None
    Always
End Enum

Public Enum MarqueeEnum
    DottedCellBorder
    HighlightRow
End Enum

Public Class Style
    Public Property HorizontalAlignment As AlignHorzEnum
    Public Property ForeColor As Color
    Public Property BackColor As Color
End Class

''' <summary>
''' The scroll bar Style is only stored: the shown grid never reads it, unlike the library, where
''' None hides the bar.
''' </summary>
Public Class HBar
    Public Property Style As ScrollBarStyleEnum
End Class

Public Class VBar
    Inherits HBar
End Class

Public Class C1DataColumn
    Public Property DataField As String = String.Empty
    Public Property Caption As String = String.Empty
    Public Property NumberFormat As String = String.Empty
    Public Property Tag As Object
End Class

Public Class C1DisplayColumn
    Public Sub New(DataColumn As C1DataColumn)
        Me.DataColumn = DataColumn
    End Sub
    Public ReadOnly Property DataColumn As C1DataColumn
    Public Property Visible As Boolean
    Public Property Width As Integer = 100
    Public Property Locked As Boolean
    Public Property FetchStyle As Boolean
    Public ReadOnly Property HeadingStyle As New Style
    Public ReadOnly Property Style As New Style
End Class

Public Class C1DisplayColumnCollection
    Inherits Collection(Of C1DisplayColumn)
    Default Public Overloads ReadOnly Property Item(DataColumn As C1DataColumn) As C1DisplayColumn
        Get
            Return Me.First(Function(Colonna) Colonna.DataColumn Is DataColumn)
        End Get
    End Property
    Default Public Overloads ReadOnly Property Item(DataField As String) As C1DisplayColumn
        Get
            Return Me.First(Function(Colonna) Colonna.DataColumn.DataField = DataField)
        End Get
    End Property
End Class

Public Class Split
    Public Property Caption As String = String.Empty
    Public ReadOnly Property CaptionStyle As New Style
    Public Property SplitSizeMode As SizeModeEnum
    ''' <summary>0 hides the split; a new split is shown.</summary>
    Public Property SplitSize As Integer = 1
    Public ReadOnly Property HScrollBar As New HBar
    Public ReadOnly Property VScrollBar As New VBar
    Public Property MarqueeStyle As MarqueeEnum
    Public Property ColumnCaptionHeight As Integer
    Public Property CaptionHeight As Integer
    Public ReadOnly Property DisplayColumns As New C1DisplayColumnCollection
End Class

Public Class C1DataColumnCollection
    Inherits Collection(Of C1DataColumn)
    Private ReadOnly Griglia As C1TrueDBGrid
    Friend Sub New(Griglia As C1TrueDBGrid)
        Me.Griglia = Griglia
    End Sub
    ''' <summary>Every split gets a hidden display column for the new data column.</summary>
    Protected Overrides Sub InsertItem(Index As Integer, Colonna As C1DataColumn)
        MyBase.InsertItem(Index, Colonna)
        For Each Parte As Split In Griglia.Splits
            Parte.DisplayColumns.Add(New C1DisplayColumn(Colonna))
        Next
    End Sub
End Class

Public Class FetchCellStyleEventArgs
    Inherits EventArgs
    Public Sub New(Row As Integer, Col As Integer, CellStyle As Style)
        Me.Row = Row
        Me.Col = Col
        Me.CellStyle = CellStyle
    End Sub
    Public ReadOnly Property Row As Integer
    ''' <summary>Index of the cell's column in the grid's Columns.</summary>
    Public ReadOnly Property Col As Integer
    Public ReadOnly Property CellStyle As Style
End Class

Public Class C1TrueDBGrid
    Inherits Control

    Private ReadOnly Vista As New DataGridView With {
        .Dock = DockStyle.Fill,
        .AutoGenerateColumns = False,
        .RowHeadersVisible = False,
        .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False,
        .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
    }
    Private _DataSource As Object

    Public Event FetchCellStyle As EventHandler(Of FetchCellStyleEventArgs)

    Public Sub New()
        Columns = New C1DataColumnCollection(Me)
        Splits.Add(New Split)
        AddHandler Vista.CellFormatting, AddressOf Vista_CellFormatting
        Controls.Add(Vista)
    End Sub

    Public ReadOnly Property Columns As C1DataColumnCollection
    Public ReadOnly Property Splits As New Collection(Of Split)
    ''' <summary>
    ''' AllowColSelect is only stored and changes nothing shown, unlike the library.
    ''' </summary>
    Public Property AllowColSelect As Boolean

    Public Property AllowAddNew As Boolean
        Get
            Return Vista.AllowUserToAddRows
        End Get
        Set(Value As Boolean)
            Vista.AllowUserToAddRows = Value
        End Set
    End Property

    Public Property AllowColMove As Boolean
        Get
            Return Vista.AllowUserToOrderColumns
        End Get
        Set(Value As Boolean)
            Vista.AllowUserToOrderColumns = Value
        End Set
    End Property

    Public Property EditActive As Boolean
        Get
            Return Vista.IsCurrentCellInEditMode
        End Get
        Set(Value As Boolean)
            If Value Then Vista.BeginEdit(True) Else Vista.EndEdit()
        End Set
    End Property

    Public Property DataSource As Object
        Get
            Return _DataSource
        End Get
        Set(Value As Object)
            SetDataBinding(Value, String.Empty, True)
        End Set
    End Property

    ''' <summary>The value of row Row of the bound view in the DataField of column Col.</summary>
    Public ReadOnly Property Item(Row As Integer, Col As Integer) As Object
        Get
            ' The data source must be a DataView here, or the cast throws; the library also reads
            ' rows of other bound sources.
            Return DirectCast(_DataSource, DataView)(Row)(Columns(Col).DataField)
        End Get
    End Property

    ''' <summary>Inserts a split at Index, with a hidden display column for every data column.</summary>
    Public Sub InsertHorizontalSplit(Index As Integer)
        Dim Parte As New Split
        For Each Colonna As C1DataColumn In Columns
            Parte.DisplayColumns.Add(New C1DisplayColumn(Colonna))
        Next
        Splits.Insert(Index, Parte)
    End Sub

    ''' <summary>
    ''' Shows the rows of DataSource: the visible display columns of each split with a SplitSize other
    ''' than 0, left to right, each under its split's caption. The columns always stay those defined in
    ''' code (HoldFields).
    ''' </summary>
    Public Sub SetDataBinding(DataSource As Object, DataMember As String, HoldFields As Boolean)
        ' DataMember is ignored, unlike the library, which binds to that member of DataSource;
        ' splits, captions and widths changed later show only on the next binding.
        Dim Allineamenti() As DataGridViewContentAlignment = {DataGridViewContentAlignment.NotSet, DataGridViewContentAlignment.MiddleLeft, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleRight}
        _DataSource = DataSource
        Vista.DataSource = Nothing
        Vista.Columns.Clear()
        For Each Parte As Split In Splits
            If Parte.SplitSize = 0 Then Continue For
            For Each Visualizzata As C1DisplayColumn In Parte.DisplayColumns
                If Not Visualizzata.Visible Then Continue For
                ' Columns of the first split are frozen while the rest scroll together, unlike the
                ' library, where each split scrolls on its own.
                Dim Colonna As New DataGridViewTextBoxColumn With {
                    .Name = Visualizzata.DataColumn.DataField,
                    .DataPropertyName = Visualizzata.DataColumn.DataField,
                    .HeaderText = If(Parte.Caption.Trim = String.Empty, String.Empty, Parte.Caption & vbLf) & Visualizzata.DataColumn.Caption,
                    .Width = Visualizzata.Width,
                    .ReadOnly = Visualizzata.Locked,
                    .Frozen = Parte Is Splits(0),
                    .SortMode = DataGridViewColumnSortMode.NotSortable,
                    .Tag = Visualizzata
                }
                Colonna.DefaultCellStyle.Format = Visualizzata.DataColumn.NumberFormat
                Colonna.DefaultCellStyle.Alignment = Allineamenti(Visualizzata.Style.HorizontalAlignment)
                Colonna.HeaderCell.Style.Alignment = Allineamenti(If(Visualizzata.HeadingStyle.HorizontalAlignment = AlignHorzEnum.General, Parte.CaptionStyle.HorizontalAlignment, Visualizzata.HeadingStyle.HorizontalAlignment))
                Vista.Columns.Add(Colonna)
            Next
        Next
        ' The headers are as high as the caption with most lines.
        Vista.ColumnHeadersHeight = (Vista.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText.Split(vbLf).Length).DefaultIfEmpty(1).Max) * (Font.Height + 2) + 6
        ' Only the first split's MarqueeStyle is used, for the whole grid, unlike the library,
        ' where each split has its own.
        Vista.SelectionMode = If(Splits(0).MarqueeStyle = MarqueeEnum.HighlightRow, DataGridViewSelectionMode.FullRowSelect, DataGridViewSelectionMode.CellSelect)
        Vista.DataSource = DataSource
    End Sub

    ''' <summary>Raises FetchCellStyle for each painted cell of a column with FetchStyle and applies its colours.</summary>
    Private Sub Vista_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
        Dim Visualizzata As C1DisplayColumn = Vista.Columns(e.ColumnIndex).Tag
        If Not Visualizzata.FetchStyle Then Return
        Dim Stile As New Style With {.ForeColor = e.CellStyle.ForeColor, .BackColor = e.CellStyle.BackColor}
        RaiseEvent FetchCellStyle(Me, New FetchCellStyleEventArgs(e.RowIndex, Columns.IndexOf(Visualizzata.DataColumn), Stile))
        e.CellStyle.ForeColor = Stile.ForeColor
        e.CellStyle.BackColor = Stile.BackColor
    End Sub
End Class

''' <summary>
''' Tool bar whose ToolTip, a label on it, shows the ToolTipText of the button under the pointer.
''' </summary>
Public Class MyToolBar
    Inherits ToolBar

    Public ReadOnly Property ToolTip As New Label With {.Width = 250, .TextAlign = ContentAlignment.MiddleLeft}

    Public Sub New()
        ShowToolTips = False
        Controls.Add(ToolTip)
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        Dim Bottone As ToolBarButton = Buttons.Cast(Of ToolBarButton).FirstOrDefault(Function(b) b.Rectangle.Contains(e.Location))
        ToolTip.Text = If(Bottone Is Nothing, String.Empty, Bottone.ToolTipText)
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        MyBase.OnMouseLeave(e)
        ToolTip.Text = String.Empty
    End Sub
End Class

''' <summary>
''' Tool bar button whose tool tip is the description IndiceDescrizione in the user's language.
''' </summary>
Public Class MyToolBarButton
    Inherits ToolBarButton

    Public Property IndiceDescrizione As Integer
End Class

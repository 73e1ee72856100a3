''' <summary>
''' Standard sizes of the suite's controls, in pixels.
''' </summary>
Public Class MyObjDefinition
    Public Class WidthStd
        Public Const Label As Integer = 110
        Public Const Button As Integer = 90
        Public Const ComboBox As Integer = 120
        Public Const NumericBox As Integer = 60
    End Class

    Public Class HeightStd
        Public Const Oggetto As Integer = 23
        Public Const GridCaption As Integer = 20
        Public Const GridRiga As Integer = 22
    End Class
End Class

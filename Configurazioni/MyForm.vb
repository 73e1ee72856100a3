''' <summary>
''' The form that every form of the suite inherits; ConfigurazioniSoftware.DefinizioneObjStd and
''' ConfigurazioneStandardOggetti give it its standard look and layout.
''' </summary>
Public Class MyForm
    Inherits Form
End Class

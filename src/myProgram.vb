''' <summary>
''' Holds the short name, display name and version text shared by the form.
''' </summary>
Module myProgram
    Public version As String = "v0.1"
    Public name As String = "bubblecrusher"
    Public longname As String = "BelbeNo's Bubble Crusher"
End Module

''' <summary>
''' Holds one shared application path string, reachable from any module.
''' </summary>
Module Vars
    Public AppPath As String

End Module

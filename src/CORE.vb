''' <summary>
''' Holds one process-wide flag, SHOW_INFO, readable and settable from anywhere in the project.
''' </summary>
Module CORE

    Public SHOW_INFO As Boolean

End Module

''' <summary>
''' Declares one shared integer constant for a character width.
''' </summary>
Module gbas_Const
    Public Const gcst_intCharWidth As Integer = 6
End Module

Partial Class FormImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Explicit values keep each member's integer fixed even if members are reordered.
    ''' </summary>
    Private Enum NodeAnz
        Original = 0
        TrimLeft = 1
        FillLeft = 2
    End Enum

End Class

' Stands in for the vButton and vStripsRenderer controls of the commercial VIBlend WinForms suite
' (outside code that can't be had here): a plain button and the standard look of menu and tool strips.
Namespace VIBlend.WinForms.Controls

    Public Class vButton
        Inherits Button
    End Class

    Public Class vStripsRenderer
        Inherits ToolStripProfessionalRenderer
    End Class

End Namespace

' Stands in for the licence check and the fill styles of the commercial VIBlend WinForms suite
' (outside code that can't be had here). The stand-in holds no key and accepts none: ValidateLicense
' always refuses, so callers take their licence-error path.
Namespace VIBlend.Utilities

    Public Class Licensing
        Public Shared Property LicenseContent As String = ""

        Public Shared Function ValidateLicense(ByVal control As Control) As Boolean
            Return False
        End Function
    End Class

    ' A solid background colour.
    Public Class FillStyleSolid
        Inherits VIBlend.WinForms.Utilities.FillStyle
        Private ReadOnly mColor As Color

        Public Sub New(ByVal color As Color)
            mColor = color
        End Sub

        Friend Overrides Sub Fill(ByVal g As Graphics, ByVal r As Rectangle)
            Using b As New SolidBrush(mColor)
                g.FillRectangle(b, r)
            End Using
        End Sub
    End Class

    Public Enum VIBLEND_THEME
        STANDARD = 0
    End Enum

End Namespace

Namespace VIBlend.WinForms.Utilities

    ' How a cell background is filled.
    Public MustInherit Class FillStyle
        Friend MustOverride Sub Fill(ByVal g As Graphics, ByVal r As Rectangle)
    End Class

End Namespace

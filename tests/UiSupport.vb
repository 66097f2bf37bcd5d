' Answers the windows a test opens, as a user would: a WinForms timer on the test's thread looks each
' tick for a shown form whose title starts with the given text (message boxes and dialogs are forms
' too; the program's own MsgBoxes, like the licence box, are titled "NGMScan" here), lets the test fill
' it, then clicks its button with the given text.
Friend Module UiSupport

    ' Starts the clicker; Dispose the returned timer when the test no longer expects the window.
    Friend Function Answer(ByVal title As String, Optional ByVal button As String = "OK", Optional ByVal fill As Action(Of Form) = Nothing) As Timer
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                   If f.Visible AndAlso f.Text.StartsWith(title) Then
                                       If fill IsNot Nothing Then fill(f)
                                       Dim b As Button = FindButton(f, button)
                                       If b IsNot Nothing Then b.PerformClick()
                                   End If
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    Private Function FindButton(ByVal parent As Control, ByVal text As String) As Button
        For Each c As Control In parent.Controls
            If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = text Then Return c
            Dim b As Button = FindButton(c, text)
            If b IsNot Nothing Then Return b
        Next
        Return Nothing
    End Function

End Module

''' <summary>
''' Shows itself when WaitToClose is called, then starts Timer1, whose ticks are handled by
''' Timer1_Tick.
''' </summary>
Public Class frmShutDown


    Public Sub WaitToClose(ByVal ScanNumber As Integer)
        Show()
        Timer1.Start()

    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

    End Sub

End Class

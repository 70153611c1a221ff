''' <summary>
''' Closes the window when Button1 is clicked; no other behaviour is defined here.
''' </summary>
Public Class About_Netist

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

End Class

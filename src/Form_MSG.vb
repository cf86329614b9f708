Public Class Form_MSG
    Dim time_counter As Integer

    Private Sub Form_MSG_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        time_counter = 0

        Timer1.Start()

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        ' Ticks show 45 down to 0; the tick showing 0 also makes the count 46, closing the form.
        If time_counter < 46 Then
            Label2.Text = (45 - time_counter).ToString
            time_counter = time_counter + 1
            Timer1.Start()
        End If

        If time_counter = 46 Then
            Me.Close()
        End If

    End Sub

End Class

''' <summary>
''' The Conector window: the on-screen log and the labels c_ExecutaWS reads and writes. The
''' connector loop starts once the window is shown, because the labels read visible only then.
''' </summary>
Public Class f_ConectorLog

    Private _varConector As c_ExecutaWS

    Private Sub f_ConectorLog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LblVersao.Text = My.Application.Info.Version.ToString
    End Sub

    Private Sub f_ConectorLog_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        _varConector = New c_ExecutaWS
        _varConector.ExecutaWS()
    End Sub

    ''' <summary>
    ''' Pause shows LblParado, which ends the loop on its next pass; resume hides it and starts the
    ''' loop again.
    ''' </summary>
    Private Sub cmdPausa_Click(sender As Object, e As EventArgs) Handles cmdPausa.Click
        If LblParado.Visible Then
            LblParado.Visible = False
            cmdPausa.Text = "Pausar"
            _varConector.ExecutaWS()
        Else
            LblParado.Visible = True
            cmdPausa.Text = "Continuar"
        End If
    End Sub

    ''' <summary>
    ''' Closing the window ends the program, as the Fechar command does, so no loop goes on
    ''' behind it.
    ''' </summary>
    Private Sub f_ConectorLog_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        End
    End Sub

End Class

Namespace My

    ''' <summary>
    ''' The program starts with the Conector window as its main form.
    ''' </summary>
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.ZendaRia.f_ConectorLog
        End Sub

    End Class

End Namespace

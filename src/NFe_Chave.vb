''' <summary>
''' Access key of a fiscal document and the password of its document-view link.
''' Rule of Calcula_Senha: the key's 44 digits are read as four groups of 11; the password is the
''' sum of each group's digits, each sum written with two digits, in group order (8 digits).
''' </summary>
Public Class NFe_Chave

    Private _varChave As String

    Sub New(varChave As String)
        _varChave = cFuncoes.cFormat.Somente_Numero(varChave, "")
    End Sub

    Public Function Calcula_Senha() As String
        Dim varSenha As String = ""
        For varGrupo = 0 To 3
            Dim varSoma As Integer = 0
            For Each c As Char In Mid(_varChave, varGrupo * 11 + 1, 11)
                varSoma += Val(c)
            Next
            varSenha &= varSoma.ToString("00")
        Next
        Return varSenha
    End Function

End Class

''' <summary>
''' Row result codes Novo, Existe and Erro, stored as 0, 1 and 9.
''' </summary>
Public Enum vRowRet
    Novo = 0
    Existe = 1
    Erro = 9
End Enum

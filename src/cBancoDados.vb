''' <summary>
''' Data connection object of the global variables (mVariaveisG); the data work itself is done by
''' the BancoDados module.
''' </summary>
Public Class cBancoDados
End Class

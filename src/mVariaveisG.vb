''' <summary>
''' Holds process-wide state shared across the program: three cBancoDados holders, version and
''' terminal strings, emitter data, and a store code that starts as 000001.
''' </summary>
Module mVariaveisG

    Public vgADOComLoc As cBancoDados
    Public vgADOComLoc2 As cBancoDados
    Public vgADOComWeb As cBancoDados

    Public vgVersaoNome As String = ""
    Public vgVersaoBuild As String = ""
    Public vgEmpresaDados As NFeEmitente
    Public varServidorWebBool As Boolean
    Public vgNTerminal As String = ""

    Public vgEmpresaCodigo As String = "000001"

    Public vgConectorDestino As String = ""

End Module

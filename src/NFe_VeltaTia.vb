''' <summary>
''' An authorized NF-e/NFC-e (SEFAZ layout nfeProc/NFe/infNFe) and the connector that sends,
''' queries and cancels it. LeiaXML fills the fields; a missing tag leaves its field empty.
''' </summary>
Public Class NFe_VeltaTia

    Public NFeIDE As New NFeIDE
    Public NFeEmitente As New NFeEmitente
    Public NFeDestinatario As New NFeDestinatario
    Public NFeTotalizador As New NFeTotalizador
    Public Conector As New c_Conector

    ''' <summary>
    ''' With an empty path, reads the document the connector received (Retorno_DocumentoXML).
    ''' </summary>
    Public Sub LeiaXML(varArquivoXML As String)
        Dim varDoc As XDocument
        If varArquivoXML = "" Then varDoc = Conector.Retorno_DocumentoXML Else varDoc = XDocument.Load(varArquivoXML)

        Dim varInf = Elemento(varDoc.Root, "infNFe")
        NFeIDE.ChaveDocumento = Replace(If(varInf?.Attribute("Id")?.Value, ""), "NFe", "")
        If NFeIDE.ChaveDocumento = "" Then NFeIDE.ChaveDocumento = Texto(varDoc.Root, "protNFe", "infProt", "chNFe")
        NFeIDE.NumeroNFe = Texto(varInf, "ide", "nNF")
        NFeIDE.DataHoraEmissao = Texto(varInf, "ide", "dhEmi")
        NFeEmitente.Nome = Texto(varInf, "emit", "xNome")
        NFeDestinatario.Nome = Texto(varInf, "dest", "xNome")
        NFeDestinatario.E_mail = Texto(varInf, "dest", "email")
        NFeTotalizador.ValorTotalNota = Texto(varInf, "total", "ICMSTot", "vNF")
    End Sub

    ''' <summary>
    ''' First descendant with that local name (any namespace), or Nothing.
    ''' </summary>
    Private Shared Function Elemento(varPai As XElement, varNome As String) As XElement
        If varPai Is Nothing Then Return Nothing
        Return varPai.Descendants().FirstOrDefault(Function(e) e.Name.LocalName = varNome)
    End Function

    Private Shared Function Texto(varPai As XElement, ParamArray varCaminho() As String) As String
        For Each varNome In varCaminho
            If varPai Is Nothing Then Exit For
            varPai = varPai.Elements().FirstOrDefault(Function(e) e.Name.LocalName = varNome)
        Next
        If varPai Is Nothing Then Return ""
        Return varPai.Value
    End Function

End Class

Public Class NFeIDE
    Public ChaveDocumento As String = ""
    Public NumeroNFe As String = ""
    Public DataHoraEmissao As String = ""
End Class

''' <summary>
''' Issuer of a document; also the company data of the global variables (vgEmpresaDados).
''' </summary>
Public Class NFeEmitente
    Public Nome As String = ""
End Class

Public Class NFeDestinatario
    Public Nome As String = ""
    Public E_mail As String = ""
End Class

Public Class NFeTotalizador
    Public ValorTotalNota As String = ""
End Class

''' <summary>
''' Sends a cancellation request to the CalsaRex SOAP client and retries it up to four times, using
''' the access key read from the caller's XML. The caller sets VarXmlDoc and calls CancelaNotaXml.
''' The caller then reads VarSoapRet for the rebuilt reply, or VarCodErro and VarDescErro after a
''' failure. CancelaNotaXml goes through EnviarRequisicao, which turns any exception escaping
''' ExecutaWS into False. All fields live as long as the instance, so error values from an earlier
''' failure are still set after a later success.
''' </summary>
Public Class c_ACBr_Cancelamento

    Private _varXmlDoc As String
    Private _varSoapRet As String
    Private _varCodErro As Integer
    Private _varDescErro As String

    Public Property VarXmlDoc() As String
        Get
            Return _varXmlDoc
        End Get
        Set(value As String)
            _varXmlDoc = value
        End Set
    End Property

    Public ReadOnly Property VarSoapRet() As String
        Get
            Return _varSoapRet
        End Get
    End Property

    Public ReadOnly Property VarCodErro() As Integer
        Get
            Return _varCodErro
        End Get
    End Property

    Public ReadOnly Property VarDescErro() As String
        Get
            Return _varDescErro
        End Get
    End Property


    Public Function CancelaNotaXml() As Boolean
        If EnviarRequisicao() = True Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Any exception escaping ExecutaWS ends here as False without setting VarCodErro or
    ''' VarDescErro. Examples are a malformed VarXmlDoc rejected by LoadXml or an Open that throws
    ''' before the inner Try.
    ''' </summary>
    Private Function EnviarRequisicao() As Boolean
        Try

            ''--envia requisição de cancelamento

            If ExecutaWS() = False Then
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Public Function ExecutaWS() As Boolean
        Dim varXmlDocument As New Xml.XmlDocument
        varXmlDocument.XmlResolver = Nothing
        varXmlDocument.LoadXml(_varXmlDoc)
        c_ExecutaWS.GeraLogWS("Leu XML Cancel")

        ' Only the inner text of the DocChaAcesso node returned by AFuncoes.XML_SelectNode is
        ' sent, not the whole document.
        Dim varChave As String = AFuncoes.XML_SelectNode(varXmlDocument, "DocChaAcesso").InnerText

        ''-- loop para verificar se ha algum erro de comunicação
        For v_count = 1 To 4

            ' Each attempt waits 250 ms first, and each failed attempt waits another 500 ms, so
            ' four failures add 4 x 750 = 3000 ms of waiting on top of the calls themselves.
            AFuncoes.TempoMilisec(250, True) ''--espera um pouco

            Dim cCancelaChave As New CalsaRex.CalsaRexSoapClient


            c_ExecutaWS.GeraLogWS("T : " & v_count)

            cCancelaChave.Open()

            c_ExecutaWS.GeraLogWS("To : " & v_count)

            Try
                Dim varSoapResult As Xml.XmlNode

                varSoapResult = cCancelaChave.CancelaNFe_Chave(varChave)

                ' The reply is rebuilt as the node's name wrapped around its inner XML, so
                ' attributes on the root element are not kept. An empty node named retorno gives
                ' exactly <retorno></retorno>.
                _varSoapRet = "<" & varSoapResult.Name & ">" & varSoapResult.InnerXml & "</" & varSoapResult.Name & ">"

                ' An empty retorno counts as a communication failure. The channel is aborted and
                ' Continue For skips the cleanup block below, which is why this branch has its own
                ' 500 ms pause. That reply stays in VarSoapRet.
                If _varSoapRet = "" Or _varSoapRet = "<retorno></retorno>" Then ' '--erro de comunicação com ACBR
                    c_ExecutaWS.GeraLogWS("Retorno AC : 'v'")
                    AFuncoes.TempoMilisec(500, True)
                    cCancelaChave.Abort()
                    Continue For
                Else

                    c_ExecutaWS.GeraLogWS("Retorno : " & Mid(_varSoapRet, 1, 50))

                    cCancelaChave.Close()
                    Return True ''--sai da função
                End If

            Catch ex As Exception ''--erro de comunicação no envio
                ' The exception is only logged, trimmed to its first 50 characters. Exit Try falls
                ' through to the cleanup and then to the next attempt.
                c_ExecutaWS.GeraLogWS("Err AC : " & Mid(ex.Message, 1, 50))
                Exit Try
            End Try

            ' Cleanup errors are swallowed, so a faulted channel cannot stop the remaining
            ' attempts.
            Try
                cCancelaChave.Abort()
                cCancelaChave.Close()
                cCancelaChave = Nothing
            Catch ex As Exception

            End Try
            AFuncoes.TempoMilisec(500, True) ''--espera um pouco

        Next

        ' This point is reached only when every attempt fails. VarSoapRet keeps whatever the last
        ' attempt assigned, if any.
        c_ExecutaWS.GeraLogWS("comunicação AC")
        _varCodErro = 999
        _varDescErro = "comunicação AC"
        Return False


    End Function

End Class

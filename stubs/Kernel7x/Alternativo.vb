' Stand-in for the Henry 7x SDK (Kernel7x): class Alternativo, the cards (terminals) and their events.
Public Class Alternativo

    Public Event OnExistOff(ByVal pThreadIndex As Integer, ByVal pCount As Integer, ByVal pNumRel As Byte)
    Public Event OnRegistro(ByVal pThreadIndex As Integer)
    Public Event OnStatus(ByVal pThreadIndex As Integer, ByVal pDeviceID As Integer, ByVal pStatus As Integer)
    Public Event OnColetaEventos(ByVal pThreadIndex As Integer, ByVal pResultado As Boolean, ByVal pQtdeRegColetados As Integer, ByVal pPathAFD As String)

    Public Sub SetSecurityLevel(ByVal pNivel As Byte)
        Throw New NotImplementedException()
    End Sub

    Public Function AdicionaCardSerial(ByVal pCodigo As Byte, ByVal pPorta As String, ByVal pVelocidade As Integer, ByVal pIp7x As Boolean, ByVal pModo As Integer) As Integer
        Throw New NotImplementedException()
    End Function

    Public Function AdicionaCardSerial485(ByVal pCodigo As Byte, ByVal pPorta As String, ByVal pVelocidade As Integer, ByVal pIp7x As Boolean, ByVal pModo As Integer) As Integer
        Throw New NotImplementedException()
    End Function

    Public Function AdicionaCardTcpIp(ByVal pIp As String, ByVal pMascara As String, ByVal pPorta As Integer, ByVal pIp7x As Boolean, ByVal pModo As Integer) As Integer
        Throw New NotImplementedException()
    End Function

    Public Function AdicionaCardGPRS(ByVal pIp7x As Boolean, ByVal pPorta As Integer, ByVal pModo As SModoComunicacao) As Integer
        Throw New NotImplementedException()
    End Function

    Public Sub SetConectado(ByVal pThreadIndex As Integer, ByVal pConectado As Boolean)
        Throw New NotImplementedException()
    End Sub

    Public Function RemoveCard(ByVal pThreadIndex As Integer) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function ThreadLastError(ByVal pThreadIndex As Integer) As Integer
        Throw New NotImplementedException()
    End Function

    Public Sub BeginLargeTransfer(ByVal pThreadIndex As Integer)
        Throw New NotImplementedException()
    End Sub

    Public Sub EndLargeTransfer(ByVal pThreadIndex As Integer)
        Throw New NotImplementedException()
    End Sub

    Public Function RecebeQtRegistros(ByVal pThreadIndex As Integer) As Integer
        Throw New NotImplementedException()
    End Function

    Public Function RecebePacote(ByVal pThreadIndex As Integer) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function QuantRegsColetados(ByVal pThreadIndex As Integer) As Integer
        Throw New NotImplementedException()
    End Function

    Public Sub RegistroOff(ByVal pThreadIndex As Integer, ByRef pCodigo As Byte, ByRef pFuncao As Byte, ByRef pCracha As String, ByRef pData As Date, ByRef pFlag As SFlagRegistro, ByRef pSaida As Boolean, ByRef pMaster As Boolean, ByRef pRelogio As Boolean, ByRef pNegado As Boolean, ByRef pFonte As SFonteEntrada, ByRef pTipoNegado As STipoNegado)
        Throw New NotImplementedException()
    End Sub

    Public Sub RegistroOn(ByVal pThreadIndex As Integer, ByRef pCodigo As Byte, ByRef pFuncao As Byte, ByRef pCracha As String, ByRef pData As Date, ByRef pFlag As SFlagRegistro, ByRef pSaida As Boolean, ByRef pMaster As Boolean, ByRef pRelogio As Boolean, ByRef pNegado As Boolean, ByRef pFonte As SFonteEntrada, ByRef pTipoNegado As STipoNegado)
        Throw New NotImplementedException()
    End Sub

    Public Function ApagaUltimoPacote(ByVal pThreadIndex As Integer) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Sub RespostaOn(ByVal pThreadIndex As Integer, ByVal pAcesso As SAcessoOnline, ByVal pMensagem As String, ByVal pTempo As Integer)
        Throw New NotImplementedException()
    End Sub

    Public Function EnviaDataHora(ByVal pThreadIndex As Integer, ByVal pDataHora As Date) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Sub Add_ItemAcesso(ByVal pThreadIndex As Integer, ByVal pMatricula As String, ByVal pHorario As Integer, ByVal pVerificacao As SAcessoOffline, ByVal pValidadeInicio As Date, ByVal pValidadeFim As Date, ByVal pUsarValidade As Boolean, ByVal pReservado1 As Boolean, ByVal pReservado2 As Boolean, ByVal pReservado3 As Boolean, ByVal pVerificarDigital As Boolean, ByVal pMaster As Boolean, ByVal pVisitante As Boolean)
        Throw New NotImplementedException()
    End Sub

    Public Sub Add_Periodo(ByVal pThreadIndex As Integer, ByVal pHorario As Date, ByVal pTolerancia As Byte, ByVal pDomingo As Boolean, ByVal pSegunda As Boolean, ByVal pTerca As Boolean, ByVal pQuarta As Boolean, ByVal pQuinta As Boolean, ByVal pSexta As Boolean, ByVal pSabado As Boolean, ByVal pFeriado As Boolean)
        Throw New NotImplementedException()
    End Sub

    Public Sub Add_Horario(ByVal pThreadIndex As Integer, ByVal pPeriodos As String, ByRef pNumero As Integer)
        Throw New NotImplementedException()
    End Sub

    Public Function EnviaListaAcesso(ByVal pThreadIndex As Integer) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function EnviaPeriodos(ByVal pThreadIndex As Integer) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function EnviaHorarios(ByVal pThreadIndex As Integer) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Sub Add_Acionamento(ByVal pThreadIndex As Integer, ByVal pHorario As Date, ByVal pTempo As Byte, ByVal pDomingo As Boolean, ByVal pSegunda As Boolean, ByVal pTerca As Boolean, ByVal pQuarta As Boolean, ByVal pQuinta As Boolean, ByVal pSexta As Boolean, ByVal pSabado As Boolean, ByVal pFeriado As Boolean)
        Throw New NotImplementedException()
    End Sub

    Public Function EnviaAcionamentos(ByVal pThreadIndex As Integer) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Sub Add_Feriado(ByVal pThreadIndex As Integer, ByVal pData As Date)
        Throw New NotImplementedException()
    End Sub

    Public Function EnviaFeriados(ByVal pThreadIndex As Integer) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Sub Add_MsgEspec(ByVal pThreadIndex As Integer, ByVal pEstilo As SMsgEstilo, ByVal pTempo As Byte, ByVal pLinha1 As String, ByVal pLinha2 As String, ByVal pMatriculas As String, ByVal pData As Date, ByVal pTodosDias As Boolean)
        Throw New NotImplementedException()
    End Sub

    Public Function EnviaMsgsEspecificas(ByVal pThreadIndex As Integer) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Sub Add_Funcao(ByVal pThreadIndex As Integer, ByVal pAtivar As Boolean, ByVal pLiberarAcesso As Boolean, ByVal pMensagem As String, ByVal pTempo As Byte)
        Throw New NotImplementedException()
    End Sub

    Public Function EnviaFuncoes(ByVal pThreadIndex As Integer) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Sub Bio_DropTemplates()
        Throw New NotImplementedException()
    End Sub

    Public Function Bio_CarregaTemplate(ByVal pTemplate As String) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function Bio_UsuariosQuant(ByVal pThreadIndex As Integer) As Integer
        Throw New NotImplementedException()
    End Function

    Public Function Bio_RecListaUsuarios(ByVal pThreadIndex As Integer) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Sub Bio_GetUsuario(ByVal pThreadIndex As Integer, ByRef pNC As String, ByRef pNI As String, ByRef pDedo As Byte, ByRef pMaster As Boolean)
        Throw New NotImplementedException()
    End Sub

    Public Function Bio_DelTemplateTodas(ByVal pThreadIndex As Integer) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function Bio_DelTemplate(ByVal pThreadIndex As Integer, ByVal pCodigo As String, ByVal pConfirmar As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function Bio_RecTemplate(ByVal pThreadIndex As Integer, ByVal pCodigo As String) As String
        Throw New NotImplementedException()
    End Function

    Public Function Bio_UsuarioExiste(ByVal pThreadIndex As Integer, ByVal pCodigo As String) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function Bio_UsuariosQuantLivre(ByVal pThreadIndex As Integer) As Integer
        Throw New NotImplementedException()
    End Function

    Public Function Bio_EnvTemplate(ByVal pThreadIndex As Integer, ByVal pTemplate As String) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function EnviaDadosEmpregador(ByVal pThreadIndex As Integer, ByVal pRazaoSocial As String, ByVal pLocal As String, ByVal pDocumento As String, ByVal pCei As String, ByVal pTipo As SIdEmpregador) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function EnviaUsuarioEquipamento(ByVal pThreadIndex As Integer, ByVal pMatriculas As String, ByVal pPis As String, ByVal pNome As String, ByVal pVerificarDigital As Boolean, ByVal pOperacao As SOperacaoUsuarioEquipamento) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function RecebeListaUsuarioEquipamento(ByVal pThreadIndex As Integer) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Sub Rec_UsuarioEquipamento(ByVal pThreadIndex As Integer, ByRef pMatriculas As String, ByRef pPis As String, ByRef pNome As String, ByRef pVerificarDigital As Boolean, ByRef pOperacao As SOperacaoUsuarioEquipamento, ByRef pFuncionario As Boolean)
        Throw New NotImplementedException()
    End Sub

    Public Function ColetaEventos(ByVal pThreadIndex As Integer, ByVal pCaminhoAFD As String) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function ColetaEventosEx(ByVal pThreadIndex As Integer, ByVal pCaminhoAFD As String, ByVal pDataInicial As Date, ByVal pReservado1 As String, ByVal pReservado2 As String, ByVal pReservado3 As String, ByVal pReservado4 As String, ByVal pTipo As SIdEmpregador) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Sub PararColetaEventos(ByVal pThreadIndex As Integer)
        Throw New NotImplementedException()
    End Sub

End Class

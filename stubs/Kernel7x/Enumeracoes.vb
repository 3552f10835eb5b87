' Stand-in for the Henry 7x SDK (Kernel7x): the enumerations its callers use.
Public Enum SFlagRegistro
    sfrNaoGirou
    sfrGirou
End Enum

Public Enum SFonteEntrada
    cfeTeclado
    cfeCartao
    cfeBiometria
End Enum

Public Enum STipoNegado
    ctnNenhum
    ctnNegado
End Enum

Public Enum SAcessoOnline
    canNegado
    canAmbosLados
End Enum

Public Enum SAcessoOffline
    cafLiberado
    cafNegado
    cafHorario
End Enum

Public Enum SModoComunicacao
    cmcOffline
    cmcOnline
End Enum

Public Enum SMsgEstilo
    cmePersonalizada
End Enum

Public Enum SIdEmpregador
    cieCNPJ
    cieCPF
End Enum

Public Enum SOperacaoUsuarioEquipamento
    couAdicao
    couAlteracao
    couExclusao
End Enum

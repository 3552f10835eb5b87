' Stand-in for Galnelia.Com8x.IDigitais8x (Henry 8x library): the fingerprint store the library reads and writes during a session.
Public Interface IDigitais8x
    Sub ApagaDigital(ByVal matricula As String, ByVal dedo As Byte, ByVal tipoBiometria As Byte)
    Function SalvaDigital(ByVal matricula As String, ByVal dedo As Byte, ByVal template As Byte(), ByVal tipoBiometria As Byte) As Boolean
    Function RetornaDigitaisFuncionario(ByVal matricula As String, ByVal tipoBiometria As Byte) As DataTable
End Interface

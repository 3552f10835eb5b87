Imports System.Net.Sockets
Imports Ponto4Online
Imports Xunit

Public Class ServidorBasicoTestes

    ''' <summary>
    ''' Runs the whole life cycle on a fresh folder: RodandoOnline reads True while running, the WCF
    ''' channel and the TCP listener both answer, and after Finalizar the flag reads False and the
    ''' port refuses connections.
    ''' </summary>
    <Fact>
    Public Sub IniciaAtendeWcfEsListenerEFinaliza()
        Dim pasta As String = CriarPasta()
        Dim servidor As Online = IniciarServidor(pasta)
        Try
            Assert.Equal("True", Consultar(pasta, "select valor from configs where nome = 'RodandoOnline'").Rows(0)(0))
            Dim cliente As New ClienteWcfOnline
            Assert.False(Produto.Cliente(cliente).RetornaStatusComunicacao(1))
            cliente.FecharCanalComunicacaoOnline()
            Using tcp As New TcpClient("127.0.0.1", 4951)
                Assert.True(tcp.Connected)
            End Using
        Finally
            servidor.Finalizar()
        End Try
        Assert.Equal("False", Consultar(pasta, "select valor from configs where nome = 'RodandoOnline'").Rows(0)(0))
        ' Only a SocketException passes, so the constructor itself must fail to connect once the
        ' listener is gone.
        Assert.Throws(Of SocketException)(Sub()
                                                Dim fechado As New TcpClient("127.0.0.1", 4951)
                                            End Sub)
    End Sub

End Class

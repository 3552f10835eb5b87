Imports System.Threading

''' <summary>
''' Início do servidor online: Ponto4Online.exe [pasta do produto]. Cria o Online, chama Iniciar,
''' espera até o fim da entrada padrão ou Ctrl+C e chama Finalizar.
''' </summary>
Module Programa

    Sub Main(ByVal args() As String)
        Dim pasta As String = If(args.Length > 0, args(0), AppDomain.CurrentDomain.BaseDirectory)
        Dim parar As New ManualResetEvent(False)
        AddHandler Console.CancelKeyPress, Sub(s, e)
                                               e.Cancel = True
                                               parar.Set()
                                           End Sub
        Dim servidor As New Online(IO.Path.GetFullPath(pasta))
        servidor.Iniciar()
        Console.WriteLine("Servidor online iniciado em " & Online.CaminhoAplicacao)
        Dim leitor As New Thread(Sub()
                                     While Console.In.ReadLine() IsNot Nothing
                                     End While
                                     parar.Set()
                                 End Sub) With {.IsBackground = True}
        leitor.Start()
        parar.WaitOne()
        servidor.Finalizar()
        Console.WriteLine("Servidor online finalizado")
    End Sub

End Module

' Testes das janelas de digitais do ComunicacaoPrimmeAcesso (parte 001), dig e cad_dig, contra o simulador Henry e o scanner de amostras (env_dig/del_dig: PrimmeAcessoTestes).
Imports System.Drawing
Imports System.IO
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports ComunicacaoPrimmeAcesso
Imports SimuladorHenry
Imports Xunit

''' <summary>As janelas rodam neste processo e mexem no estado global do programa (Configs): nada roda junto.</summary>
<CollectionDefinition("DigitaisPrimme", DisableParallelization:=True)>
Public Class ColecaoDigitaisPrimme
End Class

''' <summary>
''' Membership in this collection keeps these tests from running alongside others that change
''' Configs or psec.dat.
''' </summary>
<Collection("DigitaisPrimme")>
Public Class DigitaisPrimmeTestes
    Implements IDisposable

    ''' <summary>
    ''' _pasta is concatenated with file names directly, so it ends with a separator.
    ''' </summary>
    Private ReadOnly _pasta As String = CriarPasta()
    Private ReadOnly _pasta001 As String = Path.Combine(_pasta, "ComunicacaoPrimmeAcesso") & Path.DirectorySeparatorChar
    ''' <summary>Onde as janelas abertas neste processo procuram psec.dat: uma pasta acima do programa (BancoDeDados).</summary>
    Private ReadOnly _banco As String = Path.GetFullPath(Path.Combine(Application.StartupPath, "..")) & Path.DirectorySeparatorChar
    Private ReadOnly _ouvinte As TcpListener
    Private ReadOnly _sim As Terminal

    Public Sub New()
        Directory.CreateDirectory(_pasta001)
        ' The test folder's psec.dat overwrites the one beside the program's parent folder, where
        ' the windows look; Dispose deletes it.
        File.Copy(_pasta & "psec.dat", _banco & "psec.dat", True)
        Dim livre As New TcpListener(Net.IPAddress.Loopback, 0)
        ' Binding to port 0 lets the system choose a free port; the listener is stopped so the
        ' simulator can listen on that same port.
        livre.Start() : Dim porta As Integer = CType(livre.LocalEndpoint, Net.IPEndPoint).Port : livre.Stop()
        _sim = New Terminal("127.0.0.1", porta, "PRIMMEACESSO", "1", Nothing)
        _ouvinte = Programa.Escutar(_sim, "127.0.0.1", porta)
        ' The .cfg holds the simulator's port, ICMP disabled and equipment number 1, matching
        ' Configs.Numero.
        File.WriteAllText(_pasta001 & "00001.cfg", New HenryPrimmeAcesso().RetornaStringConfigArquivo(New HenryPrimmeAcesso.sDadosConfigs With {.PortaTCP = CUShort(porta), .DesativarICMP = True, .NumeroEquipamento = 1}))
        Configs.AppPath = _pasta001 : Configs.Numero = "1" : Configs.IP = "127.0.0.1" : Configs.TipoComu = HenryPrimmeAcesso.TiposComunicacao.TCPIP
        ' UFScannerManager.Init adds a scanner only if this folder exists, and Amostra is what
        ' creates it.
        Environment.SetEnvironmentVariable("SUPREMA_AMOSTRAS", _pasta & "scanner")
        For Each f In {({1, "123", "JOSE DA SILVA"}), ({2, "456", "ANA LIMA"}), ({3, "789", "PEDRO ALVES"})}
            Consultar(_banco, "insert into funcionarios (id, n_identificador, nome) values (@p0, @p1, @p2)", f)
        Next
        ' Fingerprints: employee 1 fingers 0 and 1, employee 2 finger 3, employee 3 none; the seed
        ' is id*10+finger, giving templates 10, 11 and 23.
        For Each d In {({1, 0}), ({1, 1}), ({2, 3})}
            Consultar(_banco, "insert into funcionarios_digitais (funcionario_id, dedo, template) values (@p0, @p1, @p2)", d(0), d(1), Template(d(0) * 10 + d(1)))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _ouvinte.Stop()
        File.Delete(_banco & "psec.dat")
        ' Clearing the variable makes the scanner fall back to the "scanner" folder beside the
        ' program for later tests.
        Environment.SetEnvironmentVariable("SUPREMA_AMOSTRAS", Nothing)
    End Sub

    ''' <summary>Template de 384 bytes que passa por todos os valores de byte.</summary>
    Private Shared Function Template(semente As Integer) As Byte()
        ' 7 is odd and so coprime with 256, so the first 256 bytes take every value once;
        ' Template(10) starts 10, 17, 24.
        Return Enumerable.Range(0, 384).Select(Function(i) CByte((i * 7 + semente) Mod 256)).ToArray()
    End Function

    Private Function NoTerminal(id As String, dedo As Integer) As Byte()
        ' The simulator stores each template as a string; Programa.Latin1 turns it back into bytes
        ' to compare with Template.
        Return Programa.Latin1.GetBytes(_sim.Digitais(id)(dedo))
    End Function

    Private Function Digitais(banco As String, funcionario As Integer) As DataTable
        ' Ordering by finger keeps arrays like {Template(10), Template(11)} in a stable order.
        Return Consultar(banco, "select id, dedo, template from funcionarios_digitais where funcionario_id = @p0 order by dedo", funcionario)
    End Function

    ''' <summary>Põe uma amostra no scanner: imagem listrada (nítida) ou listrada só nas bordas (sem centro), e o template.</summary>
    Private Sub Amostra(nome As String, tipo As String, template As Byte())
        Directory.CreateDirectory(_pasta & "scanner")
        Using img As New Bitmap(120, 150)
            For y As Integer = 0 To 149
                For x As Integer = 0 To 119
                    ' The gray rectangle x 40-79, y 50-99 is exactly the middle third of the
                    ' 120x150 image that the centre check measures.
                    Dim centro As Boolean = x >= 40 AndAlso x < 80 AndAlso y >= 50 AndAlso y < 100
                    ' Three-pixel black and white bands: 25 of each over 150 rows give mean 127.5
                    ' and deviation 127.5, so quality 127.5*100/128 rounds to 100.
                    img.SetPixel(x, y, If(tipo = "bordas" AndAlso centro, Color.Gray, If((y \ 3) Mod 2 = 0, Color.Black, Color.White)))
                Next
            Next
            img.Save(_pasta & "scanner" & Path.DirectorySeparatorChar & nome & ".bmp", Imaging.ImageFormat.Bmp)
        End Using
        File.WriteAllBytes(_pasta & "scanner" & Path.DirectorySeparatorChar & nome & ".tpl", template)
    End Sub

    <Fact>
    Public Sub DigEnviaListaRecebeEApagaNoTerminal()
        Using f As New frmDIGITAIS
            f.Show()
            Assert.Equal(2, f.dgvLOCAIS.Rows.Count)
            f.btnMARCAR_LOCAL.PerformClick()
            f.btnENVIAR.PerformClick()
            Assert.Equal(Template(10), NoTerminal("123", 0))
            Assert.Equal(Template(23), NoTerminal("456", 3))
            Assert.Equal({"JOSE DA SILVA", "ANA LIMA"}, f.dgvEQUIP.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("nome").Value.ToString()).ToArray())
            ' With employee 1's rows deleted, the receive below can only restore them from the
            ' terminal.
            Consultar(_banco, "delete from funcionarios_digitais where funcionario_id = 1")
            f.dgvEQUIP.ClearSelection() : f.dgvEQUIP.Rows(0).Selected = True
            f.btnRECEBER.PerformClick()
            Assert.Equal({Template(10), Template(11)}, Digitais(_banco, 1).Rows.Cast(Of DataRow).Select(Function(r) CType(r("template"), Byte())).ToArray())
            f.btnAPAGAR_EQUIP.PerformClick()
            ' Deleting the selected employee from the terminal leaves only badge 456.
            Assert.Equal({"456"}, _sim.Digitais.Keys.ToArray())
            Assert.Equal(1, f.dgvEQUIP.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub CadDigIncluiAlteraEExclui()
        FuncionarioIDBio = 3
        ' Both settings live in program-wide state that the window reads.
        ConfiguracaoCadastroDigitais = New ConfiguracoesCadastroDigitais With {.QualidadeMinima = 50, .MinimoDigitais = 2}
        ' ToArray copies, so changing t2 leaves t1 untouched.
        Dim t1 As Byte() = Template(1), t2 As Byte() = Template(1).ToArray(), t3 As Byte() = Template(5)
        ' t1 and t2 now differ in 1 of 384 bytes; 383*5 = 1915 >= 384*4 = 1536, so
        ' UFMatcher.Verify counts them as the same finger.
        t2(0) = 99
        Amostra("a1", "listras", t1) : Amostra("a2", "listras", t2)
        Using f As New frmFUNCIONARIO_DIGITAIS
            f.Show()
            f.btnINCLUIR.PerformClick() : f.cmdCAPTURAR.PerformClick() : f.cmdCAPTURAR.PerformClick() : f.cmdCAP_OK.PerformClick()
            Dim linhas As DataTable = Digitais(_banco, 3)
            ' The row keeps t2, the template of the second capture.
            Assert.Equal(t2, CType(linhas.Rows(0)("template"), Byte()))
            Amostra("b1", "listras", t3) : Amostra("b2", "listras", t3)
            f.dgvGRADE.CurrentCell = f.dgvGRADE.Rows(0).Cells(3)
            f.btnALTERAR.PerformClick() : f.cmdCAPTURAR.PerformClick() : f.cmdCAPTURAR.PerformClick() : f.cmdCAP_OK.PerformClick()
            ' An alteration must update the existing row, keeping its id rather than adding
            ' another.
            Assert.Equal({linhas.Rows(0)("id")}, Digitais(_banco, 3).Rows.Cast(Of DataRow).Select(Function(r) r("id")).ToArray())
            Assert.Equal(t3, CType(Digitais(_banco, 3).Rows(0)("template"), Byte()))
            f.btnEXCLUIR.PerformClick() : f.btnEXC_OK.PerformClick()
            Assert.Equal(0, Digitais(_banco, 3).Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub CapturaAvisaDedoForaDoCentro()
        Amostra("c1", "bordas", Template(1))
        ' The gray centre has zero deviation, below the threshold of 10, so the scanner returns
        ' CORE_NOT_DETECTED when DetectCore is on.
        Assert.StartsWith("O centro do dedo não foi detectado", New HenryPrimmeAcesso().CapturaScannerSuprema(50, True).MensagemFalha)
    End Sub

End Class

''' <summary>Configuração (job 10), abrir o site (11), webservice (12), banco remoto (13), Firebird (14) e banco vazio (15).</summary>
Public Class TestesConfiguracao

    ''' <summary>
    ''' config.ini lives in the program folder's files subfolder, so Ambiente.Dispose removes it
    ''' after each test.
    ''' </summary>
    Private Shared ReadOnly Config As String = Path.Combine(Ambiente.PastaPrograma, "files", "config.ini")

    ''' <summary>Abre em modo de atualização e clica em Configurações.</summary>
    Private Shared Function AbrirConfiguracoes(ByVal amb As Ambiente) As frmPrincipal
        Dim f As frmPrincipal = amb.AbrirEmAtualizacao()
        ' btnConfDB is visible only in update mode (see TestesInicio), which is why
        ' AbrirEmAtualizacao is used.
        Ambiente.Clicar(f.btnConfDB)
        Assert.Same(f.tabconfig, f.tbPrin.SelectedTab)
        Return f
    End Function

    <Fact>
    Public Sub Confirma_GravaOConfigQueOProximoInicioLe()
        Using amb As New Ambiente()
            Ambiente.GravarConfig("[Conexao]", "PORTAIIS=8080", "DataBase=localhost/3050:" & Ambiente.Banco, "TIMEOUT=15")
            Dim f As frmPrincipal = AbrirConfiguracoes(amb)
            ' DataBase=localhost/3050:<path> is expected to split at the first colon:
            ' "localhost/3050" goes to txtFB and the file path to txtBase.
            Assert.Equal({"8080", "localhost/3050", Ambiente.Banco, "15"}, {f.txtPortaIIS.Text, f.txtFB.Text, f.txtBase.Text, f.tTimeOut.Text})
            f.txtPainel.Text = "painel"
            f.chkCI.Checked = True
            f.txtWSSCIM.Text = amb.Endereco & "ws"
            ' Resposta is still No, so the "test the links?" question is declined and no browser
            ' is started.
            Ambiente.Clicar(f.btnProxInst)

            Assert.Equal({"Deseja testar os links ?"}, amb.Mensagens)
            Assert.Same(f.tabPageInicio, f.tbPrin.SelectedTab)
            Dim ini As String = File.ReadAllText(Config)
            ' The repository was never enabled, yet the section is still written, with Ativo=N.
            Assert.Contains("[REPOSITORIO]" & Environment.NewLine & "Ativo=N", ini)
            f.Dispose()

            Dim g As frmPrincipal = amb.AbrirEmAtualizacao()
            ' The site name Portal_SIS comes from the applicationHost.config registered by
            ' AbrirEmAtualizacao, not from the file the test wrote.
            Assert.Equal({"8080", "Portal_SIS", "localhost/3050", Ambiente.Banco, "15", "painel", amb.Endereco & "ws"},
                         {g.txtPortaIIS.Text, g.txtSiteIIS.Text, g.txtFB.Text, g.txtBase.Text, g.tTimeOut.Text, g.txtPainel.Text, g.txtWSSCIM.Text})
            Assert.True(g.chkCI.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub Confirma_RecusaBaseVaziaFirebirdSemPortaTimeoutForaDoIntervaloBaseInacessivelERepositorioLocal()
        Using amb As New Ambiente()
            Dim f As frmPrincipal = AbrirConfiguracoes(amb)
            f.txtFB.Text = "localhost/3050"
            f.txtBase.Text = ""
            ' Each click below is expected to produce exactly one message, in order. The inputs
            ' are an empty base, a Firebird host without a port, timeout 60, an unreachable base
            ' file, and a local repository folder.
            Ambiente.Clicar(f.btnProxInst)
            f.txtBase.Text = Ambiente.Banco
            f.txtFB.Text = "localhost"
            Ambiente.Clicar(f.btnProxInst)
            f.txtFB.Text = "localhost/3050"
            f.tTimeOut.Text = "60"
            Ambiente.Clicar(f.btnProxInst)
            f.tTimeOut.Text = "30"
            f.txtBase.Text = Path.Combine(amb.Temp, "NAOEXISTE.FDB")
            Ambiente.Clicar(f.btnProxInst)
            ' The red base box must turn White again once a reachable base is given on the last
            ' click, as checked further down.
            Assert.Equal(Color.Red, f.txtBase.BackColor)
            f.txtBase.Text = Ambiente.Banco
            f.chkRepositorio.Checked = True
            f.txtRepositorio.Text = amb.Temp
            Ambiente.Clicar(f.btnProxInst)

            Assert.Equal(5, amb.Mensagens.Count)
            Assert.Equal("O caminho da base de dados deve ser informado.", amb.Mensagens(0))
            Assert.Equal("A porta do firebird deve ser informada, porta padrão (localhost/3050).", amb.Mensagens(1))
            Assert.Equal("Informe um intervalo de tempo em 3 a 59 minutos.", amb.Mensagens(2))
            Assert.StartsWith("Não foi possivél conectar na base de dados. ERRO:", amb.Mensagens(3))
            Assert.Equal("O diretório do repositório deve ser um diretório de rede.", amb.Mensagens(4))
            Assert.Equal(Color.White, f.txtBase.BackColor)
            Assert.Equal(Color.Red, f.txtRepositorio.BackColor)
            ' No click got past validation, so config.ini must never be written.
            Assert.False(File.Exists(Config))
            Assert.Same(f.tabconfig, f.tbPrin.SelectedTab)
        End Using
    End Sub

    <Theory>
    <InlineData("8080", "http://localhost:8080/sis")>
    <InlineData("80", "http://localhost/sis")>
    <InlineData("", "http://localhost/sis")>
    Public Sub TestarLinks_AbreOSiteNaPortaDoIIS(ByVal porta As String, ByVal endereco As String)
        Using amb As New Ambiente()
            ' Sob o Mono, Process.Start(endereço) procura o endereço como programa no PATH: o teste põe ali,
            ' no caminho que o endereço esperado forma, um script que marca que foi aberto.
            Dim bin As String = Path.Combine(amb.Temp, "bin")
            Dim script As String = Path.Combine(bin, endereco.Replace("//", "/"))
            Dim aberto As String = Path.Combine(amb.Temp, "aberto")
            Directory.CreateDirectory(Path.GetDirectoryName(script))
            File.WriteAllText(script, "#!/bin/sh" & vbLf & "touch " & aberto & vbLf)
            ' The script must be executable for Process.Start to run it.
            Process.Start("chmod", "+x " & script).WaitForExit()
            Dim caminho As String = Environment.GetEnvironmentVariable("PATH")
            Environment.SetEnvironmentVariable("PATH", bin & ":" & caminho)
            Try
                Dim f As frmPrincipal = AbrirConfiguracoes(amb)
                f.txtFB.Text = "localhost/3050"
                f.txtBase.Text = Ambiente.Banco
                f.txtPortaIIS.Text = porta
                ' Yes accepts the "test the links?" question, which is the path that opens the
                ' site.
                amb.Resposta = DialogResult.Yes
                Ambiente.Clicar(f.btnProxInst)
                ' The script runs in a separate process, so the marker file is polled instead of
                ' checked at once.
                Ambiente.Esperar(Function() File.Exists(aberto))
                Assert.True(File.Exists(aberto), endereco & " não foi aberto")
            Finally
                ' PATH is process-wide, so it is restored even when an assertion fails.
                Environment.SetEnvironmentVariable("PATH", caminho)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Webservice_MostraConectadoDesconectadoOuErro()
        Using amb As New Ambiente()
            ' The local server serves files by URL path, so <Endereco>ws/ping returns "Pong" and
            ' outro/ping returns "Ping". The third address has no server at all.
            File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(amb.Web, "ws")).FullName, "ping"), "Pong")
            File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(amb.Web, "outro")).FullName, "ping"), "Ping")
            Dim f As frmPrincipal = AbrirConfiguracoes(amb)
            f.pgconfdb.SelectedTab = f.tbIntegra
            Dim tamanhos As New List(Of Integer)
            For Each endereco As String In {amb.Endereco & "ws", amb.Endereco & "outro", "http://127.0.0.1:" & Ambiente.PortaLivre() & "/ws"}
                f.txtWSSCIM.Text = endereco
                Ambiente.Clicar(f.btnWSCI)
                tamanhos.Add(f.btnWSCI.Image.Width)
            Next
            ' connected_16, disconnected_16 e cancel: os marcadores têm 21, 22 e 23 pixels.
            Assert.Equal({21, 22, 23}, tamanhos)
        End Using
    End Sub

    <Fact>
    Public Sub BancoRemoto_ComLocalhostDesmarcaESemEnderecoAvisa()
        Using amb As New Ambiente()
            Dim f As frmPrincipal = AbrirConfiguracoes(amb)
            ' The mixed case "LocalHost/3050" must still count as localhost, so the box is
            ' unchecked again.
            f.txtFB.Text = "LocalHost/3050"
            Ambiente.Clicar(f.chkRemoto)
            Assert.False(f.chkRemoto.Checked)
            ' A blank-only host is treated like an empty one and produces the port warning.
            f.txtFB.Text = " "
            Ambiente.Clicar(f.chkRemoto)

            Assert.Equal({"Para IP (LOCALHOST) a opção será desmarcada.", "A porta do firebird deve ser informada, porta padrão (localhost/3050)."}, amb.Mensagens)
        End Using
    End Sub

    <Fact>
    Public Sub InstalarFirebird_BaixaDescompactaAoLadoDoProgramaEExecuta()
        Using amb As New Ambiente()
            ' The zip sits at the Web root, matching the strFirebird32 that Abrir sets. After
            ' extraction the program runs and writes logscript.ini next to the program itself, not
            ' under ZIP.
            Ambiente.CriarZip(Path.Combine(amb.Web, "Firebird_2.1_win32.exe.zip"), ("Firebird_2.1_win32.exe", Ambiente.Programa()))
            Dim f As frmPrincipal = AbrirConfiguracoes(amb)
            Ambiente.Clicar(f.btnFB32)

            Assert.True(File.Exists(Path.Combine(Ambiente.PastaPrograma, "Firebird_2.1_win32.exe")))
            Assert.Contains("ERRO=Executado Firebird_2.1_win32.exe", File.ReadAllText(Path.Combine(Ambiente.PastaPrograma, "logscript.ini")))
        End Using
    End Sub

    <Fact>
    Public Sub BancoVazio_BaixaEDescompactaEmBancoVazio()
        Using amb As New Ambiente()
            ' Abrir points strBancoVazio at this zip. The entry SSA.FDB is expected inside a
            ' BancoVazio subfolder of the program folder.
            Ambiente.CriarZip(Path.Combine(amb.Web, "BancoVazio.zip"), ("SSA.FDB", "banco vazio"))
            Dim f As frmPrincipal = AbrirConfiguracoes(amb)
            Ambiente.Clicar(f.btnBcoVazio)

            Assert.Equal("banco vazio", File.ReadAllText(Path.Combine(Ambiente.PastaPrograma, "BancoVazio", "SSA.FDB")))
        End Using
    End Sub

    <Fact>
    Public Sub BancoVazio_EntradaQueSaiDaPasta_ERecusada()
        Using amb As New Ambiente()
            Ambiente.CriarZip(Path.Combine(amb.Web, "BancoVazio.zip"), ("../fora.txt", "fora"))
            Dim f As frmPrincipal = AbrirConfiguracoes(amb)

            ' Clicar calls OnClick through reflection, so an exception from the click handler
            ' arrives wrapped in TargetInvocationException. The entry "../fora.txt" would resolve
            ' outside the BancoVazio folder.
            Dim erro = Assert.Throws(Of Reflection.TargetInvocationException)(Sub() Ambiente.Clicar(f.btnBcoVazio))
            Assert.IsType(Of IOException)(erro.InnerException)
            Assert.False(File.Exists(Path.Combine(Ambiente.PastaPrograma, "fora.txt")))
        End Using
    End Sub
End Class

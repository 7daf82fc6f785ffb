Imports System.Net
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' O ambiente de um teste: a pasta do programa (Application.StartupPath), da qual se apaga no fim o que
''' o teste criou; uma pasta temporária; um servidor HTTP local que serve a pasta Web; o formulário; e
''' as caixas de mensagem, que o próprio teste responde (Resposta) e guarda (Mensagens).
''' </summary>
Friend NotInheritable Class Ambiente
    Implements IDisposable

    Public Const Banco As String = "/var/lib/firebird/3.0/data/AUTOUPDATE.FDB"
    Public Shared ReadOnly PastaPrograma As String = Application.StartupPath
    Public Shared ReadOnly PastaTestes As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly Temp As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "autoupdate_" & Guid.NewGuid.ToString("N"))).FullName
    Public ReadOnly Web As String = Directory.CreateDirectory(Path.Combine(Temp, "web", "sisweb")).Parent.FullName
    Public ReadOnly Endereco As String = "http://127.0.0.1:" & PortaLivre() & "/"
    Public ReadOnly Mensagens As New List(Of String)
    Public Resposta As DialogResult = DialogResult.No
    Private ReadOnly Antes As String() = Directory.GetFileSystemEntries(PastaPrograma)
    Private ReadOnly Ouvinte As New HttpListener
    Private WithEvents Relogio As New Timer With {.Interval = 50, .Enabled = True}
    Private Form As frmPrincipal

    Public Sub New()
        Ouvinte.Prefixes.Add(Endereco)
        Ouvinte.Start()
        Call New Threading.Thread(AddressOf Servir) With {.IsBackground = True}.Start()
    End Sub

    ''' <summary>Uma porta de 127.0.0.1 em que nada escuta.</summary>
    Public Shared Function PortaLivre() As Integer
        Dim l As New Sockets.TcpListener(IPAddress.Loopback, 0)
        l.Start()
        PortaLivre = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    Private Sub Servir()
        Try
            Do
                Dim ctx As HttpListenerContext = Ouvinte.GetContext()
                Dim arquivo As String = Path.Combine(Web, Uri.UnescapeDataString(ctx.Request.Url.AbsolutePath.TrimStart("/"c)))
                If File.Exists(arquivo) Then
                    Dim dados As Byte() = File.ReadAllBytes(arquivo)
                    ctx.Response.OutputStream.Write(dados, 0, dados.Length)
                ElseIf Not Directory.Exists(arquivo) Then
                    ctx.Response.StatusCode = 404
                End If
                ctx.Response.Close()
            Loop
        Catch
        End Try
    End Sub

    ''' <summary>Abre o formulário com os servidores de download neste servidor local, ou fora do ar.</summary>
    Public Function Abrir(Optional ByVal ServidoresNoAr As Boolean = True) As frmPrincipal
        Dim base As String = If(ServidoresNoAr, Endereco, "http://127.0.0.1:" & PortaLivre() & "/")
        Form = New frmPrincipal()
        Form.strHTTP1 = base & "sisweb/"
        Form.strHTTP2 = base & "sisweb/"
        Form.strFirebird32 = base & "Firebird_2.1_win32.exe.zip"
        Form.strBancoVazio = base & "BancoVazio.zip"
        Form.Show()
        Application.DoEvents()
        Return Form
    End Function

    ''' <summary>Abre o formulário em modo de atualização: o site padrão, Portal_SIS, está no IIS.</summary>
    Public Function AbrirEmAtualizacao(Optional ByVal ServidoresNoAr As Boolean = True) As frmPrincipal
        RegistrarSite("Portal_SIS")
        Return Abrir(ServidoresNoAr)
    End Function

    ''' <summary>Clica num botão ou caixa de seleção como o usuário: só se estiver visível e habilitado.</summary>
    Public Shared Sub Clicar(ByVal controle As Control)
        Assert.True(controle.Visible AndAlso controle.Enabled, controle.Name & " não está disponível")
        controle.GetType().GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(controle, {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    ''' <summary>Processa as mensagens da janela até que a condição valha, por até 30 segundos.</summary>
    Public Shared Sub Esperar(ByVal condicao As Func(Of Boolean))
        Dim limite As Date = Date.Now.AddSeconds(30)
        Do Until condicao() OrElse Date.Now > limite
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>O programa de teste (tests/ProgramaExterno) que faz as vezes dos programas externos.</summary>
    Public Shared Function Programa() As Byte()
        Return File.ReadAllBytes(Path.Combine(PastaTestes, "ProgramaExterno.exe"))
    End Function

    Private Sub Relogio_Tick(sender As Object, e As EventArgs) Handles Relogio.Tick
        For Each caixa As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            Mensagens.Add(CStr(caixa.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(caixa)))
            caixa.DialogResult = Resposta
        Next
    End Sub

    ''' <summary>Grava um zip com as entradas (nome, conteúdo em texto ou bytes).</summary>
    Public Shared Sub CriarZip(ByVal arquivo As String, ParamArray entradas As (Nome As String, Conteudo As Object)())
        Directory.CreateDirectory(Path.GetDirectoryName(arquivo))
        Using zip As New ZipArchive(File.Create(arquivo), ZipArchiveMode.Create)
            For Each entrada In entradas
                Dim dados As Byte() = If(TypeOf entrada.Conteudo Is String, Text.Encoding.UTF8.GetBytes(CStr(entrada.Conteudo)), CType(entrada.Conteudo, Byte()))
                Using s As Stream = zip.CreateEntry(entrada.Nome).Open()
                    s.Write(dados, 0, dados.Length)
                End Using
            Next
        End Using
    End Sub

    ''' <summary>Publica em Web\sisweb o versao_sisweb.zip com um ROW por arquivo (arquivo, versão) e o .zip de cada um.</summary>
    Public Sub PublicarVersao(ParamArray arquivos As (Arquivo As String, Versao As String)())
        CriarZip(Path.Combine(Web, "sisweb", "versao_sisweb.zip"), ("versao_sisweb.xml", VersaoXml(arquivos)))
        For Each a In arquivos
            CriarZip(Path.Combine(Web, "sisweb", Path.ChangeExtension(a.Arquivo.ToLower, ".zip")), (a.Arquivo, "conteúdo " & a.Versao), ("web/" & a.Arquivo & ".html", a.Versao))
        Next
    End Sub

    Public Shared Function VersaoXml(ParamArray arquivos As (Arquivo As String, Versao As String)()) As String
        Return "<DATAPACKET Version=""2.0""><ROWDATA>" & String.Concat(arquivos.Select(Function(a) "<ROW RowState=""4"" ARQUIVO=""" & a.Arquivo & """ DESCRICAO=""Aplicativo " & a.Arquivo & """ VERSAOSTR=""" & a.Versao & """ V3264=""32""/>")) & "</ROWDATA></DATAPACKET>"
    End Function

    ''' <summary>Grava files\config.ini ao lado do programa.</summary>
    Public Shared Sub GravarConfig(ParamArray linhas As String())
        Directory.CreateDirectory(Path.Combine(PastaPrograma, "files"))
        File.WriteAllLines(Path.Combine(PastaPrograma, "files", "config.ini"), linhas)
    End Sub

    ''' <summary>Põe o site no applicationHost.config do IIS que o programa consulta.</summary>
    Public Sub RegistrarSite(ByVal nome As String)
        Dim config As String = Path.Combine(Temp, "applicationHost.config")
        File.WriteAllText(config, "<configuration><system.applicationHost><sites><site name=""" & nome & """ id=""1"" /></sites></system.applicationHost></configuration>")
        Environment.SetEnvironmentVariable("APPHOST_CONFIG", config)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Relogio.Dispose()
        If Form IsNot Nothing Then Form.Dispose()
        Ouvinte.Close()
        Environment.SetEnvironmentVariable("APPHOST_CONFIG", Nothing)
        For Each item As String In Directory.GetFileSystemEntries(PastaPrograma).Except(Antes)
            If Directory.Exists(item) Then Directory.Delete(item, True) Else File.Delete(item)
        Next
        Directory.Delete(Temp, True)
    End Sub
End Class

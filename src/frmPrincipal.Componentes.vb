' Runs setup actions for the main form's buttons. One downloads an empty-database zip into a ZIP
' folder under the startup directory and extracts it into a BancoVazio folder through the UnZip
' helper. Another checks a web service by requesting a ping path and comparing the reply with
' "Pong". The others validate the Firebird address typed for the remote option and let the user
' pick a repository folder. UnZipDataset turns GZip-compressed XML bytes into a DataSet. The
' handlers share no state except form controls and the strBancoVazio field.
Imports System.IO.Compression
Imports System.IO

Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

#Region "Controles"

#End Region

#Region "ELVAVELVersion"

#Region "Componentes da versão 2.0"

    'Estabelece o diretório de bancos de dados
    Private Sub btnBcoVazio_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBcoVazio.Click

        '1º - Definição
        Dim STRCAMINHO As String = Application.StartupPath
        ' The zip is staged under the startup folder, so the process needs write access there.
        Dim dirZIP As String = Path.Combine(STRCAMINHO, "ZIP")
        Dim dirZIPInfo As DirectoryInfo = New DirectoryInfo(dirZIP)

        '2º - Se não existir -> Cria
        If dirZIPInfo.Exists = False Then
            dirZIPInfo.Create()
        End If

        '3º - Baixa o arquivo
        My.Computer.Network.DownloadFile(strBancoVazio, Path.Combine(dirZIP, "BancoVazio.zip"), "", "", True, 1000, True)

        ' The download call shows progress UI, waits up to 1000 ms to connect and overwrites an
        ' existing BancoVazio.zip. Extraction runs only when the file is on disk afterwards.
        If (File.Exists(Path.Combine(dirZIP, "BancoVazio.zip"))) Then
            Dim dirBanco As String = Path.Combine(STRCAMINHO, "BancoVazio")
            Dim dirBancoInfo As DirectoryInfo = New DirectoryInfo(dirBanco)
            If dirBancoInfo.Exists = False Then
                ' Creating the target up front means the folder exists even when the archive has
                ' no entries.
                dirBancoInfo.Create()
            End If
            UnZip(Path.Combine(dirZIP, "BancoVazio.zip"), Path.Combine(STRCAMINHO, "BancoVazio"), False)
        End If

    End Sub

    ''' <summary>
    ''' Expects GZip-compressed XML carrying an inline schema; ReadSchema builds the tables from
    ''' that schema before loading rows.
    ''' </summary>
    Function UnZipDataset(data As Byte()) As DataSet
        Dim c As New System.IO.MemoryStream(data)
        Dim d As New System.IO.Compression.GZipStream(c, System.IO.Compression.CompressionMode.Decompress)
        Dim dt As New System.Data.DataSet
        dt.ReadXml(d, XmlReadMode.ReadSchema)
        d.Close()
        c.Close()
        Return dt
    End Function

    ''' <summary>
    ''' A missing archive returns silently. Each entry's path comes from CaminhoNaPasta, and its
    ''' parent directory is created first. Entries with an empty Name are directory entries and
    ''' yield only the folder. Existing files are overwritten.
    ''' </summary>
    Private Sub UnZip(ByVal ArquivoZIP As String, ByVal Pasta As String, ByVal Opcao As Boolean)
        If Not File.Exists(ArquivoZIP) Then Exit Sub
        Using zip As ZipArchive = ZipFile.OpenRead(ArquivoZIP)
            For Each entrada As ZipArchiveEntry In zip.Entries
                Dim destino As String = CaminhoNaPasta(Pasta, entrada.FullName)
                Directory.CreateDirectory(Path.GetDirectoryName(destino))
                If entrada.Name <> "" Then entrada.ExtractToFile(destino, True)
            Next
        End Using
    End Sub

    Private Sub btnWSCI_Click(sender As Object, e As EventArgs) Handles btnWSCI.Click

        If Trim(txtWSSCIM.Text) <> "" Then
            Dim i As System.Net.HttpWebRequest
            Dim r As System.Net.HttpWebResponse
            Dim n As Stream
            Dim tr As StreamReader
            i = System.Net.WebRequest.Create(txtWSSCIM.Text + "\ping")
            Try
                ' Connection failures and error status codes throw into the Catch, which shows the
                ' cancel icon. A success code other than 200 leaves the icon unchanged.
                r = i.GetResponse()
                If r.StatusCode = System.Net.HttpStatusCode.OK Then
                    n = r.GetResponseStream()
                    tr = New StreamReader(n)
                    ' The body is trimmed, so a trailing newline still matches; the comparison is
                    ' case-sensitive.
                    If Trim(tr.ReadToEnd()) = "Pong" Then
                        btnWSCI.Image = My.Resources.connected_16
                    Else
                        btnWSCI.Image = My.Resources.disconnected_16
                    End If
                End If
                r.Close()
            Catch ex As Exception
                btnWSCI.Image = My.Resources.cancel
            End Try
        End If

    End Sub

#End Region

#Region "Banco Remoto"

    Private Sub chkRemoto_Click(sender As Object, e As EventArgs) Handles chkRemoto.Click

        ' The address is checked case-insensitively. For example, "localhost/3050" becomes
        ' "LOCALHOST/3050", which matches, so the box is unchecked, while "server/3050" stays
        ' checked.
        Dim IP As String = txtFB.Text.Trim

        If IP = "" Then
            MessageBox.Show("A porta do firebird deve ser informada, porta padrão (localhost/3050).", "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtFB.Focus()
            Exit Sub
        End If

        If IP.ToUpper.Contains("LOCALHOST") Then
            MessageBox.Show("Para IP (LOCALHOST) a opção será desmarcada.", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            chkRemoto.Checked = False
        End If

    End Sub

#End Region

#Region "Repositório"

    ''' <summary>
    ''' Setting the dialog's private rootFolder field depends on that field name existing in the
    ''' framework's FolderBrowserDialog.
    ''' </summary>
    Private Sub btnRepositorio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRepositorio.Click

        'Atribuindo imagem dentro do botão
        btnRepositorio.Image = My.Resources.pasta
        'Descricao da mensagem de busca
        caminho.Description = "Selecione o diretorio de rede do repositório"
        'ocultando botao nova pasta
        caminho.ShowNewFolderButton = False
        'Mostrando tudo até o painel de rede para localizar o computador
        caminho.GetType().GetField("rootFolder", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .SetValue(caminho, CType(18, Environment.SpecialFolder))

        'Abre o diretorio
        If caminho.ShowDialog = DialogResult.OK Then
            ' Only OK updates the text; cancelling keeps the previous path.
            txtRepositorio.Text = caminho.SelectedPath
        End If

    End Sub

#End Region

#End Region

End Class

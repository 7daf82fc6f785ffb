Imports System.IO
Imports System.Xml
Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Picks install or update mode by asking IIS whether a site with the name in txtSiteIIS
    ''' exists. CarregaINI runs first, so the lookup sees whatever value txtSiteIIS holds after it.
    ''' No such site gives Acao "I" (install), which is always ONLINE at first. An existing site
    ''' gives Acao "A" (update), and TipoInstalacao is left as it was.
    ''' </summary>
    Private Sub frmPrincipal_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        myIIS = New myIIS_Server()
        Me.Text = ".: Sydavia AutoUpdate :. " & Application.StartupPath

        Call CarregaINI()

        If myIIS.checkDefaultSite(txtSiteIIS.Text) = False Then
            btnEtapa1.Text = "Iniciar instalação"
            Acao = "I"
            TipoInstalacao = "ONLINE"
            btnConfDB.Visible = False
        Else
            btnEtapa1.Text = "Iniciar atualização"
            Acao = "A"
            btnConfDB.Visible = True
        End If

        ' The wizard shows one step at a time by removing and re-adding tab pages. Only
        ' tabPageInicio (and any page not listed here) stays visible at start.
        Call tbPrin.TabPages.Remove(tabPageEtapa1)
        Call tbPrin.TabPages.Remove(tabPageEtapa2)
        Call tbPrin.TabPages.Remove(tabPageEtapa3)
        Call tbPrin.TabPages.Remove(tabPageFinaliza)
        Call tbPrin.TabPages.Remove(tabconfig)
        Call tbPrin.TabPages.Remove(tabTabDef)
        lblVersao.Text = Application.ProductVersion

        ' An empty URL makes CheckForInternetConnection try both download servers. The icon is
        ' green if either one answers.
        If CheckForInternetConnection("") = False Then
            picNET.Image = picNET.ErrorImage
        Else
            picNET.Image = picNET.InitialImage
        End If
    End Sub
    Private Sub btnSair_Click(sender As Object, e As EventArgs) Handles btnSair.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Goes back from step 1 to the start page. It re-enables the identify button so the version
    ''' check can be run again.
    ''' </summary>
    Private Sub btnVoltarEtapa1_Click(sender As Object, e As EventArgs) Handles btnVoltarEtapa1.Click
        Call tbPrin.TabPages.Remove(tabPageEtapa1)
        Call tbPrin.TabPages.Add(tabPageInicio)
        btnVoltarEtapa1.Enabled = False
        btnIdentificarApp.Enabled = True
    End Sub
    Private Sub CarregaComparaInstalacao(ByVal versaoXML As String)
        ' Clear removes only rows, so tabcompara must already have its seven columns from
        ' btnIdentificarApp_Click.
        tabcompara.Clear()

        Dim Desc As String
        Dim VersaoATU As String
        Dim ARQXML As String
        Dim V3264 As String
        Dim NUM As Integer

        Call CarregaXML(versaoXML)
        For NUM = 0 To dados.Tables.Count - 1 'OBTENDO QUANTIDADE DE ARQUIVOS DA VERSAO ONLINE
            ARQXML = dados.Tables(NUM).TableName

            Desc = LerXML(dados.Tables(NUM).TableName, "DESCRICAO")
            VersaoATU = LerXML(dados.Tables(NUM).TableName, "VERSAOSTR")
            V3264 = LerXML(dados.Tables(NUM).TableName, "V3264")
            ' The column order must match the table built in btnIdentificarApp_Click: status
            ' image, description, local version, web version, file name, selection flag, V3264.
            tabcompara.Rows.Add(My.Resources.download, Desc, "0.0.0.0", VersaoATU, ARQXML, "x", V3264)
        Next

    End Sub
    ''' <summary>
    ''' Validates step 1 and chooses the next step. With a package file, it validates and extracts
    ''' the package and goes straight to step 3. Without one, it goes to step 2 and starts
    ''' downloading.
    ''' </summary>
    Private Sub btnProximoEtapa1_Click(sender As Object, e As EventArgs) Handles btnProximoEtapa1.Click
        btnCamInst.Image = My.Resources.pasta
        btnPacote.Image = My.Resources.pasta

        ' pCamInst is shown only in install mode, so this whole block is skipped when updating.
        If pCamInst.Visible = True Then
            If txtCamInst.Text.Trim = "" Then
                MessageBox.Show("A pasta de instalação deve ser informada.", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Information)
                txtCamInst.Focus()
                Exit Sub
            End If

            ' The install folder and its SIS, SIS\ZIP and SIS\files subfolders are created here.
            ' This happens before the port and site name are checked, so the folders exist even
            ' when a later check stops the method.
            Dim diPRINC As New DirectoryInfo(txtCamInst.Text.Trim)
            If diPRINC.Exists = False Then diPRINC.Create()

            Dim diSIS As New DirectoryInfo(Path.Combine(txtCamInst.Text.Trim, "SIS"))
            If diSIS.Exists = False Then diSIS.Create()

            ' The IIS site name is the site text plus "_" and the complement when one is given.
            ' For example, "Sydavia" with "Loja2" becomes "Sydavia_Loja2", and with an empty
            ' complement it stays "Sydavia".
            txtSiteIIS.Text = txtSite.Text.Trim + IIf(txtSiteComp.Text.Trim <> "", "_" & txtSiteComp.Text.Trim, "")

            Dim diZIP As New DirectoryInfo(Path.Combine(diSIS.FullName, "ZIP"))
            If diZIP.Exists = False Then diZIP.Create()

            Dim diFILES As New DirectoryInfo(Path.Combine(diSIS.FullName, "files"))
            If diFILES.Exists = False Then diFILES.Create()

            btnCamInst.Image = My.Resources.pasta_ok
            If txtPortaInst.Text.Trim = "" Then
                MessageBox.Show("A porta HTTP deve ser informada.", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Information)
                txtPortaInst.Focus()
                Exit Sub
            End If

            If txtSite.Text.Trim = "" Then
                MessageBox.Show("O nome do Site deve ser informado.", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Information)
                txtSite.Focus()
                Exit Sub
            End If


            If TipoInstalacao = "OFFLINE" Then
                If txtPacote.Text.Trim = "" Then
                    MessageBox.Show("O arquivo de pacote de instalação deve ser informado.", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    txtPacote.Focus()
                    Exit Sub
                End If
            End If

            ' A package given in ONLINE mode is also used, so any non-empty package path takes
            ' this offline route.
            If txtPacote.Text.Trim <> "" Then
                If File.Exists(txtPacote.Text.Trim) = False Then
                    MessageBox.Show("O arquivo de pacote de instalação informado não existe.", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    txtPacote.Focus()
                    Exit Sub
                End If

                btnProximoEtapa1.Enabled = False
                btnVoltarEtapa1.Enabled = False
                lValidaPacote.Visible = True
                lValidaPacote.Text = "Aguarde validando pacote...."
                ' Repaints the form so the "validating" label appears before the blocking unzip
                ' starts.
                Me.Update()

                UnZip(txtPacote.Text, diZIP.FullName, False)

                ' A package is accepted only if extracting it into SIS\ZIP yields both sis.zip and
                ' versao_sisweb.zip.
                If File.Exists(Path.Combine(diZIP.FullName, "sis.zip")) = False Then
                    MessageBox.Show("O arquivo de pacote de instalação informado não é válido.", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    txtPacote.Focus()
                    lValidaPacote.Text = "Pacote inválido."
                    btnVoltarEtapa1.Enabled = True
                    btnPacote.Image = My.Resources.pasta_erro
                    Exit Sub
                End If

                If File.Exists(Path.Combine(diZIP.FullName, "versao_sisweb.zip")) = False Then
                    MessageBox.Show("O arquivo de pacote de instalação informado não é válido.", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    txtPacote.Focus()
                    lValidaPacote.Text = "Pacote inválido."
                    btnVoltarEtapa1.Enabled = True
                    btnPacote.Image = My.Resources.pasta_erro
                    Exit Sub
                End If

                btnPacote.Image = My.Resources.pasta_ok
                lValidaPacote.Visible = False
                btnProximoEtapa1.Enabled = True
                btnVoltarEtapa1.Enabled = True
                ' Step 2 (download) is skipped because the package already holds the zip files
                ' that btnAtualizar_Click extracts from SIS\ZIP.
                Call tbPrin.TabPages.Remove(tabPageEtapa1)
                Call tbPrin.TabPages.Add(tabPageEtapa3)
                btnProximoEtapa3.Enabled = False
                btnVoltarEtapa3.Enabled = False
                btnAtualizar.Enabled = False

                ' Extracting versao_sisweb.zip in SIS\ZIP yields versao_sisweb.xml, which
                ' CarregaComparaInstalacao reads to mark every file for extraction.
                Call UnZip(Path.Combine(diZIP.FullName, "versao_sisweb.zip"), diZIP.FullName, False)
                Call CarregaComparaInstalacao(Path.Combine(diZIP.FullName, "versao_sisweb.xml"))
                Call btnAtualizar_Click(sender, e)
                Exit Sub
            End If
        End If

        ' Reached in update mode, or in install mode when no package was given. btnDownload_Click
        ' is started at once instead of waiting for a click.
        Call tbPrin.TabPages.Remove(tabPageEtapa1)
        Call tbPrin.TabPages.Add(tabPageEtapa2)
        btnProximoEtapa2.Enabled = False
        btnVoltarEtapa2.Enabled = False
        btnDownload.Enabled = True
        lblApp2.Text = lblApp.Text
        Call btnDownload_Click(sender, e)
    End Sub
    Private Sub btnVoltarEtapa2_Click(sender As Object, e As EventArgs) Handles btnVoltarEtapa2.Click
        Call tbPrin.TabPages.Remove(tabPageEtapa2)
        Call tbPrin.TabPages.Add(tabPageEtapa1)
    End Sub
    ''' <summary>
    ''' Moves to step 3 and extracts the downloaded files at once.
    ''' </summary>
    Private Sub btnProximoEtapa2_Click(sender As Object, e As EventArgs) Handles btnProximoEtapa2.Click
        Call tbPrin.TabPages.Remove(tabPageEtapa2)
        Call tbPrin.TabPages.Add(tabPageEtapa3)
        btnProximoEtapa3.Enabled = False
        btnVoltarEtapa3.Enabled = False
        btnAtualizar.Enabled = True
        Call btnAtualizar_Click(sender, e)
    End Sub
    ''' <summary>
    ''' Finishes step 3. Install mode goes on to the configuration tab. Update mode runs the script
    ''' from ExecScript and then shows the finish page.
    ''' </summary>
    Private Sub btnProximoEtapa3_Click(sender As Object, e As EventArgs) Handles btnProximoEtapa3.Click
        btnBD.Image = My.Resources.pasta
        btnDLL.Image = My.Resources.pasta
        Dim diFILES As New DirectoryInfo(Path.Combine(Application.StartupPath, "files"))
        If diFILES.Exists = False Then diFILES.Create()

        ' btnINI_Click runs before the tab changes in both modes.
        Call btnINI_Click(sender, e)

        Call tbPrin.TabPages.Remove(tabPageEtapa3)

        If Acao = "I" Then
            Call tbPrin.TabPages.Add(tabconfig)
        Else
            Call btnExecTD_Click(sender, e)
            Call tbPrin.TabPages.Add(tabPageFinaliza)
            If tbPrin.TabPages.Contains(tabPageFinaliza) = False Then
                Call tbPrin.TabPages.Add(tabPageFinaliza)
            End If
        End If
    End Sub

    ''' <summary>
    ''' ExecScript returns error text, and an empty string means success. On error the text is shown
    ''' and btnExecTD stays visible so the script can be run again.
    ''' </summary>
    Private Sub btnExecTD_Click(sender As Object, e As EventArgs) Handles btnExecTD.Click
        Cursor = Cursors.WaitCursor
        txtERROR.Text = ExecScript()

        If txtERROR.Text.Trim <> "" Then
            txtERROR.Visible = True
            Cursor = Cursors.Default
            btnExecTD.Visible = True
            Exit Sub
        Else
            Cursor = Cursors.Default
        End If
    End Sub
    Private Sub CarregaXML(ByVal ArquivoXML As String)
        Using xmlDOC As XmlReader = New XmlTextReader(ArquivoXML)
            Dim Encontrou As Boolean = False
            Dim EncontrouParametro As Boolean = False

            ' Reset drops the tables from any earlier load, so dados only ever reflects the last
            ' file read.
            dados.Reset()
            While (xmlDOC.Read())
                If Encontrou = False Then If xmlDOC.Name = "ROWDATA" Then Encontrou = True

                If Encontrou = True Then
                    Select Case xmlDOC.NodeType
                        Case XmlNodeType.Element
                            If xmlDOC.HasAttributes = True Then
                                Do While (xmlDOC.MoveToNextAttribute())
                                    If xmlDOC.Name = "RowState" Then
                                    Else
                                        ' A table is added to dados only when the next ARQUIVO
                                        ' arrives, so attribute order matters: ARQUIVO must come
                                        ' before the other attributes of its element. A repeated
                                        ' ARQUIVO value makes Tables.Add throw because table names
                                        ' must be unique.
                                        If xmlDOC.Name = "ARQUIVO" Then
                                            If EncontrouParametro = True Then
                                                dados.Tables.Add(tabela)
                                            End If
                                            tabela = New DataTable(xmlDOC.Value)
                                            tabela.Columns.Add("CAMPO", GetType(String))
                                            tabela.Columns.Add("CONTEUDO", GetType(String))

                                            If EncontrouParametro = False Then
                                                EncontrouParametro = True
                                            End If
                                        Else
                                            tabela.Rows.Add(xmlDOC.Name, xmlDOC.Value)
                                        End If
                                    End If
                                Loop
                            End If

                    End Select
                End If

            End While
        End Using
        ' The last table has no following ARQUIVO to trigger its Add, so it is added here after
        ' the reader closes.
        dados.Tables.Add(tabela)

    End Sub
    ''' <summary>
    ''' Returns the CONTEUDO of the row whose CAMPO equals the given field in the table named after
    ''' the file. A field missing from that file leaves Select with an empty array, so indexing (0)
    ''' throws.
    ''' </summary>
    Public Function LerXML(ByVal ArqDLL As String, ByVal CAMPO As String) As String
        LerXML = dados.Tables(ArqDLL).Select("CAMPO = '" & CAMPO & "'")(0)(1)
    End Function
    Private Function VersaoLocal(ByVal Arquivo As String) As String
        If File.Exists(Arquivo) Then
            Try
                Dim myFileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(Arquivo)

                If myFileVersionInfo.FileVersion Is vbNullString Then
                    VersaoLocal = "0.0.0.0"
                Else
                    VersaoLocal = myFileVersionInfo.FileVersion
                End If
            Catch
                VersaoLocal = "0.0.0.0"
            End Try
        Else
            VersaoLocal = "0.0.0.0"
        End If
    End Function
    Private Function VersaoRuntime(ByVal Arquivo As String) As String
        If File.Exists(Arquivo) Then
            Dim filename As String = Path.GetFileNameWithoutExtension(Arquivo)
            VersaoRuntime = filename.Substring(8, filename.Length - 8)
        Else
            VersaoRuntime = "0.0.0.0"
        End If
    End Function
    ''' <summary>
    ''' Resolves a file name inside a folder and throws an IOException when the result lands outside
    ''' that folder. For example, folder "C:\Sydavia\SIS\ZIP" with "..\x.zip" resolves to
    ''' "C:\Sydavia\SIS\x.zip", which fails the prefix test.
    ''' </summary>
    Private Function CaminhoNaPasta(ByVal Pasta As String, ByVal Arquivo As String) As String
        ' The trailing separator is added so that a sibling such as "C:\Sydavia\SIS\ZIP2" cannot
        ' pass as being inside "C:\Sydavia\SIS\ZIP". An empty folder means the current directory.
        Dim baseFull As String = Path.GetFullPath(If(String.IsNullOrEmpty(Pasta), ".", Pasta)).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim destino As String = Path.GetFullPath(Path.Combine(baseFull, Arquivo))
        If Not destino.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase) Then
            Throw New IOException("Nome de arquivo inválido: " & Arquivo)
        End If
        Return destino
    End Function
    ''' <summary>
    ''' Copies in chunks and moves pb to the percentage written. The destination is created or
    ''' overwritten. An empty source never enters the loop, so pb stays at 0 and no division by zero
    ''' happens.
    ''' </summary>
    Private Sub CopyFileWithProgress(ByVal Origem As String, ByVal Destino As String)
        Using leitura As New FileStream(Origem, FileMode.Open, FileAccess.Read), escrita As New FileStream(Destino, FileMode.Create, FileAccess.Write)
            ' A VB array bound of 65535 gives a 65536-byte buffer.
            Dim buffer(65535) As Byte
            Dim lidos As Integer = leitura.Read(buffer, 0, buffer.Length)
            pb.Value = 0
            Do While lidos > 0
                escrita.Write(buffer, 0, lidos)
                ' Percentage of bytes written so far. For example, 131072 written of 262144 gives
                ' 50.
                pb.Value = CInt(escrita.Length * 100 / leitura.Length)
                ' Lets the form repaint the progress bar during the copy.
                Application.DoEvents()
                lidos = leitura.Read(buffer, 0, buffer.Length)
            Loop
        End Using
    End Sub
    ''' <summary>
    ''' Any response within 5 seconds counts as reachable. A timeout, a DNS failure or an HTTP error
    ''' status raises an exception and returns False.
    ''' </summary>
    Private Function CheckForInternetConnection(ByVal url As String) As Boolean
        ' OrElse stops at the first server that answers, so the second is tried only when the
        ' first fails.
        If url = "" Then Return CheckForInternetConnection(strHTTP1) OrElse CheckForInternetConnection(strHTTP2)
        Try
            Dim requisicao As Net.WebRequest = Net.WebRequest.Create(url)
            requisicao.Timeout = 5000
            requisicao.GetResponse().Close()
            Return True
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds tabcompara by comparing each file in versao_sisweb.xml with what is installed in
    ''' Application.StartupPath. In update mode it may replace the updater itself first. It then
    ''' either enables step 1's Next button or, when nothing differs, runs the script and shows the
    ''' finish page. When TipoInstalacao is OFFLINE, only the empty table is created here, and
    ''' CarregaComparaInstalacao fills it later.
    ''' </summary>
    Private Sub btnIdentificarApp_Click(sender As Object, e As EventArgs) Handles btnIdentificarApp.Click
        Dim i As Integer = 0
        Dim VersaoATU As String
        Dim ARQDLL As String
        Dim Desc As String
        Dim TEMP As String
        Dim CAMINHO1 As String = strHTTP1
        Dim PATHAPP As String = Application.StartupPath
        Dim PathZIP As String = Path.Combine(Application.StartupPath, "ZIP")
        Dim diZIP As New DirectoryInfo(PathZIP)
        Dim IMG As Bitmap
        Dim SELECIONAR As String
        Dim CONTADOR As Integer = 0
        Dim V3264 As String
        If diZIP.Exists = False Then diZIP.Create()


        TotalDownload = 0
        TemAtualizacaoAtualizador = False
        ' tabcompara is recreated on every call. Later steps rely on its "DLL" and "X" columns,
        ' and CarregaComparaInstalacao relies on all seven.
        tabcompara = New DataTable("COMPARA")
        tabcompara.Columns.Add("Status", GetType(Bitmap))
        tabcompara.Columns.Add("Aplicativo", GetType(String))
        tabcompara.Columns.Add("Versao_Atual", GetType(String))
        tabcompara.Columns.Add("Versao_Web", GetType(String))
        tabcompara.Columns.Add("DLL", GetType(String))
        tabcompara.Columns.Add("X", GetType(String))
        tabcompara.Columns.Add("v3264", GetType(String))
        ' Sorting X descending puts the rows marked "x" above the unmarked ones in the grid.
        tabcompara.DefaultView.Sort = "X DESC"

        If TipoInstalacao = "ONLINE" Then
            lblEtapa1.Text = "Download..."
            lblApp.Text = "Arquivo de versão"

            '/////////////// novo codigo para incluir repositório
            If chkRepositorio.Checked = True Then
                ' The repository folder replaces the download servers. An invalid folder opens the
                ' configuration screen on its replication tab and highlights the field.
                Dim diREPOSIT As New DirectoryInfo(txtRepositorio.Text.Trim)
                If diREPOSIT.Exists = False Then
                    MessageBox.Show("O diretório do repositório informado não é válido.", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Call btnConfDB_Click(sender, e)
                    pgconfdb.SelectedTab = tbReplica
                    txtRepositorio.ForeColor = Color.White
                    txtRepositorio.BackColor = Color.Red
                    txtRepositorio.Focus()
                    Exit Sub
                End If

                ' The version zip is copied into StartupPath\ZIP and extracted there. Only the XML
                ' is then copied to StartupPath, where it is read below.
                If File.Exists(Path.Combine(diREPOSIT.FullName, "versao_sisweb.zip")) Then
                    CopyFileWithProgress(Path.Combine(diREPOSIT.FullName, "versao_sisweb.zip"), Path.Combine(PathZIP, "versao_sisweb.zip"))
                End If

                Call UnZip(Path.Combine(PathZIP, "versao_sisweb.zip"), PathZIP, False)
                If File.Exists(Path.Combine(PathZIP, "versao_sisweb.xml")) Then
                    CopyFileWithProgress(Path.Combine(PathZIP, "versao_sisweb.xml"), Path.Combine(Application.StartupPath, "versao_sisweb.xml"))
                End If
            Else

                ' Uses the first server that answers and stops if neither does.
                If CheckForInternetConnection(strHTTP1) = False Then
                    CAMINHO1 = strHTTP2

                    If CheckForInternetConnection(strHTTP2) = False Then
                        MessageBox.Show("Todos os servidores de download estão fora do ar no momento, tente atualizar mais tarde.", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                End If


                ' DownloadFile is called with no credentials, with the progress dialog shown, a
                ' 1000 ms timeout and overwrite on. The zip is extracted in StartupPath, so
                ' versao_sisweb.xml lands where it is read below.
                My.Computer.Network.DownloadFile(Path.Combine(CAMINHO1, "versao_sisweb.zip"), Path.Combine(Application.StartupPath, "versao_sisweb.zip"), "", "", True, 1000, True)
                Call UnZip(Path.Combine(Application.StartupPath, "versao_sisweb.zip"), Application.StartupPath, False)

                If File.Exists(Path.Combine(Application.StartupPath, "versao_sisweb.zip")) Then
                    CopyFileWithProgress(Path.Combine(PATHAPP, "versao_sisweb.zip"), Path.Combine(PathZIP, "versao_sisweb.zip"))
                End If
            End If

            ' If no XML was produced, the table stays empty and CONTADOR stays 0, which leads to
            ' the "no update found" branch.
            If File.Exists(Path.Combine(Application.StartupPath, "versao_sisweb.xml")) = True Then
                lblEtapa1.Text = "Verificando versão..."
                Call CarregaXML(Path.Combine(Application.StartupPath, "versao_sisweb.xml"))

                For i = 0 To dados.Tables.Count - 1      'OBTENDO QUANTIDADE DE ARQUIVOS DA VERSAO ONLINE
                    ARQDLL = dados.Tables(i).TableName.ToLower
                    Desc = LerXML(dados.Tables(i).TableName, "DESCRICAO")
                    VersaoATU = LerXML(dados.Tables(i).TableName, "VERSAOSTR")
                    V3264 = LerXML(dados.Tables(i).TableName, "V3264")
                    If Acao = "A" Then
                        TEMP = VersaoLocal(Path.Combine(Application.StartupPath, ARQDLL))
                        ' === Modificação para atualizar licenciadores ===
                        If ARQDLL.Contains(".dll") AndAlso File.Exists(Path.Combine(Application.StartupPath, ARQDLL.Replace(".dll", ".cfg"))) Then
                            ' A .dll with a matching .cfg next to it is checked through its
                            ' "_srv.exe" counterpart when that file exists. For example, "lic.dll"
                            ' with "lic.cfg" uses the version of "lic_srv.exe".
                            Dim ntemp As String = ""
                            If ARQDLL.Contains(".dll") Then
                                ntemp = ARQDLL.Replace(".dll", "_srv.exe")
                            End If
                            If File.Exists(Path.Combine(Application.StartupPath, ntemp)) Then
                                TEMP = VersaoLocal(Path.Combine(Application.StartupPath, ntemp)).Trim
                            End If
                        End If
                        ' === Fim da modificação para atualizar licenciadores ===
                        If ARQDLL.Contains("runtime") Then TEMP = VersaoRuntime(Path.Combine(Application.StartupPath, ARQDLL))
                    Else
                        ' Install mode has nothing local to compare against.
                        TEMP = "0.0.0.0"
                    End If


                    IMG = My.Resources.ok
                    SELECIONAR = ""
                    If VersaoATU.Trim <> TEMP.Trim Then
                        IMG = My.Resources.download
                        CONTADOR += 1
                        SELECIONAR = "x"
                        ' Once any selected file name contains sisweb_atualizador, the flag stays
                        ' True for the rest of the loop.
                        If TemAtualizacaoAtualizador = False Then
                            TemAtualizacaoAtualizador = ARQDLL.Contains("sisweb_atualizador")
                        End If

                    End If
                    lblApp.Text = Desc
                    tabcompara.Rows.Add(IMG, Desc, TEMP, VersaoATU, ARQDLL, SELECIONAR, V3264)

                Next
                lblEtapa1.Text = "Verificação finalizada"
                lblApp.Text = ""

            End If

            ' The grid is bound only in update mode. Columns 4 and 5 (file name and selection
            ' flag) are hidden.
            If Acao = "A" Then
                DataGridView1.DataSource = tabcompara
                DataGridView1.Columns(0).HeaderText = "   "
                DataGridView1.Columns(0).Width = 30
                DataGridView1.Columns(1).HeaderText = "Aplicativo"
                DataGridView1.Columns(1).Width = 220
                DataGridView1.Columns(2).HeaderText = "Versão atual"
                DataGridView1.Columns(2).Width = 100
                DataGridView1.Columns(3).HeaderText = "Versão web"
                DataGridView1.Columns(3).Width = 100
                DataGridView1.Columns(4).Visible = False
                DataGridView1.Columns(5).Visible = False

                ' When the updater itself has a new version, it is fetched and extracted in
                ' StartupPath\ZIP. Its exe is copied into StartupPath, and the form is closed so
                ' it can be run again.
                If TemAtualizacaoAtualizador Then
                    MessageBox.Show("Foi detectado uma nova versão do atualizador, o mesmo será baixado e em seguida o sistema será finalizado para então ser atualizado, em seguida execute novamente o atualizador e proceda com as demais atualizações.", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    If CheckForInternetConnection(strHTTP1) = False Then
                        CAMINHO1 = strHTTP2

                        If CheckForInternetConnection(strHTTP2) = False Then
                            MessageBox.Show("Todos os servidores de download estão fora do ar no momento, tente atualizar mais tarde.", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                    End If


                    ' Here the server URL and file name are joined with & rather than
                    ' Path.Combine.
                    My.Computer.Network.DownloadFile(CAMINHO1 & "sisweb_atualizador.zip", Path.Combine(PathZIP, "sisweb_atualizador.zip"), "", "", True, 1000, True)
                    Call UnZip(Path.Combine(PathZIP, "sisweb_atualizador.zip"), PathZIP, False)
                    CopyFileWithProgress(Path.Combine(PathZIP, "sisweb_atualizador.exe"), Path.Combine(PATHAPP, "sisweb_atualizador.exe"))

                    Me.Close()
                End If
            End If

            ' CONTADOR counts the selected rows. It becomes TotalDownload, which the step 2
            ' progress labels use.
            If CONTADOR > 0 Then
                TotalDownload = CONTADOR
                lblApp.Text = CONTADOR.ToString & " arquivos encontrados."
                lblApp.ForeColor = Color.Black
                lblEtapa1.Text = "Clique em próximo"
                btnProximoEtapa1.Enabled = True
                btnVoltarEtapa1.Enabled = True
            Else
                lblApp.Text = "Nenhuma atualização foi encontrada."
                lblApp.ForeColor = Color.Red


                ' With nothing to update, step 1 is skipped: the script runs and the finish page
                ' is shown directly.
                If tbPrin.TabPages.Contains(tabPageEtapa1) = True Then
                    Call tbPrin.TabPages.Remove(tabPageEtapa1)
                End If
                Call btnExecTD_Click(sender, e)

                Call tbPrin.TabPages.Add(tabPageFinaliza)

            End If
        End If
    End Sub
    ''' <summary>
    ''' Checks connectivity, opens step 1 set up for the current mode, and runs the version check.
    ''' Without internet, an update can still proceed from a repository, and an install switches to
    ''' OFFLINE so it must use a package file.
    ''' </summary>
    Private Sub btnEtapa1_Click(sender As Object, e As EventArgs) Handles btnEtapa1.Click
        If CheckForInternetConnection("") = False Then
            picNET.Image = picNET.ErrorImage
            If Acao = "A" Then
                '/////////////// novo codigo para incluir repositório
                If chkRepositorio.Checked = True Then
                    picNET.Image = picNET.InitialImage
                Else
                    MessageBox.Show("Nenhuma conexão com a internet foi detectada, processo encerrado.", " Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            Else
                ' Unticking the repository and setting OFFLINE makes btnProximoEtapa1_Click
                ' require a package file.
                MessageBox.Show("A instalação somente poderá ser feita pelo pacote de instalação, pois nenhuma conexão com a internet foi detectada.", " Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                chkRepositorio.Checked = False
                TipoInstalacao = "OFFLINE"
            End If
        Else
            picNET.Image = picNET.InitialImage
        End If

        Call tbPrin.TabPages.Remove(tabPageInicio)
        Call tbPrin.TabPages.Add(tabPageEtapa1)
        btnProximoEtapa1.Enabled = False
        btnVoltarEtapa1.Enabled = True

        ' The version grid and labels are shown for updates, and the install folder and IIS fields
        ' for installs.
        DataGridView1.Visible = (Acao = "A")
        lblApp.Visible = (Acao = "A")
        lblEtapa1.Visible = (Acao = "A")
        pIIS.Visible = (Acao = "I")
        pCamInst.Visible = (Acao = "I")

        ' Install defaults: the install folder, plus the port and site values from PortaIIS and
        ' SiteIIS.
        If Acao = "I" Then
            txtCamInst.Text = "C:\Sydavia"
            txtPortaInst.Text = PortaIIS
            txtSite.Text = SiteIIS
            txtSiteComp.Text = ""
        End If

        Call btnIdentificarApp_Click(sender, e)
    End Sub
    ''' <summary>
    ''' Fetches every row marked "x" as a zip, either copied from the repository folder or
    ''' downloaded from the first server that answers. Update mode stores the zips in
    ''' StartupPath\ZIP and install mode in &lt;install folder&gt;\SIS\ZIP, which are the same
    ''' folders btnAtualizar_Click extracts from.
    ''' </summary>
    Private Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click
        Dim i As Integer = 0
        Dim CONTADORDOWNLOAD As Integer = 0
        Dim ZIPDLL As String
        Dim PathZIP As String = Path.Combine(Application.StartupPath, "ZIP")
        Dim PATHREPOSIT As String = txtRepositorio.Text.Trim
        Dim CAMINHO1 As String = strHTTP1

        If Acao = "I" Then
            Dim PathSis As String = Path.Combine(txtCamInst.Text.Trim, "SIS")
            PathZIP = Path.Combine(PathSis, "ZIP")

            Dim diSIS As New DirectoryInfo(PathSis)
            If diSIS.Exists = False Then diSIS.Create()
        End If

        If chkRepositorio.Checked = True Then
            btnDownload.Enabled = False
            btnProximoEtapa2.Enabled = False
            btnVoltarEtapa2.Enabled = False
            lblEtapa2.Text = "Aguarde... copiando arquivos do repositório."
            lblDownloadOK.Text = "Total baixados: 0 de " & TotalDownload.ToString

            For i = 0 To tabcompara.Rows.Count - 1
                ZIPDLL = tabcompara.Rows(i).Item("DLL").ToString.ToLower
                ' Maps a file name to its zip name. For example, "app.dll" becomes "app.zip" and
                ' "config.exe" becomes "config.zip".
                ZIPDLL = ZIPDLL.Replace(".dll", ".zip")
                'ATUALIZAÇÃO CONFIGURADOR
                ZIPDLL = ZIPDLL.Replace(".exe", ".zip")

                If tabcompara.Rows(i).Item("X").ToString = "x" Then
                    lblDownloadProcess.Text = "copiando: " + ZIPDLL
                    ' Both paths go through CaminhoNaPasta, so a name from the XML that resolves
                    ' outside the repository or ZIP folder throws instead of copying.
                    CopyFileWithProgress(CaminhoNaPasta(PATHREPOSIT, ZIPDLL), CaminhoNaPasta(PathZIP, ZIPDLL))
                    CONTADORDOWNLOAD += 1
                    lblDownloadOK.Text = "Total copiados: " & CONTADORDOWNLOAD.ToString & " de " & TotalDownload.ToString
                End If
            Next
            btnDownload.Enabled = True
            btnProximoEtapa2.Enabled = True
            btnVoltarEtapa2.Enabled = True
            MessageBox.Show("Download concluído, clique em próximo.")

            Exit Sub
        End If

        ' Same server choice as in btnIdentificarApp_Click, repeated here because this method can
        ' also be run on its own.
        If CheckForInternetConnection(strHTTP1) = False Then
            CAMINHO1 = strHTTP2

            If CheckForInternetConnection(strHTTP2) = False Then
                MessageBox.Show("Todos os servidores de download estão fora do ar no momento, tente atualizar mais tarde.", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If

        Try
            btnDownload.Enabled = False
            btnProximoEtapa2.Enabled = False
            btnVoltarEtapa2.Enabled = False
            lblEtapa2.Text = "Aguarde... realizando download dos arquivos."

            lblDownloadOK.Text = "Total baixados: 0 de " & TotalDownload.ToString

            For i = 0 To tabcompara.Rows.Count - 1
                ZIPDLL = tabcompara.Rows(i).Item("DLL").ToString.ToLower
                ZIPDLL = ZIPDLL.Replace(".dll", ".zip")
                'ATUALIZAÇÃO CONFIGURADOR
                ZIPDLL = ZIPDLL.Replace(".exe", ".zip")

                If tabcompara.Rows(i).Item("X").ToString = "x" Then
                    lblDownloadProcess.Text = "baixando: " + ZIPDLL
                    ' A failure on any file jumps to Catch. Files downloaded before it remain in
                    ' the ZIP folder.
                    My.Computer.Network.DownloadFile(CAMINHO1 & ZIPDLL, CaminhoNaPasta(PathZIP, ZIPDLL), "", "", True, 1000, True)
                    CONTADORDOWNLOAD += 1
                    lblDownloadOK.Text = "Total baixados: " & CONTADORDOWNLOAD.ToString & " de " & TotalDownload.ToString
                End If
            Next
            btnDownload.Enabled = True
            btnProximoEtapa2.Enabled = True
            btnVoltarEtapa2.Enabled = True
            MessageBox.Show("Download concluído, clique em próximo.")
        Catch ex As Exception
            btnProximoEtapa2.Enabled = False
            btnVoltarEtapa2.Enabled = True
            MessageBox.Show(ex.Message, " Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Extracts each selected zip from the ZIP folder over the application folder. That folder is
    ''' StartupPath when updating and &lt;install folder&gt;\SIS when installing.
    ''' </summary>
    Private Sub btnAtualizar_Click(sender As Object, e As EventArgs) Handles btnAtualizar.Click
        Dim PATHAPP As String = Application.StartupPath
        Dim ZIPDLL As String

        If Acao = "I" Then PATHAPP = Path.Combine(txtCamInst.Text.Trim, "SIS")
        btnAtualizar.Enabled = False

        For i As Integer = 0 To tabcompara.Rows.Count - 1
            ' Uses the same name mapping as btnDownload_Click, so each row finds the zip stored
            ' for it.
            ZIPDLL = tabcompara.Rows(i).Item("DLL").ToString.ToLower.Replace(".dll", ".zip").Replace(".exe", ".zip")

            If tabcompara.Rows(i).Item("X").ToString = "x" Then
                lAtualizando.Text = "Atualizando: " + ZIPDLL
                Me.Update()
                Call UnZip(CaminhoNaPasta(Path.Combine(PATHAPP, "ZIP"), ZIPDLL), PATHAPP, False)
            End If
            ' Progress counts every row, selected or not. For example, 4 rows give 25, 50, 75 and
            ' 100. An empty table never enters the loop, so no division by zero happens.
            pb.Value = CInt((i + 1) * 100 / tabcompara.Rows.Count)
        Next
        lAtualizando.Text = "Atualização concluída, clique em próximo."
        btnProximoEtapa3.Enabled = True
        btnVoltarEtapa3.Enabled = True
    End Sub
End Class

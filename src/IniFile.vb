'Arquivo INI: linhas [Seção] e chave=valor; seções e chaves sem distinção de maiúsculas.
Public Class IniFile
    ''' <summary>
    ''' Sections map to dictionaries of key/value pairs, and both levels ignore case, so "conexao"
    ''' and "Conexao" reach the same entry.
    ''' </summary>
    Private ReadOnly Secoes As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

    Public Sub Load(ByVal Arquivo As String, ByVal Mesclar As Boolean)
        ' Without merging, earlier content is dropped. With merging, keys read later overwrite
        ' same-named ones.
        If Not Mesclar Then Secoes.Clear()
        ' Keys that appear before any [header] go into the section whose name is an empty string.
        Dim Secao As String = ""
        For Each Linha As String In IO.File.ReadAllLines(Arquivo)
            Linha = Linha.Trim
            If Linha.StartsWith("[") AndAlso Linha.EndsWith("]") Then
                Secao = Linha.Substring(1, Linha.Length - 2).Trim
            ElseIf Linha.Contains("=") AndAlso Not Linha.StartsWith(";") Then
                SetKeyValue(Secao, Linha.Substring(0, Linha.IndexOf("=")).Trim, Linha.Substring(Linha.IndexOf("=") + 1).Trim)
            End If
        Next
    End Sub

    Public Function GetKeyValue(ByVal Secao As String, ByVal Chave As String) As String
        Dim Valor As String = ""
        ' A missing section and a missing key both give "".
        If Secoes.ContainsKey(Secao) AndAlso Secoes(Secao).TryGetValue(Chave, Valor) Then Return Valor
        Return ""
    End Function

    Public Sub SetKeyValue(ByVal Secao As String, ByVal Chave As String, ByVal Valor As String)
        ' A section is created the first time a key is set in it.
        If Not Secoes.ContainsKey(Secao) Then Secoes.Add(Secao, New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase))
        Secoes(Secao)(Chave) = Valor
    End Sub

    ''' <summary>
    ''' Sections are written in dictionary order, each followed by a blank line. Comment lines
    ''' dropped by Load are not written back.
    ''' </summary>
    Public Sub Save(ByVal Arquivo As String)
        Dim Linhas As New List(Of String)
        For Each Secao In Secoes
            Linhas.Add("[" & Secao.Key & "]")
            For Each Par In Secao.Value
                Linhas.Add(Par.Key & "=" & Par.Value)
            Next
            Linhas.Add("")
        Next
        IO.File.WriteAllLines(Arquivo, Linhas)
    End Sub
End Class

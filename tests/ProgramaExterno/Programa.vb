' Programa de teste que faz as vezes dos programas externos que o AutoUpdate executa: grava, em
' logscript.ini ao lado de si, o nome com que foi executado, como erro do script.
Module Programa
    Sub Main()
        Dim exe As String = Reflection.Assembly.GetEntryAssembly().Location
        File.WriteAllLines(Path.Combine(Path.GetDirectoryName(exe), "logscript.ini"), {"[SCRIPT]", "ERRO=Executado " & Path.GetFileName(exe)})
    End Sub
End Module

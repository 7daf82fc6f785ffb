' Stand-in, compiled into the program: under Mono, My.Computer.Network.DownloadFile with showUI True
' throws NullReferenceException in its progress dialog, and Mono's DownloadFile does not create the
' destination's folder as the .NET Framework's does. This shadows My.Computer.Network: each DownloadFile
' call creates that folder and is handed on to Visual Basic's own DownloadFile, without the dialog.
Namespace My
    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property Network As RedeSemDialogo
            Get
                Return New RedeSemDialogo()
            End Get
        End Property
    End Class

    Friend Class RedeSemDialogo
        Inherits Global.Microsoft.VisualBasic.Devices.Network

        Public Shadows Sub DownloadFile(ByVal address As String, ByVal destinationFileName As String, ByVal userName As String, ByVal password As String, ByVal showUI As Boolean, ByVal connectionTimeout As Integer, ByVal overwrite As Boolean)
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(IO.Path.GetFullPath(destinationFileName)))
            MyBase.DownloadFile(address, destinationFileName, userName, password, False, connectionTimeout, overwrite)
        End Sub
    End Class
End Namespace

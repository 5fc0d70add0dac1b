'Stand-in for one member of Mono's Visual Basic runtime, compiled into PWS.exe only off Windows:
'there My.Computer.Network.DownloadFile with showUI True throws NullReferenceException from its progress dialog.
'The download is done by the runtime's own DownloadFile without that dialog; every other member of Network stays the runtime's.
Namespace My

    Partial Friend Class MyComputer

        Private ReadOnly m_Network As New MonoNetwork

        Public Shadows ReadOnly Property Network As MonoNetwork
            Get
                Return m_Network
            End Get
        End Property

    End Class

    Friend Class MonoNetwork
        Inherits Microsoft.VisualBasic.Devices.Network

        Public Shadows Sub DownloadFile(ByVal address As String, ByVal destinationFileName As String, ByVal userName As String, ByVal password As String,
                                        ByVal showUI As Boolean, ByVal connectionTimeout As Integer, ByVal overwrite As Boolean, ByVal onUserCancel As FileIO.UICancelOption)
            MyBase.DownloadFile(address, destinationFileName, userName, password, False, connectionTimeout, overwrite, onUserCancel)
        End Sub

    End Class

End Namespace

Namespace RenvoVel.ServicePublisher

    ''' <summary>
    ''' The library server's answer to an update request ("UpdateLibrary|version" on the sync port), as
    ''' the publisher's SyncSocket.StartConnectionUpdate returns it.
    ''' </summary>
    Public Enum AuthenticationResult As Integer
        ''' <summary>The server could not be reached.</summary>
        AuthenticationServerNotFound = 3
        ''' <summary>The new program was received; the updater takes over.</summary>
        AuthenticationProceedingToUpdate = 4
        ''' <summary>Receiving the new program failed.</summary>
        AuthenticationDownloadFailed = 5
        ''' <summary>The server has nothing newer.</summary>
        AuthenticationUpdateUpToDate = 6
        ''' <summary>The program folder may not be written by this user.</summary>
        AuthenticationNotAuthorisedToDownload = 7
    End Enum

End Namespace

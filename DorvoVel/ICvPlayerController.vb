''' <summary>
''' Contract for attaching to and detaching from a CvPlayer, with the attached player exposed
''' through MainPlayer.
''' </summary>
Interface ICvPlayerController
    Sub ConnectToPlayer(ByVal lpCntPlayer As PlayerControl.CvPlayer)
    Sub DisconnectFromPlayer()
    Property MainPlayer As PlayerControl.CvPlayer
End Interface

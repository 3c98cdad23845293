' Stand-in for the host program's shared module (namespace Zalnevel): the window messages that the
' host sends to its programs.
Namespace Zalnevel

    Public Module SharedModule

        ''' <summary>
        ''' Sent when the host locks the desktop and when it unlocks it (WM_APP range).
        ''' </summary>
        Public Enum WIN32_MESSAGES
            WM_REPOSITION = &H8001
            WM_UNLOCKED = &H8002
        End Enum

    End Module

End Namespace

Imports GBasicCS

Module GDeclaration
	Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)

    Public Enum eState
        EStateInit
        EStateRun
        EStatePause
        EStateOffSchedule
        EStateErrorDB
    End Enum

    Public Enum ELabel
        EmnuPause
        EmnuQuit
        EPause
        EOff
        EError
    End Enum

    Public Enum EUITSKPHDomain
        EUITDfrmGTSKPh
        EUISD350
        EUIGGlobal
    End Enum
End Module

Imports GBasicCS

''' <summary>
''' Shared declarations: a Sleep wrapper that passes milliseconds to the library's FSystem.Sleep,
''' the application state values, label identifiers and the UI domain identifiers.
''' </summary>
Module GDeclaration
	Sub Sleep(ByVal dwMilliseconds As Integer)
		GBasicGBGlobal_definst.GB.FSystem.Sleep(dwMilliseconds)
	End Sub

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

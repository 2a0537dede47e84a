' Holds the driver's settings: which paper sources recycle automatically, pre-insertion, deletion
' of expired levels, and the minimum head temperature. Load and Save keep the flags in the "Param"
' section of a GConfig. Load and LoadDefaultValues both derive MinTemperature from the coder, so
' the link _bll must be set before either is called. IsAutoRecycle maps a paper source to its
' recycle flag.
Imports GBasic
Imports GDevice.GDeclaration
Imports GKDLibCS

Friend Class GParam

    Public RecycleUp As Boolean
    Public RecycleFront As Boolean
    Public RecycleBack As Boolean
    Public RecycleStack1 As Boolean
    Public RecycleStack2 As Boolean
    Public RecycleStack3 As Boolean

    Public PreInsert As Boolean
    Public DeleteExpiredLevels As Boolean

    ''' <summary>
    ''' Save never writes this value; Load and LoadDefaultValues recompute it from the coder each
    ''' time.
    ''' </summary>
    Public MinTemperature As Integer

    Public Function Save(ByVal cfg As GConfig) As Boolean

        ' Each WriteBoolean result overwrites res and is never checked, so Save returns True
        ' whatever the writes report.
        Dim res As Boolean

        res = cfg.WriteBoolean("Param", "RecycleUp", RecycleUp)
        res = cfg.WriteBoolean("Param", "RecycleFront", RecycleFront)
        res = cfg.WriteBoolean("Param", "RecycleBack", RecycleBack)
        res = cfg.WriteBoolean("Param", "RecycleStack1", RecycleStack1)
        res = cfg.WriteBoolean("Param", "RecycleStack2", RecycleStack2)
        res = cfg.WriteBoolean("Param", "RecycleStack3", RecycleStack3)

        res = cfg.WriteBoolean("Param", "PreInsert", PreInsert)
        res = cfg.WriteBoolean("Param", "DeleteExpiredLevels", DeleteExpiredLevels)

        Return True

    End Function

    Public Function Load(ByVal cfg As GConfig) As Boolean

        Dim res As Boolean
        Dim err As CO_ERROR

        ' A key missing from the config takes the default given here: False for each recycle flag,
        ' True for PreInsert and DeleteExpiredLevels.
        res = cfg.ReadBoolean("Param", "RecycleUp", False, RecycleUp)
        res = cfg.ReadBoolean("Param", "RecycleFront", False, RecycleFront)
        res = cfg.ReadBoolean("Param", "RecycleBack", False, RecycleBack)
        res = cfg.ReadBoolean("Param", "RecycleStack1", False, RecycleStack1)
        res = cfg.ReadBoolean("Param", "RecycleStack2", False, RecycleStack2)
        res = cfg.ReadBoolean("Param", "RecycleStack3", False, RecycleStack3)

        res = cfg.ReadBoolean("Param", "PreInsert", True, PreInsert)
        res = cfg.ReadBoolean("Param", "DeleteExpiredLevels", True, DeleteExpiredLevels)

        Dim curTemp As Integer, setTemp As Integer
        ' GetCO370 reuses its command set while _bll is unchanged and rebuilds it for a new link.
        err = GetCO370().CO_ReadHeadTemperature(curTemp, setTemp)
        If err <> CO_ERROR.CO370_NO_ERROR Then
            setTemp = 57
        End If
        ' Example: a set point of 60 gives a minimum of 57; if the read fails, 57 is assumed,
        ' which gives 54.
        MinTemperature = setTemp - 3

        Return True

    End Function

    Public Sub LoadDefaultValues()

        RecycleUp = False
        RecycleFront = False
        RecycleBack = False
        RecycleStack1 = False
        RecycleStack2 = False
        RecycleStack3 = False

        ' PreInsert defaults to False here, while a missing key in Load defaults to True.
        PreInsert = False
        DeleteExpiredLevels = True

        Dim curTemp As Integer, setTemp As Integer
        Dim err As CO_ERROR

        ' Same derivation as Load, with the same fallback of 57.
        err = GetCO370().CO_ReadHeadTemperature(curTemp, setTemp)
        If err <> CO_ERROR.CO370_NO_ERROR Then
            setTemp = 57
        End If
        MinTemperature = setTemp - 3

    End Sub

    ''' <summary>
    ''' Several sources share one flag, the one of their first tray: LC1, LC4, LC5 and LC7 use
    ''' Stack1, and LC2 and LC6 use Stack2.
    ''' Any source not listed never recycles.
    ''' </summary>
    Public Function IsAutoRecycle(ByVal paperSource As EPaperSource) As Boolean
        Select Case paperSource
            Case EPaperSource.ePaperSourceLC1, _
                EPaperSource.ePaperSourceLC4, _
                EPaperSource.ePaperSourceLC5, _
                EPaperSource.ePaperSourceLC7
                Return RecycleStack1
            Case EPaperSource.ePaperSourceBW
                Return RecycleBack
            Case EPaperSource.ePaperSourceLC2, _
                EPaperSource.ePaperSourceLC6
                Return RecycleStack2
            Case EPaperSource.ePaperSourceLC3
                Return RecycleStack3
            Case EPaperSource.ePaperSourceFR
                Return RecycleFront
            Case EPaperSource.ePaperSourceUP
                Return RecycleUp
            Case Else
                Return False
        End Select
    End Function

End Class

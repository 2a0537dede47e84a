''' <summary>
''' Holds one shared global object per library, created with the module. GGUIState.Init reaches
''' GData, GUI, GSTATE and GBasic through these fields.
''' </summary>
Module UpgradeSupport
    Friend GAccountGAGlobal_definst As New GAccount.GAGlobal
    Friend GSafeGSGlobal_definst As New GSafe.GSGlobal
    Friend GBasicGBGlobal_definst As New GBasic.GBGlobal
    Friend GDataGDGlobal_definst As New GData.GDGlobal
    Friend GSaleGSLGlobal_definst As New GSale.GSLGlobal
    Friend GUIGUIGlobal_definst As New GUI.GUIGlobal
    Friend GSTATEGSGLobal_definst As New GSTATE.GSGLobal
End Module

''' <summary>
''' Globals of the driver, shared by the driver class and its dialog.
''' </summary>
Module GGlobal
    ' Catalogue des messages du pilote, chargé par Init
    Friend MMessage As GBasic.GMMessage
End Module

''' <summary>
''' One shared instance per library, created when the module is first used and kept for the life
''' of the program.
''' </summary>
Module UpgradeSupport
    Friend GBasicGBGlobal_definst As New GBasic.GBGlobal()
    Friend GUIGUIGlobal_definst As New GUI.GUIGlobal()
End Module

Imports GKDLibCS

''' <summary>
''' Explicit values 0 to 5 keep each member's number fixed, even if members are reordered.
''' </summary>
Friend Enum CoderSourceEnum As Integer
    Front = 0
    Rear = 1
    Stack1 = 2
    Stack2 = 3
    Stack3 = 4
    Up = 5
End Enum

''' <summary>
''' One shared instance per library, created when the module is first used and kept for the life
''' of the program.
''' </summary>
Module UpgradeSupport
    Friend GBasicGBGlobal_definst As New GBasic.GBGlobal()
    Friend GDataGDGlobal_definst As New GData.GDGlobal()
    Friend GSafeGSGlobal_definst As New GSafe.GSGlobal()
    Friend GUIGUIGlobal_definst As New GUI.GUIGlobal()
    Friend GDeviceGDevGlobal_definst As New GDevice.GDevGlobal()
    Friend GSDKeyDGSDKDGlobal_definst As New GSDKeyD.GSDKDGlobal()
    Friend GSDControlGSDGlobal_definst As New GSDControl.GSDGlobal()
End Module

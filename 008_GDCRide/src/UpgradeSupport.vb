''' <summary>
''' Creates one holder object per framework library for this project's code; the GBasic holder hands
''' out the same process-wide GGBasic as every other holder.
''' </summary>
Module UpgradeSupport
    Friend GBasicGBGlobal_definst As New GBasic.GBGlobal()
    Friend GUIGUIGlobal_definst As New GUI.GUIGlobal()
    Friend GDataGDGlobal_definst As New GData.GDGlobal()
    Friend GSafeGSGlobal_definst As New GSafe.GSGlobal()
    Friend GGPLApplication_definst As New GPLApplication.GGPLApplication()
End Module

''' <summary>
''' Holds shared global instances of the GBasic and GDevice libraries.
''' </summary>
Module UpgradeSupport

    ' added by Upgrade Support
    Friend GBasicGBGlobal_definst As GBasic.GBGlobal = New GBasic.GBGlobal
    Friend GDeviceGDevGlobal_definst As GDevice.GDevGlobal = New GDevice.GDevGlobal

End Module

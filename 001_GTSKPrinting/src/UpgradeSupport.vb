' Holds one shared instance each of the basic, device and application global objects, created with
' the module.
Option Strict Off
Option Explicit On
Imports GDevice

Imports GBasic.GFile
Imports GBasic.GFile.EFileExistError
Imports GBasic.GFile.EFileWriteError
Imports GBasic.GFile.EProcessError

Module UpgradeSupport
    Friend GBasicGBGlobal_definst As New GBasic.GBGlobal()
    Friend GDeviceGDevGlobal_definst As New GDevice.GDevGlobal()
    Friend GGPLApplication_definst As New GPLApplication.GGPLApplication()
End Module

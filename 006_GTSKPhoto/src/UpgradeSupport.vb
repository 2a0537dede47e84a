Imports GBasicCS

''' <summary>
''' Holds the shared library and application instances used throughout the program.
''' </summary>
Module UpgradeSupport
	Friend GBasicGBGlobal_definst As New GBasic.GBGlobal
	Friend GGPLApplication_definst As New GPLApplication.GGPLApplication
End Module

Option Strict Off
Option Explicit On

Module GGlobal
    ''' <summary>
    ''' Set by Init once its setup succeeds, so a failed setup runs again.
    ''' </summary>
    Public InitOK As Boolean

    '-- Error class
    Public MMessage As GBasic.GMMessage
    Public Config As GBasic.GConfig
    Public MDB As GBasic.GMDB

    Public MRideContract As GMRideContract

    '-- Constants
    Public Const CONTROL As Short = 1

    Public GDCRI As GGDCRide

    Public MHelp As New GBasic.GMHelp
End Module

' Brings up the task's shared services in a fixed order: the basic library, the device layer, the
' application layer, then the local configuration file and the message catalogue. Each step runs
' only while Init is still True, so the function returns False from the first step that fails. The
' local INI is looked for under the local path and, when it is not accessible, copied from the
' model folder under the G7 path before Config reads it. The message file name comes from that INI
' and is resolved against the G7 path.
Option Strict Off
Option Explicit On

Imports GBasic.GGBasic.EInitMessages
Imports GBasic.GGBasic

Imports GBasicCS.GConfig
Imports GBasicCS.GMessages
Imports GBasicCS.GTrace
Imports GBasicCS.GUtil

Imports GBasic
Imports GDevice

Public Class GGTSKPrinting
    Public Function Init() As Boolean

        ' FileIni supplies the path later given to Config.Init; FileModelIni is used only when the
        ' local copy is missing.
        Dim FileIni, FileModelIni As New GBasicFile 'basic file

        Dim sFileMessage = ""

        Init = UpgradeSupport.GBasicGBGlobal_definst.GB.Init(True, "", "")

        If Init Then Init = UpgradeSupport.GDeviceGDevGlobal_definst.GDev.Init()

        If Init Then Init = UpgradeSupport.GGPLApplication_definst.Init()

        'recherche du fichier ini
        If Init Then
            FileIni.Path = UpgradeSupport.GBasicGBGlobal_definst.GB.ConcatDirectoryFile(UpgradeSupport.GBasicGBGlobal_definst.GB.GLocalPath, "LocalIni\GTSKPrinting.INI")
            ' The accessibility result becomes the success flag, so a missing local INI leads to
            ' the model copy below.
            Init = FileIni.IsAccessible(False)
            If Not Init Then
                'copie le fichier modele vers le repertoire local
                FileModelIni.Path = UpgradeSupport.GBasicGBGlobal_definst.GB.ConcatDirectoryFile(UpgradeSupport.GBasicGBGlobal_definst.GB.G7Path, "ModelLocalINI\GTSKPrinting.INI")
                ' Copy's result replaces the flag, so a failed copy stops initialization before
                ' the INI is read.
                Init = FileModelIni.Copy(FileIni.Path, False)
            End If
        End If

        'lecture fichier ini
        If Init Then Config.Init(FileIni.Path)

        'lecture nom du fichier de message
        If Init Then
            ' A False result shows the not-found message and skips creating the message object.
            Init = Config.ReadString("Database", "Message", "", sFileMessage, False)
            If Not Init Then ErrorDisplay(GBasic.GGBasic.MessageForInit(EMessageNotFound) & " GTSKPrinting.ini", "")
        End If

        'creation objet message
        If Init Then
            sFileMessage = UpgradeSupport.GBasicGBGlobal_definst.GB.ConcatDirectoryFile(UpgradeSupport.GBasicGBGlobal_definst.GB.G7Path, sFileMessage)
            Init = MMessage.Init(sFileMessage)
            If Not Init Then ErrorDisplay(GBasic.GGBasic.MessageForInit(EMessageInitFirst) & " GTSKPrinting", "")
        End If

        ' Read whatever Init holds, with 100 as the default; Init is not reassigned, so the result
        ' depends only on the steps above.
        Config.ReadLong("Config", "Timer", 100, TimerValue)

    End Function
End Class

'----------------------------------------------------------------------------------------------
' Rows of the state database
'----------------------------------------------------------------------------------------------
' Insured and non-insured days sold on one day, and their value
Public Class GinsuredDay
    Public DateAnalyse As New GBDate
    Public QteAss As Integer
    Public QteNonAss As Integer
    Public QteTotale As Integer
    Public Montant As New GBDouble
End Class

' Value of an insured and of a non-insured day of a price group
Public Class GValJourAss
    Public PriceGroup_Code As New GBString
    Public ValAss As New GBDouble
    Public ValSansAss As New GBDouble
End Class

' Insurance rate of a usage duration, per organisation (CLUB, STGM, SNTF), child and adult
Public Class GASSU
    Public duree As Short
    Public CLUBEnfant As New GBDouble
    Public STGMEnfant As New GBDouble
    Public SNTFEnfant As New GBDouble
    Public CLUBAdulte As New GBDouble
    Public STGMAdulte As New GBDouble
    Public SNTFAdulte As New GBDouble
End Class

' Quantities, amounts and organisation shares of a usage duration
Public Class AssTmp
    Public duree As Short
    Public QuantiteE As Integer
    Public QuantiteA As Integer
    Public MontantE As New GBDouble
    Public MontantA As New GBDouble
    Public PrixCLUBEnfant As New GBDouble
    Public PrixSTGMEnfant As New GBDouble
    Public PrixSTNFEnfant As New GBDouble
    Public PrixCLUBAdulte As New GBDouble
    Public PrixSTGMAdulte As New GBDouble
    Public PrixSTNFAdulte As New GBDouble
End Class

' Defines a two-member enumeration whose first value is pinned at zero.
Option Strict Off
Option Explicit On

Module GDeclarationTSK

	Public Enum EUITSKPDomain
		EUITDfrmGTSKP = 0 '0
		EUITDTskPrinting
	End Enum

End Module

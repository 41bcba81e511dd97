' Gives fixed integer codes to cost fields for COM callers; members are grouped by topic, not by
' value. The value 0 is Undefined, so an uninitialized field reads as Undefined.
Imports System.Runtime.InteropServices

<ComVisible(True)>
Public Enum FieldIdEnum
	Undefined = 0
	FiscalYear = 25
	ReferenceCost = 44
	Units = 26

	Fee = 307
	GeneralAndAdministrative = 308
	Overhead = 309

	LearningSlope = 42
	RateSlope = 47
	Theory = 43

	PercentSpent = 33
	PercentTime = 34
	Peakness = 35

	RiskForm = 62
	LowInterpretation = 65
	HighInterpretation = 67
	DegreesOfFreedom = 118

	VerySimilarLowRange = 310
	VerySimilarHighRange = 311
	SimilarLowRange = 312
	SimilarHighRange = 313
	SomewhatDifferentLowRange = 314
	SomewhatDifferentHighRange = 315
	VeryDifferentLowRange = 316
	VeryDifferentHighRange = 317
End Enum

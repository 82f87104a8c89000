Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Partial Module Module1
	'took out(sEqL, strEqL, aT1) out w/public variables area
	Public Const PI4 As Single = 0.78539816339745 'PI/4
	''' <summary>
	''' Single keeps only about seven significant digits, so the extra digits of this literal are
	''' dropped when stored.
	''' </summary>
	Public Const PI As Single = 3.14159265358979 'PI ; can use Atn(1) * 4
	''' <summary>
	''' Standard gravity in ft/s², matching the foot-based units such as the cubic-foot dead volume.
	''' </summary>
	Public Const Gravity As Single = 32.174 ' acceleration due to gravity
	Public sDeadVolume As Single ' Storage or Control Valve deadvolume in cubic foot
	Public bRepeat As Boolean 'is there a repeat section
	Public sRepeatPercentInPipe As Single ' given percentage of liquid in PIPE
	Public bAutoAvailable As Boolean 'check to see if Auto Venting routine is available
	Public bBalancedTees As Boolean 'if balanced tees are used
	Public bAutomatic As Boolean 'checks if automatic mode exists
	Public bHose As Boolean 'checks if hosing exists
	'UPGRADE_WARNING: Lower bound of array errorArray was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-D904-4E26-9D5A-CC0DB5973875"'
	Public errorArray(500) As String
	''' <summary>
	''' Used to index errorArray, whose valid indices run 0 to 500, so it must stay within that
	''' range.
	''' </summary>
	Public errorcounter As Short
	Public bAddCheck As Boolean ' to determine if must record error
	Public sFillDensity As Single 'density of liquid
	Public bExtendedPipe As Boolean 'to check up to what pipe size was selected
	''' <summary>
	''' Each name gets its own one-character buffer; longer assignments are cut to the first
	''' character and an empty one is padded with a space.
	''' </summary>
	Public aT1, bH1 As New VB6.FixedLengthString(1) 'used in 1st Section
	Public bNozzlePortOne As Boolean ' to disregard Top Nozzle Connection for new fine
	Public bResearchVersion As Boolean 'to check if PPAdr.frm Research Version Open
	''' <summary>
	''' Declared Single despite the prefix, so fractional ratios such as 1.5 are kept.
	''' </summary>
	Public iVaporMultiplier As Single 'to enter ratio at which the density of the gas is greater than the liquid.
	Public sCylinderVolume As Single 'to determine water volume of cylinder if given in mass
	Public bFlagUnsavedData As Boolean 'To see if data was changed before extracting fine
	'UPGRADE_WARNING: Lower bound of array sEqL was changed from 1,1 to 0,0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-D904-4E26-9D5A-CC0DB5973875"'
	Public sEqL(60, 2) As Single 'equiv length array
	'UPGRADE_WARNING: Lower bound of array strEqL was changed from 1,1 to 0,0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-D904-4E26-9D5A-CC0DB5973875"'
	Public strEqL(60, 2) As String 'equiv length array
	Public bContinueCalc As Boolean ' to continue the calculations after the end of liquid has come
	'UPGRADE_WARNING: Lower bound of array strSecPipeName_a was changed from 1,1 to 0,0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-D904-4E26-9D5A-CC0DB5973875"'
	Public strSecPipeName_a(500, 2) As String 'Stores the name of the pipe
	'UPGRADE_WARNING: Lower bound of array sSectionPipeData_a was changed from 1,1 to 0,0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-D904-4E26-9D5A-CC0DB5973875"'
	Public sSectionPipeData_a(500, 36) As Single 'Stores the positive critical flow factor and the discharge coefficient of the pipe
	'UPGRADE_WARNING: Lower bound of array bPipeSizeFixed was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-D904-4E26-9D5A-CC0DB5973875"'
	Public bPipeSizeFixed(500) As Boolean
	'UPGRADE_WARNING: Lower bound of array bNozzlePort16 was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-D904-4E26-9D5A-CC0DB5973875"'
	Public bNozzlePort16(500) As Boolean
	'UPGRADE_WARNING: Lower bound of array sSectionSpecValve was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-D904-4E26-9D5A-CC0DB5973875"'
	Public sSectionSpecValve(500) As String
	'UPGRADE_WARNING: Lower bound of array strPipeNames_a was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-D904-4E26-9D5A-CC0DB5973875"'
	Public strPipeNames_a(77) As String ' Array of pipe names
	'UPGRADE_WARNING: Lower bound of array sPipeParameter_a was changed from 1,1 to 0,0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-D904-4E26-9D5A-CC0DB5973875"'
	Public sPipeParameter_a(77, 2) As Single
	'UPGRADE_WARNING: Lower bound of array iPipeMaxPsi_ar was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-D904-4E26-9D5A-CC0DB5973875"'
	Public iPipeMaxPsi_ar(77) As Short
	Public sTWOmin As Single 'Density value at 2.00 psia
	Public bHalfRound As Boolean ' To see if dilution is half round (for numbers other than 4 choice)
	Public bAutoBal As Boolean 'Setting for Auto or Manual Balance if bAutomatic holds true
	'UPGRADE_WARNING: Lower bound of array sDensity_a was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-D904-4E26-9D5A-CC0DB5973875"'
	Public sDensity_a(1200) As Single ' stores density of saturated liquid and saturated vapor
	Public p8 As Single 'value to determine whether EQ is applicable
	'UPGRADE_WARNING: Lower bound of array sSpecificRate_a was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-D904-4E26-9D5A-CC0DB5973875"'
	Public sSpecificRate_a(1100) As Single
	Public iIncrementPipeSizes As Short 'to record the number of times that the pipe size was incremented
	Public sConverge As Single 'used in convergent formula
	''' <summary>
	''' Both are Short, so any fractional pressure assigned here is rounded to a whole number.
	''' </summary>
	Public iPstorage, iPminimum As Short 'pressure at fully open control valve and pressure 0.5psi above ambient
	Public bMarker1 As Boolean 'marks whether it is during the discharge or vaporization period
	''' <summary>
	''' Double, while sTimeDischarge is Single, so comparing the two widens the Single value.
	''' </summary>
	Public sEndofLiquidTime As Double 'time at which the point of end of liquid typed in when performing before end of liquid calculations
	Public bResultsExist As Boolean 'checks whether calculations were performed
	Public strQuantityUnit As String 'new
	''' <summary>
	''' Both are Short, so section counts are limited to 32767, well above the 500 section rows.
	''' </summary>
	Public iCurrentSecInd, iTotNumberOfSections As Short 'to check which section has been worked on
	Public sWeightInCyl As Single 'total weight inside cylinder
	Public iNumberCyl As Short 'number of cylinders
	Public sTotalWeightDischarged As Single 'Total weight discharged for all cylinders or tanks
	Public ValveCode As Short
	Public bRegisterNow As Boolean
	Public bRegistered As Boolean
	Public bFAT As Boolean
	Public bRateSpec As Boolean
	Public tempstoragefile As String
	Public bDefaultPrinter As Boolean
	''' <summary>
	''' In VB.NET both names take the trailing type, so bUnitsEng and bFixCode are each Boolean.
	''' </summary>
	Public bUnitsEng, bFixCode As Boolean
	''' <summary>
	''' Private, so only code inside Module1, including its other partial files, can read or set
	''' this.
	''' </summary>
	Private bConverted As Boolean
	''' <summary>
	''' Code comparing this must use the exact lowercase text "lb" or "kg".
	''' </summary>
	Public strSystemType As String 'lb=imperial system, kg=metric
	Public TPipe As Single
	Public sTimeDischarge As Single
End Module

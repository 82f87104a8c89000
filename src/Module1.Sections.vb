Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Module Module1
    'MODULE:  MODULE1
    'PURPOSE: Global variable declarations and Sub procedures.
    '
    '------------------------------------------------------------------------------

    'Variables used to manipulate Index array
    '****************************************************************************************************************************
    'MODULE5 ROUTINES

    Public Sub PIPESIZEINPUT()

        'ANY CHANGES TO THIS SUBROUTINE MUST ALSO INCORPORATE THOSE CHANGES INTO FRMEFFDATAENTER MODULE5.
        Dim iEqPipeSize As Short
        Dim s1 As String

        ' Schedule text is compared after Trim and is case-sensitive; unmatched text leaves column
        ' 22 as it was, and only a 0 there is replaced by code 3 below.
        If Trim(strSecPipeName_a(iCurrentSecInd, 2)) = "40T" Or Trim(strSecPipeName_a(iCurrentSecInd, 2)) = "DFT" Then sSectionPipeData_a(iCurrentSecInd, 22) = 3
        If Trim(strSecPipeName_a(iCurrentSecInd, 2)) = "80T" Then sSectionPipeData_a(iCurrentSecInd, 22) = 1
        If Trim(strSecPipeName_a(iCurrentSecInd, 2)) = "40W" Then sSectionPipeData_a(iCurrentSecInd, 22) = 4
        If Trim(strSecPipeName_a(iCurrentSecInd, 2)) = "80W" Then sSectionPipeData_a(iCurrentSecInd, 22) = 2

        'Default code for pipe type until later code made
        If sSectionPipeData_a(iCurrentSecInd, 22) = 0 Then sSectionPipeData_a(iCurrentSecInd, 22) = 3

        s1 = Trim(strSecPipeName_a(iCurrentSecInd, 1))

        'Code added to change array code number for pipe size to integer from string strSecPipeName_a(iCurrentSecInd,1)
        Select Case s1
            ' Nominal sizes map to 1 to 14 in ascending order; "0" or any unlisted text leaves the
            ' size at 0, which marks the size as not fixed.
            Case "1/4"
                iEqPipeSize = 1
            Case "3/8"
                iEqPipeSize = 2
            Case "1/2"
                iEqPipeSize = 3
            Case "3/4"
                iEqPipeSize = 4
            Case "1"
                iEqPipeSize = 5
            Case "1 1/4"
                iEqPipeSize = 6
            Case "1 1/2"
                iEqPipeSize = 7
            Case "2"
                iEqPipeSize = 8
            Case "2 1/2"
                iEqPipeSize = 9
            Case "3"
                iEqPipeSize = 10
            Case "4"
                iEqPipeSize = 11
            Case "5"
                iEqPipeSize = 12
            Case "6"
                iEqPipeSize = 13
            Case "8"
                iEqPipeSize = 14
            Case "0"
                iEqPipeSize = 0
        End Select
        sSectionPipeData_a(iCurrentSecInd, 5) = iEqPipeSize
        'End of code change

        If iEqPipeSize = 0 Then
            bPipeSizeFixed(iCurrentSecInd) = False
        Else
            bPipeSizeFixed(iCurrentSecInd) = True
        End If

    End Sub
    '----------------------------------------------------------------------------------

    '***************************************************************************************************************
    '	 MODULE5 ROUTINES

    Public Sub PIPEVOLUME()
        Dim J1Index, ips1 As Short
        For J1Index = 1 To iTotNumberOfSections
            'COMPUTE PRECISE VOLUME IN PIPE
            FindPS1(J1Index, ips1)
            ' 0.7853982 is pi/4, so this is bore area times length; dividing by 144 turns square
            ' inches into square feet. Example: diameter 1.049 and length 10 give 0.0600. Sections
            ' with length 900 or column 11 of 9999 keep their previous column 15.
            If Not sSectionPipeData_a(J1Index, 3) = 900 And Not sSectionPipeData_a(J1Index, 11) = 9999 Then sSectionPipeData_a(J1Index, 15) = 0.7853982448577881 * (sPipeParameter_a(ips1, 1) ^ 2) * sSectionPipeData_a(J1Index, 3) / 144
        Next
    End Sub
    '*****************************************************************************************************************
    '	 MODULE 5 ROUTINES

    'Finds pipe size array # for standard size pipe
    'or for equivalent pipe size.

    Public Sub FindPS1(ByRef iJ1Index As Integer, ByRef ips1 As Integer)
        ' Column 5 below 100 is a standard size number; 100 and above holds an equivalent size
        ' offset by 100. Either way the schedule code selects a block of iIncrementPipeSizes rows.
        If sSectionPipeData_a(iJ1Index, 5) < 100 Then
        Else
            'finds equivalent diam.
            ips1 = (sSectionPipeData_a(iJ1Index, 22) - 1) * iIncrementPipeSizes + (sSectionPipeData_a(iJ1Index, 5) - 100)
            Exit Sub
        End If
        'finds standard diam.
        ips1 = sSectionPipeData_a(iJ1Index, 5) + iIncrementPipeSizes * (sSectionPipeData_a(iJ1Index, 22) - 1)
    End Sub

    '****************************************************************
    '	 MODULE5 ROUTINES


    Public Sub RoundToTenth(ByRef Number As Single)
        Dim fractional_part, rounding As Single

        Number = Number * 10
        ' Int floors, so ties round upward for negatives too: 0.25 becomes 0.3 and -1.25 becomes
        ' -1.2.
        fractional_part = Number - Int(Number)

        Select Case fractional_part
            Case Is >= 0.5
                rounding = 1
            Case Is < 0.5
                rounding = 0
        End Select
        Number = Int(Number) + rounding
        Number = Number / 10
    End Sub

    '***********************************************************************************
    'MODULE5 ROUTINES

    Public Sub CORRECTIONFACT(ByRef P0 As Object, ByRef J1 As Integer, ByRef iFeedSecInd As Integer, ByRef sPercentInPipe As Single)

        'THIS Sub COMPUTES THE CORRECTION FACTOR FOR THE SLUG CURVE in actuality.
        'ANY CHANGES TO THIS SUBROUTINE MUST ALSO INCORPORATE THOSE CHANGES INTO FRMEFFDATAENTER MODULE5.
        'IF THIS SECTION IS SHOWING 100% OF IDENT SECTION PUMP THEN SKIP CHECKS

        Dim sLocalPercent As Single
        Dim sCorrectionFac1, sCorrectionFac2 As Single
        Dim sP, sMinorPercentOfMajorFlw, sPowA, sPowB, sCorrectionFac3Lower As Single
        Dim bSmallPipeInLargeSystem As Boolean
        Dim sDifference As Single
        Dim sPowA50, sPowB50, sPowC50, sPowD50, sPowE50 As Single
        Dim sThruTeePipeDensityCorrection As Single
        Dim sPercentThruPipe As Single
        Dim i, iB As Short

        ' Sections with column 24 of 1 or more keep whatever column 31 already holds.
        If sSectionPipeData_a(J1, 24) >= 1 Then
            'Change check of mechanical room section to exclude from setting correction factor =1  12/08/01
            'THIS CODE MUST JUSTIFY CHECK MODS IN  CALCFLOWINAOBRANCHSGRIDS
            Exit Sub
        End If

        ' Extended pipe forces a factor of 1 before any tee logic, so none of the split rules
        ' below apply.
        If bExtendedPipe Then
            'This constant takes precedence over research constant
            sSectionPipeData_a(J1, 31) = 1
            Exit Sub
        End If

        Dim sSplitPercent As Single
        Dim sSplitRatio As Single
        ' These coefficients depend only on fill density. At 0.5, sP = -0.438 and sPowB = 0.315.
        sP = (-0.26 * (sFillDensity ^ 2)) + (0.0091 * sFillDensity) - 0.3773
        sPowB = (0.2 * (sFillDensity ^ 2)) - (0.17 * sFillDensity) + 0.35

        ' At fill density 0.5, sPowC50 = 0.42 and sPowD50 = 0.04.
        sPowC50 = 0.44 * sFillDensity + 0.2
        sPowD50 = -0.38 * sFillDensity + 0.23

        sCorrectionFac3Lower = 2.3033
        sCorrectionFac2 = -2.2349
        sPowE50 = 0.3223
        sPowB50 = -0.3044
        sPowA50 = -0.5945

        'Find the identical pipe section number for the section when section being evaluated is a branch
        iFeedSecInd = 0
        ' This search keys on the global iCurrentSecInd, not J1, so callers must set
        ' iCurrentSecInd to the section being corrected. The first section whose end node matches
        ' this start node wins; with no match iFeedSecInd stays 0 and row 0 is read below.
        For i = 1 To iTotNumberOfSections
            If sSectionPipeData_a(iCurrentSecInd, 1) = sSectionPipeData_a(i, 2) Then
                iFeedSecInd = i                'Identical pipe section number index
                Exit For
            End If
        Next

        'Find the identical pipects matching branch section if it exists or set to 0 if does not exist
        iB = 0
        For i = 1 To iTotNumberOfSections
            If (sSectionPipeData_a(iCurrentSecInd, 1) = sSectionPipeData_a(i, 1)) And (i <> iCurrentSecInd) Then
                iB = i                           'iB = 0 means no matching bush pipe branch
                Exit For
            End If
        Next

        If iB = 0 Then	 'There is no matching minor flow tee branch, this ident tee section has 100% flow and correction factor = 1
            sSectionPipeData_a(iCurrentSecInd, 31) = 1
            ' The feed section's column 31 is read as it stands, so the feed must be corrected
            ' before its branches; AUTOSORT moves feeding sections ahead of the sections they
            ' feed.
            sSectionPipeData_a(iCurrentSecInd, 31) = sSectionPipeData_a(iFeedSecInd, 31)
            Exit Sub
        End If

        'Next the identical pipe is checked for small pipe in large system
        bSmallPipeInLargeSystem = False
        If (sSectionPipeData_a(iFeedSecInd, 16) = 0 And sSectionPipeData_a(iFeedSecInd, 3) < 70) Then bSmallPipeInLargeSystem = True 'sm pipe large system

        'Equations are expressed as percent instead of ratio
        sMinorPercentOfMajorFlw = 100 * sSectionPipeData_a(J1, 13) / sSectionPipeData_a(iFeedSecInd, 13)
        ' Only an exact value of 100 takes this shortcut.
        If sMinorPercentOfMajorFlw = 100 Then 'Use correction factors for previously calculated identical pipe section
            sSectionPipeData_a(J1, 31) = sSectionPipeData_a(iFeedSecInd, 31)
            Exit Sub
        End If

        'NOTE: % THRU BUSTEE VARIABLES ARE MINOR AND BUSHING PERCENTS OF INCOMING FLOWS.
        If sSectionPipeData_a(J1, 16) <> 1 Then
            ' A side-outlet branch up to 40 percent uses its own share; any other split uses the
            ' complement, capped at 50. Example: own 25 gives 0.25, own 70 gives 0.30, and own 20
            ' on a type 3 tee gives 80, capped to 0.50.
            If sSectionPipeData_a(J1, 16) = 2 And sMinorPercentOfMajorFlw <= 40 Then    'sideoutlet tee branch
                sSplitPercent = sMinorPercentOfMajorFlw
            Else
                sSplitPercent = 100 - sMinorPercentOfMajorFlw
            End If

            Select Case sSplitPercent
                Case Is > 50
                    sSplitPercent = 50
            End Select

            sSplitRatio = sSplitPercent / 100

            ' Row 1 is the reference for column 17, so it must stay first; a zero there makes the
            ' ratio infinite.
            sPercentThruPipe = sSectionPipeData_a(J1, 17) / sSectionPipeData_a(1, 17)

            ' Above 0.95 the correction is fixed at 0.9 instead of following the linear formula.
            Select Case sPercentThruPipe
                Case Is <= 0.95
                    sThruTeePipeDensityCorrection = 1 - (sPowC50 + sPowD50 * sPercentThruPipe)
                Case Else
                    sThruTeePipeDensityCorrection = 0.9
            End Select

            sCorrectionFac1 = 1 - (sPowA * (sSplitRatio ^ 2) + sP * sSplitRatio + sPowB)

            ' Case 0.4 To 0.55 includes both ends, and densities above 0.55 up to 1.2 fall to Case
            ' Else. A negative sCorrectionFac1 raised to these fractional powers gives NaN.
            Select Case sFillDensity		 'Factors used to get minor flow section corr factor
                Case Is < 0.4
                    sCorrectionFac1 = (sThruTeePipeDensityCorrection ^ 0.3) * (sCorrectionFac1 ^ 0.2)
                Case 0.4 To 0.55
                    sCorrectionFac1 = (sThruTeePipeDensityCorrection ^ 0.5) * (sCorrectionFac1 ^ 0.4)
                Case Is > 1.2
                    sCorrectionFac1 = (sThruTeePipeDensityCorrection ^ 0.4) * (sCorrectionFac1 ^ 0.3)
                Case Else
                    sCorrectionFac1 = (sCorrectionFac1 ^ 0.6) * (sThruTeePipeDensityCorrection ^ 0.5)
            End Select

            'check to see if the two branches have drastic pipe size difference
            sDifference = Math.Abs(sSectionPipeData_a(iFeedSecInd, 31) - 1)

            If Not bSmallPipeInLargeSystem And sDifference > 0.1 Then
                sCorrectionFac1 = sCorrectionFac1 * 0.85
            End If

            If sSectionPipeData_a(iFeedSecInd, 31) = 1 And bSmallPipeInLargeSystem Then
                sCorrectionFac1 = sCorrectionFac1 * 1.1
            End If

            'prevents the branch from being the dominant one in the tee by a large percentage
            If sPercentInPipe > 0.8 Then
                sCorrectionFac1 = sCorrectionFac1 * 0.8
            End If

            If sSectionPipeData_a(iFeedSecInd, 31) >= 0.8 Then
                sCorrectionFac1 = sCorrectionFac1 * sSectionPipeData_a(iFeedSecInd, 31)
            End If

            ' The floor comes after all multipliers, so it bounds the final factor whenever the
            ' share used exceeds 20 percent.
            If (sSplitRatio > 0.2) And (sCorrectionFac1 < 0.525) Then sCorrectionFac1 = 0.525

            ' Type 3 tees do not store this value; it becomes the sibling-flow factor in the
            ' balance at L1.
            If sSectionPipeData_a(J1, 16) = 3 Then GoTo L1

            sSectionPipeData_a(J1, 31) = sCorrectionFac1
            Exit Sub
        End If

        'bullhead tee branch
        sSectionPipeData_a(J1, 31) = 1

        ' At exactly 50 either branch gives 50.
        If sMinorPercentOfMajorFlw < 50 Then
            sLocalPercent = sMinorPercentOfMajorFlw 'Computes value to extrapolate for feed pipe
        Else
            sLocalPercent = 100 - sMinorPercentOfMajorFlw
        End If

        sPercentThruPipe = sSectionPipeData_a(J1, 17) / sSectionPipeData_a(1, 17)

        ' At a ratio of 0.5 this gives 1 - (-0.3044 + 0.1612) = 1.143.
        sThruTeePipeDensityCorrection = 1 - (sPowB50 + sPowE50 * sPercentThruPipe)

        'Computes correction for minor pipe at 40% to 50% and 50% to 60% thru tee-pipe.
        sCorrectionFac1 = 1 - (sPowA50 + sCorrectionFac3Lower * (sLocalPercent / 100) + sCorrectionFac2 * (sLocalPercent / 100) ^ 2)

        Select Case sLocalPercent
            Case Is >= 35
                sCorrectionFac1 = sCorrectionFac1 * (sThruTeePipeDensityCorrection ^ 2)
            Case Is < 35
                sCorrectionFac1 = (sThruTeePipeDensityCorrection ^ 1) * (sCorrectionFac1 ^ 2.5)
        End Select

        ' sLocalPercent is never above 50, so this branch runs only for splits above 47 and up to
        ' 50 percent, and it copies the feed section's factor unchanged.
        If sLocalPercent > 47 And sLocalPercent < 55 Then
            sCorrectionFac1 = sSectionPipeData_a(iFeedSecInd, 31)
            sSectionPipeData_a(J1, 31) = sCorrectionFac1
            Exit Sub
        End If

        If bExtendedPipe Then sCorrectionFac1 = 0.9 * sCorrectionFac1 'If slug flow then it further decreases volume

        sCorrectionFac1 = sCorrectionFac1 * sSectionPipeData_a(iFeedSecInd, 31)

        ' Above 50 percent this section is the major branch, so sCorrectionFac1 goes into the
        ' balance at L1 instead of being stored.
        If sMinorPercentOfMajorFlw <= 50 Then
            sSectionPipeData_a(J1, 31) = sCorrectionFac1
            Exit Sub
        End If

' The section gets whatever flow-weighted factor is left after the sibling's share: (feed flow -
' sCorrectionFac1 * sibling flow) / own flow. With feed 100, sibling 40, own 60 and
' sCorrectionFac1 0.8 this gives (100 - 32) / 60 = 1.13. Zero own flow gives an infinite or NaN
' factor.
L1:
        'Compute correction at iFeedSecInd if minor thru tee is from 50% to 100% of incoming flow with this tee-pipe geometry.
        sSectionPipeData_a(J1, 31) = (sSectionPipeData_a(iFeedSecInd, 13) - sCorrectionFac1 * sSectionPipeData_a(iB, 13)) / sSectionPipeData_a(J1, 13)

    End Sub
    '********************************************************************************************************************************************************
    'MODULE5 ROUTINES

    Public Sub TEESPLITCHECK()

        'IMPORTANT:  This routine inserts the check for checking section solutions for flow in thru tees in terms of allocation of flow to the branch.
        Dim sLimit As Single
        Dim iB As Short
        Dim sPercentAtBTee As Single
        Dim sLimitStr As String
        Dim J1 As Short

        ' Section 1 is not checked for a supply connection. The loop drives the global
        ' iCurrentSecInd, which is left past iTotNumberOfSections afterwards.
        For iCurrentSecInd = 2 To iTotNumberOfSections
            For J1 = 1 To iTotNumberOfSections
                If sSectionPipeData_a(iCurrentSecInd, 1) = sSectionPipeData_a(J1, 2) Then GoTo 1001
            Next J1
            errorcounter = errorcounter + 1
            ' Messages are stored only while the counter is below 500, so errorArray needs indices
            ' up to 499; the counter keeps counting past that.
            If errorcounter < 500 Then errorArray(errorcounter) = "NOTE: Sec " & sSectionPipeData_a(iCurrentSecInd, 1) & " to " & sSectionPipeData_a(iCurrentSecInd, 2) & "has no supply connection."
            bFAT = True
            GoTo 1000
1001:

            If sSectionPipeData_a(iCurrentSecInd, 24) >= 1 Then GoTo 1000

            If sSectionPipeData_a(iCurrentSecInd, 16) = 0 Then GoTo 1000

            'Above if then statement excludes MR sections from this TEE check
            For iB = 2 To iTotNumberOfSections
                If iB = iCurrentSecInd Then GoTo 1002
                If sSectionPipeData_a(iCurrentSecInd, 1) = sSectionPipeData_a(iB, 1) Then GoTo 1003
1002:
            Next iB

            errorcounter = errorcounter + 1
            If errorcounter < 500 Then errorArray(errorcounter) = "Sec " & sSectionPipeData_a(iCurrentSecInd, 1) & " to " & sSectionPipeData_a(iCurrentSecInd, 2) & " shows tee branch with no matching branch"
            bFAT = True
            GoTo 1000

1003:       'NOTE THAT CALCULATION OF %THRU GETS THE WORK DONE.
            ' The share is taken of the two branches' combined flow, not of the feed flow used in
            ' CORRECTIONFACT. Example: 30 and 70 give 30.0.
            sPercentAtBTee = 100 * sSectionPipeData_a(iCurrentSecInd, 13) / (sSectionPipeData_a(iB, 13) + sSectionPipeData_a(iCurrentSecInd, 13))

            'rounds off to one place behind decimal
            sPercentAtBTee = CSng(VB6.Format(Str(sPercentAtBTee), "##.0"))

            ' Research messages also use up the 500 message slots.
            If bResearchVersion Then
                If sSectionPipeData_a(iCurrentSecInd, 16) = 1 Then
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then errorArray(errorcounter) = "INFO Sec " & sSectionPipeData_a(iCurrentSecInd, 1) & " to " & sSectionPipeData_a(iCurrentSecInd, 2) & " bullhead tee flow branch carries " & VB6.Format(Str(sPercentAtBTee), "#0.0") & " percent of flow"
                End If

                If sSectionPipeData_a(iCurrentSecInd, 16) = 2 Then
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then errorArray(errorcounter) = "INFO Sec " & sSectionPipeData_a(iCurrentSecInd, 1) & " to " & sSectionPipeData_a(iCurrentSecInd, 2) & " sideoutlet tee branch carries " & VB6.Format(Str(sPercentAtBTee), "#0.0") & " percent of flow"
                End If
            End If

            ' Bullhead tees warn below 30 percent; side-outlet tees warn outside 10 to 35 percent,
            ' with both ends allowed. Each warning writes two messages.
            If sSectionPipeData_a(iCurrentSecInd, 16) = 1 Then
                sLimit = 30
                sLimitStr = Str(sLimit)
                If sPercentAtBTee < sLimit Then
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then errorArray(errorcounter) = "WARNING:  Sec " & sSectionPipeData_a(iCurrentSecInd, 1) & " to " & sSectionPipeData_a(iCurrentSecInd, 2) & " bullhead tee minor flow branch carries " & VB6.Format(Str(sPercentAtBTee), "#0.0") & " percent of flow."
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then errorArray(errorcounter) = " This is below limit of " & sLimitStr & "%"
                    bFAT = True
                End If
            End If

            sLimit = 10

            If sSectionPipeData_a(iCurrentSecInd, 16) = 2 And sPercentAtBTee < sLimit Then
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then errorArray(errorcounter) = "WARNING:  Sec " & sSectionPipeData_a(iCurrentSecInd, 1) & " to " & sSectionPipeData_a(iCurrentSecInd, 2) & " sideoutlet tee branch carries " & VB6.Format(Str(sPercentAtBTee), "#0.0") & " percent of flow."
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then errorArray(errorcounter) = " This is below limit of " & VB6.Format(Str(sLimit / 100), "#%")
                bFAT = True
            End If

            sLimit = 35

            If sSectionPipeData_a(iCurrentSecInd, 16) = 2 And sPercentAtBTee > sLimit Then
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then errorArray(errorcounter) = "WARNING:  Sec " & sSectionPipeData_a(iCurrentSecInd, 1) & " to " & sSectionPipeData_a(iCurrentSecInd, 2) & " sideoutlet tee branch carries " & VB6.Format(Str(sPercentAtBTee), "#0.0") & " percent of flow."
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then errorArray(errorcounter) = " This is above limit of " & VB6.Format(Str(sLimit / 100), "#%")
                bFAT = True
            End If
1000:
        Next iCurrentSecInd

    End Sub


    '**************************************************************************************************************
    'MODULE5 ROUTINES
    Public Sub AUTOSORT()

        'Sorts the sections so that each section comes after the section that feeds it.
        'When a later section i feeds section j, section i is moved up to position j
        'and sections j to i - 1 are moved down by one.
        Dim j As Short, iB As Short, i As Short, k As Short, jcompleteflagoff As Short
        Dim sMajorIndex(,) As Single
        Dim strNamesArrayCleaner(,) As String

        ' Sorting runs only while bFlagUnsavedData is set.
        If Not bFlagUnsavedData Then Exit Sub

        ReDim sMajorIndex(iTotNumberOfSections + 1, 29) 'dim as 0 to n + 1 which allows arry expansion by 1. (0 to n,0 to 29)
        ReDim strNamesArrayCleaner(iTotNumberOfSections + 1, 2) 'only has 0 to 2 columns

' Passes repeat until a full pass moves nothing, since one move can leave another feeder behind
' its branch.
tryNewPass1:
        jcompleteflagoff = 0

        For j = 2 To iTotNumberOfSections
            For i = 1 To iTotNumberOfSections 'Find a later section that feeds section j
                ' Only a feeder placed after the section it feeds is moved; a feeder already
                ' earlier is left alone.
                If sSectionPipeData_a(j, 1) = sSectionPipeData_a(i, 2) And j < i Then

                    'STEP ONE:  SAVING SECTION j AND FOLLOWING SECTIONS
                    For iB = j To iTotNumberOfSections
                        ' Only columns 1 to 4, 6 to 12, 20, 23, 24, 29 and both name fields move
                        ' with a section; every other column, including numeric column 5, stays at
                        ' its row position.
                        For k = 1 To 12
                            Select Case k
                                Case 1 To 4
                                    sMajorIndex(iB, k) = sSectionPipeData_a(iB, k)
                                Case 5
                                    strNamesArrayCleaner(iB, 1) = strSecPipeName_a(iB, 1)
                                Case 6
                                    strNamesArrayCleaner(iB, 2) = strSecPipeName_a(iB, 2)
                                    sMajorIndex(iB, k) = sSectionPipeData_a(iB, k)
                                Case 7 To 12
                                    sMajorIndex(iB, k) = sSectionPipeData_a(iB, k)
                            End Select
                        Next k

                        sMajorIndex(iB, 20) = sSectionPipeData_a(iB, 20)
                        sMajorIndex(iB, 23) = sSectionPipeData_a(iB, 23)
                        sMajorIndex(iB, 24) = sSectionPipeData_a(iB, 24)
                        sMajorIndex(iB, 29) = sSectionPipeData_a(iB, 29)

                    Next iB

                    'STEP TWO:  MOVING SECTION i INFO INTO SECTION j
                    For k = 1 To 12
                        Select Case k
                            Case 1 To 4
                                sSectionPipeData_a(j, k) = sSectionPipeData_a(i, k)
                            Case 5
                                strSecPipeName_a(j, 1) = strSecPipeName_a(i, 1)
                            Case 6
                                strSecPipeName_a(j, 2) = strSecPipeName_a(i, 2)
                                sSectionPipeData_a(j, k) = sSectionPipeData_a(i, k)
                                sSectionPipeData_a(j, 20) = sSectionPipeData_a(i, 20)
                                sSectionPipeData_a(j, 23) = sSectionPipeData_a(i, 23)
                                sSectionPipeData_a(j, 24) = sSectionPipeData_a(i, 24)
                                sSectionPipeData_a(j, 29) = sSectionPipeData_a(i, 29)
                            Case 7 To 12
                                sSectionPipeData_a(j, k) = sSectionPipeData_a(i, k)
                        End Select
                    Next k

                    'STEP THREE:  MOVING SECTIONS j TO i - 1 DOWN BY ONE
                    For iB = j + 1 To i
                        For k = 1 To 12
                            Select Case k
                                Case 1 To 4
                                    sSectionPipeData_a(iB, k) = sMajorIndex(iB - 1, k)
                                Case 5
                                    strSecPipeName_a(iB, 1) = strNamesArrayCleaner(iB - 1, 1)
                                Case 6
                                    strSecPipeName_a(iB, 2) = strNamesArrayCleaner(iB - 1, 2)
                                    sSectionPipeData_a(iB, k) = sMajorIndex(iB - 1, k)
                                    sSectionPipeData_a(iB, 20) = sMajorIndex(iB - 1, 20)
                                    sSectionPipeData_a(iB, 24) = sMajorIndex(iB - 1, 24)
                                    sSectionPipeData_a(iB, 29) = sMajorIndex(iB - 1, 29)
                                    sSectionPipeData_a(iB, 23) = sMajorIndex(iB - 1, 23)
                                Case 7 To 12
                                    sSectionPipeData_a(iB, k) = sMajorIndex(iB - 1, k)
                            End Select
                        Next k
                    Next iB

                    jcompleteflagoff = 1
                End If
            Next i
        Next j
        'Now we clear it out decause it may take two passes; so we put it in a loop
        If jcompleteflagoff = 0 Then
            Array.Clear(sMajorIndex, 0, sMajorIndex.Length)
            Array.Clear(strNamesArrayCleaner, 0, strNamesArrayCleaner.Length)

            Exit Sub
        End If

        'reset for next sort
        GoTo tryNewPass1


    End Sub

    '******************************************************************************************************************************************
    Function FileExist(ByRef testName As String) As Boolean
        'Checks to see if the file exists by opening it for input.
        Dim filenum As Short
        ' Any error while opening or closing returns False, so False does not prove the file is
        ' absent.
        On Error GoTo writeerror

        filenum = FreeFile()
        FileOpen(filenum, testName, OpenMode.Input)
        FileClose(filenum)
        FileExist = True

        Exit Function
writeerror:
        FileExist = False
    End Function


End Module

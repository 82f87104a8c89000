Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module Module1
    ''' <summary>
    ''' Runs the whole NOVEC 1230 calculation. It validates the sections in sSectionPipeData_a,
    ''' converts metric input to English units, iterates pressures and flows, appends warnings to
    ''' errorArray, converts back and calls WriteResults. When bAutomatic is set and the extended
    ''' method is needed, it leaves by Exit Sub with bRepeat, bExtendedPipe and sRepeatPercentInPipe
    ''' set. On that path ListErrors and WriteResults are not called, and metric inputs stay in
    ''' English units.
    ''' </summary>
    Sub CalcNOVEC()

        ' Most of these Singles are scratch values that are reused for unrelated things. TPS in
        ' particular holds a file field, a temperature, a flow, a ratio and a time at different
        ' points, so never assume it still holds a value across a label or a loop.
        Dim TZ, TY, TX, DELT, STEPLENGTH, PPS, TPS, VolumeTemp As Single
        Dim GASTEM, PSTOP, CONV, LOWFLOWTIME, PS1, SINTER, NXR, PER As Single
        Dim CCC, TER, sFF, TQ, PP, CONVERGE, ENT, BB, CUTTE9, CUTTE8, PSBAR, ENPV, DIAPV As Single
        Dim TOREQ, FLOWFACTOR, ERRORPERCENT, MWQV, BBQV, Prom, PEX, AGENTINPIPE As Single
        Dim WPP, GOE, VOS, GOC, BBBB, PMAX, FF1, FPV, WP, PSNPT, XTW, GHOSTITER As Single
        Dim Ysum, Elevdropsum, multiplier, Gf, TXP, MP, FRATE, SPP, V As Single
        Dim GFF, PIPELITRES, AGENTLITRES, Yxx, XXX, SSS, TXX, TTO, DIV, PERFECTFLOW, WPPP, PSTOPX, PSTOPZ As Single
        Dim TOTALFLOW, TOTALMASS, TIMEDIS, WEIGHTFLOW As Double
        Dim fnumber, ORI, SFP, ITERCOUNT, iLastBranch, iResultsFile, iDataFile, iMainEnd As Integer
        Dim nozzleno, MAXI, j, MINF, ITER, WPS, I1, IPPMAX, N, kk, k, kTee, iNozzle, jj As Integer
        Dim BALCOUNT, iTPNO, fchoice, iEnlargeSec, iSec, TXTX8, L, iFeed, XPS As Integer
        Dim ELEVCODE As Short
        Dim bSchedule120, OVERWRITEFLAG, MBYPASS, SV, SVAP, SAD, M As Boolean
        Dim RECOMMEND, filepath As String
        Dim Pexit(900, 6) As Single
        Dim bSectionFlag(500) As Boolean

        ' GOC starts at 0.6 and serves as the discharge coefficient for the first fixed-code flow
        ' estimate at 540. The orifice sizing at 1132 and the convergence checks overwrite it, and
        ' the second pass sets it back to 0.6 at 1694.
        GOC = 0.6
        iTPNO = 1
        bContinueCalc = True
        ' ITER is the tolerance, in psi, that the start pressure must reach at 1114. It starts at
        ' 2 and is raised in steps of 2, up to 6, when the pressure loop stalls for more than 50
        ' passes per section.
        ITER = 2
        jj = 0
        ' Column 21 is cleared for rows 0 through 500. The fixed-code relaxation at 1201 treats a
        ' zero there as "no previous flow seen", so each run must start with it empty.
        Do
            sSectionPipeData_a(jj, 21) = 0
            jj = jj + 1
        Loop Until jj > 500
        Call AUTOSORT()
        ' sConverge is the delivered-quantity tolerance used by the balancing step at 1542.
        ' CONVERGE is the local tolerance on nozzle flow against theoretical flow; it is loosened
        ' by 0.005 at a time, up to 0.07, at 1175.
        sConverge = 0.015!
        CONVERGE = 0.015!
        bSchedule120 = False
        MBYPASS = False
        bFAT = False
        ' OVERWRITEFLAG keeps the mode the run was started in. bFixCode is switched on for the
        ' second pass at 1698 and back off at 1322 unless this flag is set, so later tests read
        ' this copy to tell a run with given nozzle codes from a design run.
        If bFixCode = True Then
            OVERWRITEFLAG = True
        Else
            OVERWRITEFLAG = False
        End If
        TER = 0
        bResultsExist = False
        sTotalWeightDischarged = 0
        TIMEDIS = sTimeDischarge
        IPPMAX = 1
        BALCOUNT = 0
        On Error GoTo ErrorHandler
        ' In design runs, opening CONVERGE.LOG for Output and closing it at once leaves the file
        ' empty at the start of the calculation.
        If bFixCode = False Then
            iResultsFile = FreeFile()
            FileOpen(iResultsFile, "CONVERGE.LOG", OpenMode.Output)
            FileClose(iResultsFile)
        End If
        ' Every message is added the same way: errorcounter is raised, and the text is stored only
        ' while the index stays below 500. Where two lines are written together, the test is below
        ' 499, so errorArray is written no higher than index 499.
        errorcounter = errorcounter + 1
        If errorcounter < 500 Then
            errorArray(errorcounter) = "UL/FM Approved Calc Module Version 2.0.5 April 30, 2018"
        End If
        ' There are 14 pipe sizes per schedule. A section's row in the pipe table is its size code
        ' plus 14 times (schedule − 1), so schedule 2 with size 3 reads row 17. The 56 rows read
        ' at 160 cover schedules 1 to 4.
        iIncrementPipeSizes = 14
        MINF = 42
        sFF = 0.95
        If bFixCode = False Then
            ' iPminimum is the lowest pressure, in psia, that the march may reach before a pipe
            ' enlargement is tried: 120 when sizes are being chosen and 22 with given codes. On
            ' metric runs, FinishCalc scales it by 6.894757 at 2120.
            iPminimum = 120
        Else
            iPminimum = 22
        End If
        ' MAXI caps IPPMAX, the fixed-code pass counter. At 1217, reaching it ends the flow
        ' iteration with a convergence report.
        MAXI = 2000
        iCurrentSecInd = 0
        ' PIPESIZEINPUT gets no argument, so it depends on the module-level iCurrentSecInd being
        ' set to the row it should process. This is why the loop variable here is that field and
        ' not a local.
        For iCurrentSecInd = 1 To iTotNumberOfSections
            Call PIPESIZEINPUT()
        Next iCurrentSecInd
        ' The section count is checked only after PIPESIZEINPUT has run over all sections. The 500
        ' limit matches the rows 0 to 500 that are cleared at 37.
        If iTotNumberOfSections > 500 Then
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = "ERROR--MORE THAN 500 PIPE SECTIONS IN SYSTEM--"
            End If
            bFAT = True
            GoTo EndCalc
        End If
2150:
        If iTotNumberOfSections < 3 Then
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = "The data file has incomplete pipe data."
            End If
            bFAT = True
        End If
        ' Each validation records its message and sets bFAT but keeps going, so one run reports as
        ' many input faults as possible. The jumps to FatalErrors happen only at a few checkpoints
        ' like this one.
        If bFAT = True Then GoTo FatalErrors
        If bUnitsEng = True Then strQuantityUnit = "lbs"
        If bUnitsEng = False Then strQuantityUnit = "kgs"

        'Count the nozzles and set the orifice areas
        nozzleno = 0
        For iCurrentSecInd = 1 To iTotNumberOfSections
            ' Column 31 is a density multiplier that is applied to every density lookup of the
            ' row. It is reset to 1 here; afterwards CORRECTIONFACT sets it for rows after the
            ' first at 735, and row 1 is forced back to 1 at 737.
            sSectionPipeData_a(iCurrentSecInd, 31) = 1
            ' Column 30 holds the combined diameter of 7 or 16 equal ports, each of the column 29
            ' diameter. For example, 10 mm ports ×7 gives √(7·100) = 26.46 mm. With
            ' bNozzlePortOne, the single port diameter is used unchanged.
            If sSectionPipeData_a(iCurrentSecInd, 2) >= 301 Then
                If Not bResearchVersion And bFixCode Then
                    RoundToTenth(sSectionPipeData_a(iCurrentSecInd, 29))
                End If
                nozzleno = nozzleno + 1
                Select Case bNozzlePort16(iCurrentSecInd)
                    Case False
                        sSectionPipeData_a(iCurrentSecInd, 30) = (7 * sSectionPipeData_a(iCurrentSecInd, 29) ^ 2) ^ 0.5
                    Case True
                        sSectionPipeData_a(iCurrentSecInd, 30) = (16 * sSectionPipeData_a(iCurrentSecInd, 29) ^ 2) ^ 0.5
                End Select
                If bNozzlePortOne = True Then sSectionPipeData_a(iCurrentSecInd, 30) = sSectionPipeData_a(iCurrentSecInd, 29)
            End If
        Next iCurrentSecInd
        ' The nozzle count found here is used again later as the divisor in the extended low-flow
        ' time at 1435 and in the average discharge time at 1797.
        If nozzleno <= 0 Then
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = "No nozzles are specified in the pipe data."
            End If
            bFAT = True
        End If
        If bFAT = True Then GoTo FatalErrors
        ' The stored quantity is checked before the metric conversion below. A fatal result here
        ' does not jump at once; it is caught at the checkpoint at 465.
        If sWeightInCyl <= 0 Then
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = Str(sWeightInCyl) & " " & strQuantityUnit & " NOVEC 1230 specified.  Amount of NOVEC 1230 in storage must be great than zero " & strQuantityUnit
            End If
            bFAT = True
        End If
        'Convert metric input to English units for the calculation
        If bUnitsEng = False Then
            ' The conversion factor is 0.4535924 kg per lb, so 100 kg becomes 220.46 lb.
            ' FinishCalc multiplies by the same factor to restore the input value.
            sWeightInCyl = sWeightInCyl / 0.4535924
        End If
        ' Column 10 (required nozzle quantity) is converted only for design runs on non-manifold
        ' nozzles. The reverse conversion at the end makes the same test on OVERWRITEFLAG, which
        ' the second pass leaves alone, so the two tests must change together.
        If bUnitsEng = False Then
            For iCurrentSecInd = 1 To iTotNumberOfSections
                ' Columns 3, 4 and 11 (length, elevation change and equivalent length) go from
                ' metres to feet; for example, 3.048 m becomes 10 ft. FinishCalc reverses all
                ' three with ×0.3048.
                sSectionPipeData_a(iCurrentSecInd, 3) = sSectionPipeData_a(iCurrentSecInd, 3) / 0.3048
                sSectionPipeData_a(iCurrentSecInd, 11) = sSectionPipeData_a(iCurrentSecInd, 11) / 0.3048
                sSectionPipeData_a(iCurrentSecInd, 4) = sSectionPipeData_a(iCurrentSecInd, 4) / 0.3048
                If bFixCode = False And sSectionPipeData_a(iCurrentSecInd, 2) > 300 And sSectionPipeData_a(iCurrentSecInd, 24) = 0 Then
                    sSectionPipeData_a(iCurrentSecInd, 10) = sSectionPipeData_a(iCurrentSecInd, 10) / 0.4535924
                End If
            Next iCurrentSecInd
            ' The pipe temperature goes from °C to °F (20 °C becomes 68 °F). The dead volume goes
            ' from litres to cubic feet, so 100 L becomes 3.531 ft³.
            TPipe = 1.8 * TPipe + 32
            sDeadVolume = sDeadVolume * 0.03531467
        End If

2154:
        ' The numeric label 2154 just above lets the error handler recognise a failure to open
        ' this file through Erl(). ChDir makes the relative file name resolve in the application
        ' folder.
        ChDir(My.Application.Info.DirectoryPath)
        fnumber = FreeFile()
        filepath = "PipeSapphire.flo"
        fchoice = 56
        FileOpen(fnumber, filepath, OpenMode.Input)
        ' Each of the 56 records has a name, two pipe parameters and a fourth field. The fourth
        ' field is read into TPS only to move past it; TPS is assigned again before it is next
        ' used.
        For jj = 1 To fchoice
            Input(fnumber, strPipeNames_a(jj))
            Input(fnumber, sPipeParameter_a(jj, 1))
            Input(fnumber, sPipeParameter_a(jj, 2))
            Input(fnumber, TPS)
        Next jj
        FileClose(fnumber)
2240:
        For iCurrentSecInd = 1 To iTotNumberOfSections
            ' Rows with an equivalent length of 0 or 888 are not checked. Any other equivalent
            ' length with no positive size code is fatal, and two message lines are written for
            ' it.
            If sSectionPipeData_a(iCurrentSecInd, 11) = 0 Or sSectionPipeData_a(iCurrentSecInd, 11) = 888 Then Continue For
            If sSectionPipeData_a(iCurrentSecInd, 5) > 0 Then Continue For
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = "(2) ERROR---PIPE SIZE MUST BE SPECIFIED FOR SECTION " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " - " & Str(sSectionPipeData_a(iCurrentSecInd, 2))
            End If
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = "EQUIVALENT LENGTH GIVEN WITH NO PIPE SIZE"
            End If
            bFAT = True
        Next iCurrentSecInd
        ' This enforces the rule that a feed row must come before its branches. For each row, any
        ' row with index at least as high whose end node equals this start node is fatal; the
        ' search stops at the first feed found earlier. Because both loops start at 2, row 1 is
        ' never flagged.
        For iCurrentSecInd = 2 To iTotNumberOfSections
            For kk = 2 To iTotNumberOfSections
                If sSectionPipeData_a(iCurrentSecInd, 1) = sSectionPipeData_a(kk, 2) Then
                    If kk < iCurrentSecInd Then Exit For
                    errorcounter = errorcounter + 1
                    If errorcounter < 499 Then
                        errorArray(errorcounter) = "(21) ERROR FEED SECTION " & Str(sSectionPipeData_a(kk, 1)) & " - " & Str(sSectionPipeData_a(kk, 2)) & "MUST COME BEFORE"
                        errorcounter = errorcounter + 1
                        errorArray(errorcounter) = "  SECTION " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " - " & Str(sSectionPipeData_a(iCurrentSecInd, 2)) & "IN DATA INPUT FILE"
                    End If
                    bFAT = True
                End If
            Next kk
        Next iCurrentSecInd
        For iCurrentSecInd = 1 To iTotNumberOfSections
            ' A zero length becomes 0.1 ft in every row before the elevation check at 292. That
            ' check then compares the elevation change against 0.1 rather than 0.
            If sSectionPipeData_a(iCurrentSecInd, 3) = 0 Then sSectionPipeData_a(iCurrentSecInd, 3) = 0.1
            ' bSchedule120 is set False at 44, so only schedule codes 1 to 4 are accepted here;
            ' code 5 needs the branch below. The same range test is repeated three times: once for
            ' each message and once to set bFAT.
            If bSchedule120 = False Then
                If sSectionPipeData_a(iCurrentSecInd, 22) < 1 Or sSectionPipeData_a(iCurrentSecInd, 22) > 4 Then
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then
                        errorArray(errorcounter) = "(3) ERROR---PIPE SCHEDULE CODE IN SEC " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " - " & Str(sSectionPipeData_a(iCurrentSecInd, 2)) & " IS OUTSIDE ACCEPTABLE RANGE"
                    End If
                End If
                If sSectionPipeData_a(iCurrentSecInd, 22) < 1 Or sSectionPipeData_a(iCurrentSecInd, 22) > 4 Then
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then
                        errorArray(errorcounter) = "PIPE SIZE INPUT AS " & strSecPipeName_a(iCurrentSecInd, 1) & "CHECK INPUT DATA FILE COLUMN 5(E)"
                    End If
                End If
                If sSectionPipeData_a(iCurrentSecInd, 22) < 1 Or sSectionPipeData_a(iCurrentSecInd, 22) > 4 Then
                    bFAT = True
                End If
            End If
            If bSchedule120 = True Then
                If sSectionPipeData_a(iCurrentSecInd, 22) < 1 Or sSectionPipeData_a(iCurrentSecInd, 22) > 5 Then
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then
                        errorArray(errorcounter) = "(3) ERROR---PIPE SCHEDULE CODE IN SEC " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " - " & Str(sSectionPipeData_a(iCurrentSecInd, 2)) & " IS OUTSIDE ACCEPTABLE RANGE"
                    End If
                End If
                If sSectionPipeData_a(iCurrentSecInd, 22) < 1 Or sSectionPipeData_a(iCurrentSecInd, 22) > 5 Then
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then
                        errorArray(errorcounter) = "PIPE SIZE INPUT AS " & strSecPipeName_a(iCurrentSecInd, 1) & "CHECK INPUT DATA FILE COLUMN 5(E)"
                    End If
                End If
                If sSectionPipeData_a(iCurrentSecInd, 22) < 1 Or sSectionPipeData_a(iCurrentSecInd, 22) > 5 Then
                    bFAT = True
                End If
            End If
            ' A given size code from 1 to 14 has 100 added at 2300, so code 6 becomes 106. A value
            ' of 100 or more marks the size as given, and the sizing step at 606 skips it. Code 0,
            ' meaning "choose a size", is allowed only in design runs; any other value is fatal.
            If sSectionPipeData_a(iCurrentSecInd, 5) > 0 And sSectionPipeData_a(iCurrentSecInd, 5) <= iIncrementPipeSizes Then GoTo 2300
            If sSectionPipeData_a(iCurrentSecInd, 5) = 0 Then GoTo 2290
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = "(4) ERROR---PIPE DIAMETER CODE MUST BE >0 AND <=11 IN SEC" & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " - " & Str(sSectionPipeData_a(iCurrentSecInd, 2))
            End If
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = "PIPE SIZE INPUT AS " & strSecPipeName_a(iCurrentSecInd, 1)
            End If
            bFAT = True
            GoTo 2310
2290:
            If bFixCode = False Then GoTo 2310
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then errorArray(errorcounter) = "(5) ERROR--IF NOZZLE DIAMETER IS SPECIFIED ALL PIPE SIZES MUST BE SPECIFIED"
            bFAT = True
            GoTo 2310
2300:
            sSectionPipeData_a(iCurrentSecInd, 5) = sSectionPipeData_a(iCurrentSecInd, 5) + 100
2310:
        Next iCurrentSecInd

        ' Rows are walked from the bottom. A row whose tee counts (columns 7 plus 8) add up to
        ' more than 1, and which is not a manifold, gets a warning only; this does not set bFAT.
        For iCurrentSecInd = iTotNumberOfSections To 1 Step -1
            k = 0
            If sSectionPipeData_a(iCurrentSecInd, 7) + sSectionPipeData_a(iCurrentSecInd, 8) = 0 Or sSectionPipeData_a(iCurrentSecInd, 7) + sSectionPipeData_a(iCurrentSecInd, 8) = 1 Then GoTo 2315
2311:
            If sSectionPipeData_a(iCurrentSecInd, 24) < 1 Then
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then
                    errorArray(errorcounter) = " PIPE SECTION" & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " - " & _
                        Str(sSectionPipeData_a(iCurrentSecInd, 2)) & " HAS MORE THAN ONE TEE"
                End If
            End If
2315:
            ' k counts the rows whose end node equals this row's start node, that is, its supply.
            ' A second match is fatal with message (7). No match is fatal with message (6), except
            ' for row 1, which has no supply.
            For j = iTotNumberOfSections To 1 Step -1
                If sSectionPipeData_a(iCurrentSecInd, 1) <> sSectionPipeData_a(j, 2) Then GoTo 2316
                If k = 1 Then GoTo 2314
                k = 1
                GoTo 2316
2314:
                bFAT = True
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then
                    errorArray(errorcounter) = "(7) SECTION" & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " - " & _
                        Str(sSectionPipeData_a(iCurrentSecInd, 2)) & _
                        "  HAS MORE THAN ONE SUPPLY CONNECTION"
                End If
2316:
            Next j
            If k >= 1 Then GoTo 2320
            If iCurrentSecInd = 1 Then GoTo 2320
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = "(6) SECTION" & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " - " & _
                    Str(sSectionPipeData_a(iCurrentSecInd, 2)) & " HAS NO SUPPLY CONNECTION"
            End If
            bFAT = True
2320:
        Next iCurrentSecInd
        For iCurrentSecInd = 2 To iTotNumberOfSections
            ' The actual length must be at least the magnitude of the elevation change. For
            ' example, a 10 ft section with a 12 ft drop is fatal.
            If sSectionPipeData_a(iCurrentSecInd, 3) >= Math.Abs(sSectionPipeData_a(iCurrentSecInd, 4)) Then Continue For
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then errorArray(errorcounter) = _
                "(9) SECTION " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " - " & Str(sSectionPipeData_a(iCurrentSecInd, 2)) & _
                " ELEVATION CHANGE GREATER THAN ACTUAL PIPE LENGTH"
            bFAT = True
        Next iCurrentSecInd
        For iCurrentSecInd = 2 To iTotNumberOfSections
            ' For rows 2 onward, a zero length becomes 0.0001 ft and a negative length is fatal.
            ' Zero lengths were already raised to 0.1 at 196, so in practice only negative values
            ' are caught here.
            If sSectionPipeData_a(iCurrentSecInd, 3) = 0 Then sSectionPipeData_a(iCurrentSecInd, 3) = 0.0001
            If sSectionPipeData_a(iCurrentSecInd, 3) < 0 Then
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then
                    errorArray(errorcounter) = "Error SECTION " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " - " & _
                        Str(sSectionPipeData_a(iCurrentSecInd, 2)) & " shows negative pipe length"
                End If
                bFAT = True
            End If
        Next iCurrentSecInd
        ' A row with a tee, other than a non-nozzle manifold row, must share its start node with
        ' another row, and that sibling must carry a tee count of exactly 1 in column 7 or 8.
        ' Either failure jumps straight to FatalErrors, so the remaining checks are not run.
        For iCurrentSecInd = 2 To iTotNumberOfSections
            If sSectionPipeData_a(iCurrentSecInd, 24) >= 1 And sSectionPipeData_a(iCurrentSecInd, 2) < 301 Then GoTo 22321
            If sSectionPipeData_a(iCurrentSecInd, 7) = 0 And sSectionPipeData_a(iCurrentSecInd, 8) = 0 Then GoTo 22321
            For j = 2 To iTotNumberOfSections
                If sSectionPipeData_a(iCurrentSecInd, 1) = sSectionPipeData_a(j, 1) And Not iCurrentSecInd = j Then GoTo 2324
            Next j
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = "(10) SEC " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " - " & Str(sSectionPipeData_a(iCurrentSecInd, 2)) & " SHOWS TEE WITH NO MATCHING BRANCH"
            End If
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = "(10) SEC " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " - " & Str(sSectionPipeData_a(iCurrentSecInd, 2)) & " SHOWS TEE WITH NO MATCHING BRANCH"
            End If
            If sSectionPipeData_a(iCurrentSecInd, 7) >= 1 And sSectionPipeData_a(iCurrentSecInd, 8) >= 1 Then
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then
                    errorArray(errorcounter) = "(8) SECTION SHOWS MORE THAN ONE TEE"
                End If
            End If
            GoTo FatalErrors
2324:
            If sSectionPipeData_a(j, 8) = 1 Or sSectionPipeData_a(j, 7) = 1 Then GoTo 22321
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = "(11)  SEC " & Str(sSectionPipeData_a(j, 1)) & " - " & Str(sSectionPipeData_a(j, 2)) & " AND SEC " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " - " & Str(sSectionPipeData_a(iCurrentSecInd, 2)) & " SHOW BRANCHING WITHOUT PROPER TEES"
            End If
            GoTo FatalErrors
22321:
        Next iCurrentSecInd
        ' For each non-nozzle row, the first row j (from 2) that starts at its end node is paired
        ' with the next row kk that also starts there. Column 16 then codes the tee pair: both
        ' column 8 gives 1 and 1, j column 8 with kk column 7 gives 2 and 3, and the reverse gives
        ' 3 and 2. Any other mix is fatal, and a third outlet is fatal at 2326.
        For iCurrentSecInd = 1 To iTotNumberOfSections
            k = 0
            j = 0
            If sSectionPipeData_a(iCurrentSecInd, 2) >= 301 Then GoTo 2335
            For j = 2 To iTotNumberOfSections
                If sSectionPipeData_a(iCurrentSecInd, 2) <> sSectionPipeData_a(j, 1) Then GoTo 2331
2325:
                For kk = j + 1 To iTotNumberOfSections
                    If sSectionPipeData_a(kk, 1) <> sSectionPipeData_a(iCurrentSecInd, 2) Then GoTo 2330
                    If k = 1 Then GoTo 2326
                    k = 1
                    If sSectionPipeData_a(j, 8) >= 1 And sSectionPipeData_a(kk, 8) >= 1 Then GoTo 2321
                    If sSectionPipeData_a(j, 8) >= 1 And sSectionPipeData_a(kk, 7) >= 1 Then GoTo 2322
                    If sSectionPipeData_a(j, 7) >= 1 And sSectionPipeData_a(kk, 8) >= 1 Then GoTo 2323
                    bFAT = True
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then
                        errorArray(errorcounter) = "(12) SEC" & Str(sSectionPipeData_a(j, 1)) & " - " & Str(sSectionPipeData_a(j, 2)) & " AND SEC " & Str(sSectionPipeData_a(kk, 1)) & " - " & Str(sSectionPipeData_a(kk, 2)) & " DO NOT HAVE ENOUGH TEES SPECIFIED"
                    End If
                    GoTo 2330
2321:
                    sSectionPipeData_a(j, 16) = 1
                    sSectionPipeData_a(kk, 16) = 1
                    GoTo 2330
2322:
                    sSectionPipeData_a(j, 16) = 2
                    sSectionPipeData_a(kk, 16) = 3
                    GoTo 2330
2323:
                    sSectionPipeData_a(j, 16) = 3
                    sSectionPipeData_a(kk, 16) = 2
                    GoTo 2330
2326:
                    k = 2
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then
                        errorArray(errorcounter) = "Section " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " - " & Str(sSectionPipeData_a(iCurrentSecInd, 2)) & " has more than two outlets."
                    End If
                    bFAT = True
2330:
                Next kk
                ' Only the first outlet row j is used as the pivot. After its siblings are
                ' checked, k is cleared and the search for this row ends.
                k = 0
                Exit For
2331:
            Next j
2335:
        Next iCurrentSecInd
        For iCurrentSecInd = 1 To iTotNumberOfSections
            ' A start node of 301 or above would make a nozzle feed a pipe, so it is fatal.
            If sSectionPipeData_a(iCurrentSecInd, 1) < 301 Then GoTo 2336
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = "(5A) ERROR--SEC" & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " - " & Str(sSectionPipeData_a(iCurrentSecInd, 2)) & _
                    " SHOWS NOZZLE AS SECTION STARTING POINT"
            End If
            bFAT = True
2336:
        Next iCurrentSecInd
        For iCurrentSecInd = 1 To iTotNumberOfSections
            ' Columns 20 and 23 hold the dirt trap and pressure tap counts that are weighted into
            ' the fittings factor at 514. Negative values are fatal.
            If sSectionPipeData_a(iCurrentSecInd, 20) < 0 Or sSectionPipeData_a(iCurrentSecInd, 23) < 0 Then
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then
                    errorArray(errorcounter) = "   ERROR--SEC " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & Str(sSectionPipeData_a(iCurrentSecInd, 2)) & _
                        " SHOWS NEGATIVE VALUE FOR DIRT TRAP OR PRESSURE TAPS"
                End If
                bFAT = True
            End If
            ' Column 24 is the number of cylinders flowing through a manifold row. It may not
            ' exceed iNumberCyl.
            If sSectionPipeData_a(iCurrentSecInd, 24) >= 1 And sSectionPipeData_a(iCurrentSecInd, 2) < 301 Then
                If sSectionPipeData_a(iCurrentSecInd, 24) > iNumberCyl Then
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then
                        errorArray(errorcounter) = "  ERROR--SEC " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & Str(sSectionPipeData_a(iCurrentSecInd, 2)) & _
                            " SHOWS " & Str(sSectionPipeData_a(iCurrentSecInd, 24)) & _
                            "cylinders flowing in manifold.  Only " & Str(iNumberCyl) & _
                            " total cylinders are specified for the system."
                    End If
                    bFAT = True
                End If
            End If
        Next iCurrentSecInd
        ' With more than one cylinder, at least one row must carry the full cylinder count. The
        ' manifold flow split at 601 and the agent totals at 999 both rely on that row.
        If iNumberCyl > 1 Then
            For iCurrentSecInd = 1 To iTotNumberOfSections
                If sSectionPipeData_a(iCurrentSecInd, 24) = iNumberCyl Then GoTo 2337
            Next iCurrentSecInd
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = "  ERROR " & Str(iNumberCyl) & " cylinders shown in system. There is no manifold section showing all cylinders flowing."
            End If
            bFAT = True
2337:
        End If
        If bExtendedPipe = True Then
            ' UnBalancedCheck sets bBalancedTees, which is read on the next lines. In a research
            ' run that is not a repeat, an unbalanced result clears every message collected so
            ' far, including the version line.
            Call UnBalancedCheck(nozzleno, errorcounter)

            If bBalancedTees = False And bRepeat = False And bResearchVersion = True Then
                Array.Clear(errorArray, 0, errorArray.Length)
                errorcounter = 0
            End If

            ' For non-research runs with unbalanced tees, the two clauses reduce to one condition.
            ' A repeat run, one that was sent back from a traditional attempt, is failed with the
            ' estimated agent percentage; a first extended run gets a warning that points to the
            ' traditional method.
            If (bBalancedTees = False And bRepeat = True And bResearchVersion = False) _
                Or (bBalancedTees = False And bResearchVersion = False) Then
                If bRepeat = True Then
                    bFAT = True
                    If sRepeatPercentInPipe > 0 Then
                        If errorcounter < 500 Then
                            errorcounter = errorcounter + 1
                            errorArray(errorcounter) = "Percent agent in pipe estimated at " & VB6.Format(Str(sRepeatPercentInPipe), "0.00%")
                        End If
                    End If
                    errorcounter = errorcounter + 1
                    If errorcounter < 499 Then
                        errorArray(errorcounter) = "Attempt to calculate using traditional method has failed.  Pipe volume may be too large or pressure drop in system may be excessive."
                    End If
                    If errorcounter < 500 Then
                        errorcounter = errorcounter + 1
                        errorArray(errorcounter) = "System is unbalanced.  Therefore extended method may not be used."
                    End If
                Else
                    If errorcounter < 500 Then
                        errorcounter = errorcounter + 1
                        errorArray(errorcounter) = "WARNING: System is unbalanced.  Please attempt calculation using traditional method."
                        bFAT = True
                    End If
                End If
            End If
        End If
        If bFAT = False Then GoTo StartCalc

' This is the shared exit for input faults. It lists the errors and then goes to FinishCalc, which
' still converts metric values back and calls WriteResults.
FatalErrors:
        errorcounter = errorcounter + 1
        If errorcounter < 500 Then
            errorArray(errorcounter) = "FATAL ERRORS IN INPUT DATA AS NOTED ABOVE.  PROGRAM TERMINATES."
        End If
        FileClose(fnumber)
        bFAT = True
        Call ListErrors()
        GoTo FinishCalc

StartCalc:
        ' Each pass of this loop is one full calculation. A design run that completes is turned
        ' into a fixed-code second pass at 1670, and the loop ends at 1669 once OVERWRITEFLAG or
        ' MBYPASS is set.
        Do
2390:
            ' The fill density is checked on every pass. Above 1.4 the routine leaves through
            ' EndCalc, which only lists errors, so results are not written and metric inputs stay
            ' in English units.
            If sFillDensity <= 0.2999999 Then
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then
                    errorArray(errorcounter) = "Fill density of " & Str(sFillDensity) & " kg/L is below 0.3 kg/L which is the minimum permitted fill density."
                End If
                bFAT = True
            End If
            If sFillDensity > 1.40001 Then
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then
                    errorArray(errorcounter) = "Fill density of " & Str(sFillDensity) & " kg/L is above 1.4 kg/L which is the maximum permitted fill density."
                End If
                bFAT = True
                FileClose()
                GoTo EndCalc
            End If
            ' The fill density sets the curves used below. For example, at 1.0: MWQV = 21.118,
            ' BBQV = 25.641, PMAX = 629.31 and BBBB = −379.97. The first start pressure at 634 is
            ' then 629.31 − 38.0 = 591.3.
            MWQV = sFillDensity * 3.1681 + 17.95
            BBQV = -6.3578 * sFillDensity ^ 2 + 17.534 * sFillDensity + 14.465
            PMAX = -370.48 * sFillDensity + 999.79
            BBBB = -(-109.79 * sFillDensity ^ 2 + 343.51 * sFillDensity + 146.25)
            TPS = CShort(PMAX) + 2
            ' sDensity_a(n) = MWQV·ln(n) − BBQV for n from 1000 down to 21, with a floor of 50. At
            ' fill density 1.0, n = 400 gives 21.118·5.9915 − 25.641 = 100.9. Index 21 is the
            ' lowest entry filled.
            For jj = 1000 To 21 Step -1
                sDensity_a(jj) = MWQV * Math.Log(jj) - BBQV
                If sDensity_a(jj) < 50 Then sDensity_a(jj) = 50
            Next jj
            FileClose(iDataFile)

            'Recalculates rates in case of orifice specified in second run
            Call RecalcSpecRate()

            'Equivalent length factors for fittings
            For iCurrentSecInd = 1 To iTotNumberOfSections
                ' Column 19 is the fittings allowance. Column 6 is weighted by 30, columns 23 plus
                ' 7 by 20, columns 20 plus 8 by 60 and column 9 by 5, and the sum is divided by
                ' 12. Schedule codes 2 and 4 use weights 16, 13 and 40 instead; code 5 uses the
                ' default weights. For example, two column-6 fittings and one column-7 tee give
                ' (60 + 20)/12 = 6.67.
                If sSectionPipeData_a(iCurrentSecInd, 22) = 2 Or sSectionPipeData_a(iCurrentSecInd, 22) = 4 Then GoTo 2517
                If sSectionPipeData_a(iCurrentSecInd, 22) = 5 Then GoTo 2516
                sSectionPipeData_a(iCurrentSecInd, 19) = (30 * sSectionPipeData_a(iCurrentSecInd, 6) + 20 * _
                    (sSectionPipeData_a(iCurrentSecInd, 23) + sSectionPipeData_a(iCurrentSecInd, 7)) + _
                    60 * (sSectionPipeData_a(iCurrentSecInd, 20) + sSectionPipeData_a(iCurrentSecInd, 8)) + _
                    5 * sSectionPipeData_a(iCurrentSecInd, 9)) / 12
                GoTo 1405
2516:
                sSectionPipeData_a(iCurrentSecInd, 19) = (30 * sSectionPipeData_a(iCurrentSecInd, 6) + 20 * _
                    (sSectionPipeData_a(iCurrentSecInd, 23) + sSectionPipeData_a(iCurrentSecInd, 7)) + _
                    60 * (sSectionPipeData_a(iCurrentSecInd, 20) + sSectionPipeData_a(iCurrentSecInd, 8)) + _
                    5 * sSectionPipeData_a(iCurrentSecInd, 9)) / 12
                GoTo 1405
2517:
                sSectionPipeData_a(iCurrentSecInd, 19) = (16 * sSectionPipeData_a(iCurrentSecInd, 6) + 13 * _
                    (sSectionPipeData_a(iCurrentSecInd, 23) + sSectionPipeData_a(iCurrentSecInd, 7)) + _
                    40 * (sSectionPipeData_a(iCurrentSecInd, 20) + sSectionPipeData_a(iCurrentSecInd, 8)) + _
                    5 * sSectionPipeData_a(iCurrentSecInd, 9)) / 12
1405:
            Next iCurrentSecInd
1406:
            For iCurrentSecInd = 1 To iTotNumberOfSections
                ' These are the starting nozzle flows in column 13. Design runs divide the
                ' required quantity by TIMEDIS, so 60 lb over 10 s gives 6 lb/s. Fixed-code runs
                ' derive the flow from the port diameter in column 29 with GOC; for example, 25.4
                ' mm at GOC 0.6 gives 0.6·13.449/60 = 0.1345.
                If sSectionPipeData_a(iCurrentSecInd, 2) < 301 Then GoTo 2519
                If bFixCode Then GoTo 2518
                sSectionPipeData_a(iCurrentSecInd, 13) = sSectionPipeData_a(iCurrentSecInd, 10) / TIMEDIS
                GoTo 2519
2518:
                ORI = (sSectionPipeData_a(iCurrentSecInd, 22) - 1) * iIncrementPipeSizes + (sSectionPipeData_a(iCurrentSecInd, 5) - 100)
                sSectionPipeData_a(iCurrentSecInd, 13) = GOC * (13.449159544944763 * (sSectionPipeData_a(iCurrentSecInd, 29) / 25.4) ^ 2) / 60
2519:
            Next iCurrentSecInd

            ' Each pass of this loop sums the flows, marches the pressures to convergence, and
            ' then adjusts either the orifices or the nozzle flows. It then computes times and
            ' quantities. Balancing and time correction restart the loop with Continue Do.
            Do
                'Add nozzle flows back to the supply sections
                For iCurrentSecInd = iTotNumberOfSections To 1 Step -1
                    If sSectionPipeData_a(iCurrentSecInd, 2) < 301 Then GoTo 2590
2520:
                    iNozzle = iCurrentSecInd
                    For kk = iTotNumberOfSections To 1 Step -1
                        If sSectionPipeData_a(iNozzle, 1) <> sSectionPipeData_a(kk, 2) Then
                        Else
                            If sSectionPipeData_a(kk, 24) >= 1 And sSectionPipeData_a(kk, 2) < 301 Then
                                errorcounter = errorcounter + 1
                                If errorcounter < 500 Then
                                    errorArray(errorcounter) = "ERROR--MANIFOLD SECTION MAY NOT FEED NOZZLE BRANCH DIRECTLY"
                                End If
                                bFAT = True
                                Call ListErrors()
                                GoTo FinishCalc
                            End If
                            sSectionPipeData_a(kk, 13) = sSectionPipeData_a(kk, 13) + sSectionPipeData_a(iNozzle, 13)
                        End If
2523:
                    Next kk
2590:
                Next iCurrentSecInd

                ' Non-manifold pipe rows then pass their flow to their feed. Rows are walked from
                ' the bottom, and a feed always comes before its branches (checked at 181), so
                ' each subtotal is complete before it is carried up. For example, nozzles of 3 and
                ' 4 lb/s on two branches give their tee row 7 lb/s.
                For iCurrentSecInd = iTotNumberOfSections To 1 Step -1
                    If sSectionPipeData_a(iCurrentSecInd, 2) >= 301 Then
                    Else
                        If sSectionPipeData_a(iCurrentSecInd, 24) >= 1 And sSectionPipeData_a(iCurrentSecInd, 2) < 301 Then GoTo 2595
                        For kk = iTotNumberOfSections To 1 Step -1
                            If sSectionPipeData_a(iCurrentSecInd, 1) <> sSectionPipeData_a(kk, 2) Then
                            Else
                                sSectionPipeData_a(kk, 13) = sSectionPipeData_a(kk, 13) + sSectionPipeData_a(iCurrentSecInd, 13)
                            End If
2592:
                        Next kk
                    End If
2595:
                Next iCurrentSecInd
                ' Any non-manifold row still at zero flow after summing has no nozzle downstream,
                ' and this ends the calculation.
                For iCurrentSecInd = 1 To iTotNumberOfSections
                    If sSectionPipeData_a(iCurrentSecInd, 24) >= 1 And sSectionPipeData_a(iCurrentSecInd, 2) < 301 Then Continue For
                    If sSectionPipeData_a(iCurrentSecInd, 13) <= 0 Then
                        errorcounter = errorcounter + 1
                        If errorcounter < 500 Then
                            errorArray(errorcounter) = "SECTION" & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " - " & Str(sSectionPipeData_a(iCurrentSecInd, 2)) & " SHOWS ZERO FLOW - CHECK DATA"
                        End If
                        Call ListErrors()
                        bFAT = True
                        GoTo FinishCalc
                    End If
                Next iCurrentSecInd
                ' TER becomes the largest row flow. Manifold rows then get TER times their share
                ' of the cylinders; for example, TER 12 with 2 of 6 cylinders gives 4.
                For iCurrentSecInd = 1 To iTotNumberOfSections
                    If sSectionPipeData_a(iCurrentSecInd, 13) >= TER Then TER = sSectionPipeData_a(iCurrentSecInd, 13)
2596:
                Next iCurrentSecInd
                For iCurrentSecInd = 1 To iTotNumberOfSections
                    If sSectionPipeData_a(iCurrentSecInd, 24) <= 0 Or sSectionPipeData_a(iCurrentSecInd, 2) > 300 Then Continue For
                    sSectionPipeData_a(iCurrentSecInd, 13) = TER * sSectionPipeData_a(iCurrentSecInd, 24) / iNumberCyl
                Next iCurrentSecInd
                If bFixCode = False Then
2949:
                    ' Design runs choose a size for every row not marked as given. A
                    ' multi-cylinder manifold row gets code 9. Other rows count down from size 14
                    ' and stop at the first size whose 6.7·V is at or below the row's flow, where
                    ' V = 4.2065p² − 0.6064p + 0.294 and p is pipe parameter 1. For example, p = 1
                    ' gives 6.7·3.894 = 26.09.
                    For iCurrentSecInd = 1 To iTotNumberOfSections
                        If sSectionPipeData_a(iCurrentSecInd, 5) > 100 Then GoTo 2990
                        If sSectionPipeData_a(iCurrentSecInd, 5) = 0 Then GoTo 2950
2950:
                        If iNumberCyl > 1 And sSectionPipeData_a(iCurrentSecInd, 24) > 0 Then
                            sSectionPipeData_a(iCurrentSecInd, 5) = 9
                        Else
                            L = iIncrementPipeSizes + 1
                            TXTX8 = L + iIncrementPipeSizes * (sSectionPipeData_a(iCurrentSecInd, 22) - 1)
                            Do
                                L = L - 1
                                ORI = L + iIncrementPipeSizes * (sSectionPipeData_a(iCurrentSecInd, 22) - 1)
                                V = 6.7 * (4.2065 * sPipeParameter_a(ORI, 1) ^ 2 - 0.6064 * sPipeParameter_a(ORI, 1) + 0.294)
                                ' If the count reaches 0 without a match, size 3 is used. Nozzle
                                ' rows are then capped at size 8.
                                If L = 0 Then
                                    L = 3
                                    Exit Do
                                End If
                            Loop Until V <= sSectionPipeData_a(iCurrentSecInd, 13)
                            If sSectionPipeData_a(iCurrentSecInd, 2) > 300 And L > 8 Then
                                L = 8
                            End If
2989:
                            sSectionPipeData_a(iCurrentSecInd, 5) = L
                        End If
2990:
                    Next iCurrentSecInd
                End If
3000:
                ' CCC starts at 0.1 as the assumed agent-in-pipe fraction, and WPP, the start
                ' pressure of row 1, is set from it. Both are replaced each pass from the
                ' pressures found, at 1018 and 1115.
                CCC = 0.1
                WPP = PMAX + BBBB * CCC
                Do
3500:
                    WP = 0
                    SVAP = False
                    MP = 0
                    ' In fixed-code runs, a start pressure below 15 means the iteration has
                    ' failed. A traditional run that already has more than 80% agent in the pipe
                    ' suggests the extended method, and an automatic run leaves so the caller can
                    ' repeat the calculation that way.
                    N = CShort(WPP)
                    If N < 15 And bFixCode Then
                        If Not bExtendedPipe And CCC > 0.8 Then
                            Call UnBalancedCheck(nozzleno, errorcounter)
                            errorcounter = errorcounter + 1
                            If errorcounter < 500 Then
                                errorArray(errorcounter) = "WARNING: Calculation fails.  Attempt to run in the Extended Pipe mode."
                            End If
                            If bAutomatic = True Then
                                bRepeat = True
                                bExtendedPipe = True
                                sRepeatPercentInPipe = CCC
                                Exit Sub
                            End If
                            bFAT = True
                        Else
                            errorcounter = errorcounter + 1
                            If errorcounter < 500 Then
                                errorArray(errorcounter) = "WARNING  Fixed pipe system calculation fails"
                                errorcounter = errorcounter + 1
                                errorArray(errorcounter) = "This generally occurs if pipe system is too long, pipe sizes too small or orifice sizes too large."
                            End If
                        End If
                        bFAT = True
                        Call ListErrors()
                        GoTo FinishCalc
                    End If
                    iCurrentSecInd = 0
                    j = 0
                    ' Row 1's start pressure, column 17, is the whole-psia value of WPP. Every
                    ' other row takes its start pressure from its feed's end pressure, column 14.
                    sSectionPipeData_a(1, 17) = CShort(WPP)
                    ' For each row, I1 looks for the feed whose end node is I1's start node. If
                    ' that feed has no end pressure yet (column 14 is 0), I1 moves up to the feed
                    ' and looks again. So the walk climbs until it finds a computed feed, computes
                    ' the rows on the way, and returns to the listed row at 976.
                    For iCurrentSecInd = 1 To iTotNumberOfSections
                        I1 = iCurrentSecInd
                        If iCurrentSecInd = 1 Then GoTo 4121
9000:
                        For j = 1 To iTotNumberOfSections
                            If sSectionPipeData_a(I1, 1) = sSectionPipeData_a(j, 2) Then Exit For
                        Next j
9900:
                        If sSectionPipeData_a(j, 14) = 0 Then
                            I1 = j
                        Else
                            GoTo 9901
                        End If
                        GoTo 9000
9901:
                        sSectionPipeData_a(I1, 17) = sSectionPipeData_a(j, 14)
                        N = sSectionPipeData_a(I1, 17)
                        ' A tee row looks for a sibling row with the same start node, starting
                        ' from row 2. The sibling's index is not used afterwards; a search that
                        ' runs out ends the calculation with a listed error.
                        If sSectionPipeData_a(I1, 16) <= 0 Then GoTo 4121
563:
                        kTee = 2
                        GoTo TeeCheck
TeeNext:
                        kTee = kTee + 1
                        If kTee = I1 Then kTee = kTee + 1
                        If kTee = iLastBranch + 1 Then
                            errorcounter = errorcounter + 1
                            If errorcounter < 500 Then
                                errorArray(errorcounter) = "10a ERROR--SECTION" + sSectionPipeData_a(I1, 1) + "-" + sSectionPipeData_a(I1, 2) + " SHOWS TEE BUT NOT MATCHING BRANCH"
                            End If
                            bFAT = False
                            Call ListErrors()
                            GoTo FinishCalc
                        End If
TeeCheck:
                        If sSectionPipeData_a(I1, 1) <> sSectionPipeData_a(kTee, 1) Then GoTo TeeNext
4121:
                        ' The pipe table row comes from the size code and schedule, with 100
                        ' removed from given codes. For example, code 106 on schedule 1 reads row
                        ' 6, and code 3 on schedule 2 reads row 17.
                        If sSectionPipeData_a(I1, 5) >= 100 Then
                            ORI = (sSectionPipeData_a(I1, 22) - 1) * iIncrementPipeSizes + (sSectionPipeData_a(I1, 5) - 100)
                            GoTo 4126
                        End If
4125:
                        ORI = sSectionPipeData_a(I1, 5) + iIncrementPipeSizes * (sSectionPipeData_a(I1, 22) - 1)
4126:
                        ' ENT is the full equivalent length: actual length, plus the given
                        ' equivalent length, plus the fittings factor scaled by pipe parameter 1.
                        ' BB is the actual length's share of ENT, and it weights the heat term.
                        ' Label 4126 is matched by the error handler when an overflow happens in
                        ' this step.
                        ENT = sSectionPipeData_a(I1, 3) + sSectionPipeData_a(I1, 11) + sPipeParameter_a(ORI, 1) * _
                            sSectionPipeData_a(I1, 19)
                        BB = sSectionPipeData_a(I1, 3) / ENT
                        sSectionPipeData_a(I1, 18) = 0
                        ' Only a cylinder volume of exactly 99936.6 uses the fixed coefficient
                        ' pair for rows starting at node 1 or 2. Every other case takes the
                        ' coefficients from pipe parameter 1 raised to the powers 1.25 and 5.25.
                        If sCylinderVolume = 99936.6 Then
                            Select Case sSectionPipeData_a(I1, 1)
                                Case 1
                                    CUTTE9 = 3.1633742
                                    CUTTE8 = 0.019766374
                                Case 2
                                    CUTTE9 = 3.1633742
                                    CUTTE8 = 0.019766374
                                Case Else
                                    CUTTE9 = 8.0764 * sPipeParameter_a(ORI, 1) ^ 1.25
                                    CUTTE8 = 1.013 * sPipeParameter_a(ORI, 1) ^ 5.25
                            End Select
                        Else
                            CUTTE9 = 8.0764 * sPipeParameter_a(ORI, 1) ^ 1.25
                            CUTTE8 = 1.013 * sPipeParameter_a(ORI, 1) ^ 5.25
                        End If
                        ' ENPV is the row flow squared. The pressure drop terms DIAPV and column
                        ' 26 divide it by the density term PSBAR.
                        ENPV = sSectionPipeData_a(I1, 13) ^ 2
                        If I1 > 1 Then
                            CORRECTIONFACT(WPP, I1, j, CCC)
                        Else
                            sSectionPipeData_a(I1, 31) = 1
                        End If
                        ' PSBAR scales the density at the row's start pressure by column 31 and by
                        ' pipe parameter 1 to the fourth power. A non-positive value would make
                        ' the drop term meaningless, so it ends the calculation.
                        PSBAR = sSectionPipeData_a(I1, 31) * sDensity_a(N) * sPipeParameter_a(ORI, 1) ^ 4
                        If PSBAR <= 0 Then
                            errorcounter = errorcounter + 1
                            If errorcounter < 500 Then
                                errorArray(errorcounter) = "Pressure falls below minimum.  Pipe network too long or flow rates too high."
                            End If
                            bFAT = True
                            Call ListErrors()
                            GoTo FinishCalc
                        End If
                        ' In extended mode, until the liquid interface is found, row 1 only gains
                        ' its heat term and keeps N = WPP. Each later row adds its fill volume to
                        ' WP (the length scaled by parameter 1² over 144); while WP is below PSTOP
                        ' from the previous pass, the row skips the march.
                        If bExtendedPipe And Not SVAP Then
                            If I1 = 1 Then
                                N = WPP
                                TPS = TPipe - 10
                                ' The heat term adds iVaporMultiplier·STEPLENGTH·BB·0.11·(pipe
                                ' parameter 2)·(TPipe − TPS)/42. Because TPS is TPipe − 10,
                                ' clamped at 0, the temperature factor is 10 unless TPipe is below
                                ' 10. At or below 0 °F, column 18 is zeroed instead.
                                If TPS < TPipe Then
                                    If TPS < 0 Then TPS = 0
                                    sSectionPipeData_a(I1, 18) = sSectionPipeData_a(I1, 18) + iVaporMultiplier * _
                                        (STEPLENGTH * BB * 0.11 * sPipeParameter_a(ORI, 2) * _
                                        (TPipe - TPS) / MINF)
                                Else
                                    sSectionPipeData_a(I1, 18) = 0
                                End If
                                GoTo 4180
                            End If
                            WP = WP + 0.7853982448577881 * sPipeParameter_a(ORI, 1) ^ 2 * _
                                sSectionPipeData_a(I1, 3) / 144
                            If WP < PSTOP Then
                                SVAP = False
                                TPS = TPipe - 10
                                If TPS < TPipe Then
                                    If TPS < 0 Then TPS = 0
                                    sSectionPipeData_a(I1, 18) = sSectionPipeData_a(I1, 18) + _
                                        iVaporMultiplier * (STEPLENGTH * BB * 0.11 * _
                                        sPipeParameter_a(ORI, 2) * (TPipe - TPS) / MINF)
                                Else
                                    sSectionPipeData_a(I1, 18) = 0
                                End If
                                GoTo 4180
                            End If
                            ' The first row where WP passes PSTOP holds the interface. MP is set
                            ' to the length into this row at which the volume reaches PSTOP, so
                            ' the march in this row counts that length as already covered.
                            ' RECOMMEND reports MP in metres, and ELEVCODE keeps the row for the
                            ' check at 2027.
                            If SVAP = False Then
                                SVAP = True
                                WP = WP - 0.7853982448577881 * sPipeParameter_a(ORI, 1) ^ 2 * sSectionPipeData_a(I1, 3) / 144
                                TPS = PSTOP - WP
                                TPS = TPS / (0.7853982448577881 * sPipeParameter_a(ORI, 1) ^ 2 / 144)
                                MP = TPS
                                WP = WP + 0.7853982448577881 * sPipeParameter_a(ORI, 1) ^ 2 * MP / 144
                                RECOMMEND = "Liquid NOVEC - nitrogen interface is " & VB6.Format(Str(MP * 0.3048), "0.0") _
                                    & " meters from inlet to pipe section " & Str(sSectionPipeData_a(I1, 1)) & _
                                    "  - " & Str(sSectionPipeData_a(I1, 2))
                                ELEVCODE = I1
                            End If
                        End If
                        ' If the drop would not fit CShort, the row is sent to the failure path at
                        ' 4160 before the conversion. Otherwise column 25 holds the whole-psi
                        ' drop, and it is subtracted from N at 802.
                        DIAPV = 3.63 * ENPV / PSBAR
                        If DIAPV > 32768 Then GoTo 4160
                        sSectionPipeData_a(I1, 25) = CShort(3.63 * ENPV / PSBAR)
                        ' DELT credits part of the feed's column 26 drop. The full value is
                        ' credited when the size is unchanged; half, truncated, when the size
                        ' changes or the row is tee type 1 or 2; and none for row 1. For example,
                        ' a feed column 26 of 8 with a size change gives DELT = 4, and with column
                        ' 25 = 12, N falls by 8.
                        If iCurrentSecInd > 1 Then
                            DELT = sSectionPipeData_a(j, 26)
                        End If
                        If sSectionPipeData_a(I1, 5) <> sSectionPipeData_a(j, 5) Then
                            DELT = Int(0.5 * sSectionPipeData_a(j, 26))
                        End If
                        If sSectionPipeData_a(I1, 16) = 1 Or sSectionPipeData_a(I1, 16) = 2 Then DELT = Int(0.5 * sSectionPipeData_a(j, 26))
                        If I1 = 1 Then DELT = 0
                        N = N + DELT - sSectionPipeData_a(I1, 25)
                        ' The pressure must stay at 71 psia or above after the drop. Otherwise the
                        ' row goes to 4160, where fixed runs keep stepping and design runs try an
                        ' enlargement.
                        If N < 71 Then GoTo 4160
                        ' WPS is the elevation head in whole psi. CShort rounds halves to even, so
                        ' 12.5 becomes 12. At density 100.9, a 10 ft rise gives 100.9·10/144 =
                        ' 7.0. N may not rise above the start pressure WPP.
                        WPS = CShort(sSectionPipeData_a(I1, 31) * sDensity_a(N) * sSectionPipeData_a(I1, 4) / 144)
                        N = N - WPS
                        If N < 25 Then GoTo 4160
                        If N > WPP Then N = WPP
4140:
                        ' STEPLENGTH holds the pipe length over which pressure falls by one
                        ' psi at the current N. MP sums these lengths until it reaches the
                        ' equivalent length ENT. N indexes sDensity_a, so N - 1 must stay at 21 or
                        ' above, which is the lowest filled index.
                        STEPLENGTH = -CUTTE9 * (sSectionPipeData_a(I1, 31) * sDensity_a(N) - sSectionPipeData_a(I1, 31) * sDensity_a(N - 1)) / _
                            (0.5 * (sSectionPipeData_a(I1, 31) * sDensity_a(N) + sSectionPipeData_a(I1, 31) * sDensity_a(N - 1))) + _
                            CUTTE8 * sSectionPipeData_a(I1, 31) * sDensity_a(N) / ENPV
                        ' A single step may not exceed the whole equivalent length. A negative
                        ' step means the density table no longer gives a drop, and the row takes
                        ' the failure path.
                        Select Case STEPLENGTH
                            Case Is > ENT
                                STEPLENGTH = ENT
                            Case Is < 0
                                GoTo 4160
                        End Select
                        TPS = TPipe - 10
                        If TPS < TPipe Then
                            If TPS < 0 Then TPS = 0
                            sSectionPipeData_a(I1, 18) = sSectionPipeData_a(I1, 18) + iVaporMultiplier * _
                                (STEPLENGTH * BB * 0.11 * sPipeParameter_a(ORI, 2) * _
                                (TPipe - TPS) / MINF)
                        Else
                            sSectionPipeData_a(I1, 18) = 0
                        End If
                        ' When MP reaches ENT, the last psi is counted only if the overshoot is at
                        ' least half the last step. For example, with ENT 50, MP at 48 and a step
                        ' of 4, MP becomes 52; the overshoot of 2 is ≥ 2, so N drops one more.
                        MP = MP + STEPLENGTH
                        Select Case MP
                            Case Is >= ENT
                                If STEPLENGTH / 2 <= MP - ENT Then N = N - 1
                                GoTo 4180
                        End Select
                        N = N - 1
                        ' Design runs check the ratio of N to row 1's start pressure while
                        ' stepping. A tee row, in traditional mode, needs at least 0.5, and a
                        ' nozzle row at least 0.4. Metric runs subtract 14.5 from both pressures
                        ' first. For example, 280 over 600 gives 0.467, which a nozzle row passes;
                        ' a failure goes to 4161 to enlarge a pipe.
                        If bFixCode = False Then
                            If bExtendedPipe = False Then
                                If sSectionPipeData_a(I1, 16) <> 0 And sSectionPipeData_a(I1, 1) <> _
                                    sSectionPipeData_a(I1 - 1, 1) Then
                                    Select Case bUnitsEng
                                        Case False
                                            PS1 = (N - 14.5) / (sSectionPipeData_a(1, 17) - 14.5)
                                        Case True
                                            PS1 = N / sSectionPipeData_a(1, 17)
                                    End Select
                                    If PS1 < 0.5 Then GoTo 4161
                                End If
                            End If
                            If sSectionPipeData_a(I1, 2) >= 301 Then
                                Select Case bUnitsEng
                                    Case False
                                        PS1 = (N - 14.5) / (sSectionPipeData_a(1, 17) - 14.5)
                                    Case True
                                        PS1 = N / sSectionPipeData_a(1, 17)
                                End Select
                                If PS1 < 0.4 Then GoTo 4161
                            End If
                        End If
                        ' Stepping continues one psi at a time until N reaches iPminimum + 1.
                        ' Below that, a design run tries a larger pipe, because the row cannot
                        ' finish at an acceptable pressure.
                        If N > iPminimum + 1 Then GoTo 4140
4160:
                        ' Fixed-code runs cannot resize pipes, so they keep stepping down to 21,
                        ' the lowest filled density index. Failing there on the first pass is
                        ' fatal. On later passes, SFP = 1 makes 4231 cut every flow by 2% and
                        ' count the cut in iTPNO.
                        If bFixCode = True Then
                            If N > 21 Then GoTo 4140
                            If IPPMAX = 1 Then
                                errorcounter = errorcounter + 1
                                If errorcounter < 500 Then
                                    errorArray(errorcounter) = "Fixed pipe system calculation fails on first iteration"
                                End If
                                errorcounter = errorcounter + 1
                                If errorcounter < 500 Then
                                    errorArray(errorcounter) = "This geneally occurs if pipe system is too long, pipe sizes too small or orifice sizes too large."
                                End If
                                bFAT = True
                                GoTo 7200
                            End If
                            SFP = 1
                            GoTo 4231
                        End If
4161:
                        ' To enlarge a pipe, the rows from I1 back to row 1 are scanned. Rows not
                        ' locked by bPipeSizeFixed lose their +100 mark. Rows still marked, or
                        ' already at size 14, are skipped. For each remaining row, FRATE is its
                        ' flow divided by the minimum flow V of the next size up.
                        SAD = False
                        SPP = 0
                        iEnlargeSec = 0
                        For iSec = I1 To 1 Step -1
                            If bPipeSizeFixed(iSec) = False Then
                                If sSectionPipeData_a(iSec, 5) > 100 Then
                                    sSectionPipeData_a(iSec, 5) = sSectionPipeData_a(iSec, 5) - 100
                                End If
                            End If
                            If sSectionPipeData_a(iSec, 5) > 100 Then GoTo 4172
                            If sSectionPipeData_a(iSec, 5) = iIncrementPipeSizes Then GoTo 4172
                            TXTX8 = sSectionPipeData_a(iSec, 5) + iIncrementPipeSizes * (sSectionPipeData_a(iSec, 22) - 1) + 1
                            If bExtendedPipe = True Then
                                V = 4.2065 * sPipeParameter_a(TXTX8, 1) ^ 2 - 0.6064 * sPipeParameter_a(TXTX8, 1) + 0.294
                            Else
                                V = 4.2065 * sPipeParameter_a(TXTX8, 1) ^ 2 - 0.6064 * sPipeParameter_a(TXTX8, 1) + 0.294
                            End If
                            ' The row chosen is the one with the largest FRATE of at least 1,
                            ' meaning its flow still meets the next size's minimum. A nozzle row
                            ' at size 8 is excluded. For example, candidates with FRATE 1.3 and
                            ' 2.1 lead to the second being enlarged.
                            FRATE = sSectionPipeData_a(iSec, 13) / V
                            If FRATE < 1 Then GoTo 4172
                            If SPP <= 0 Then GoTo 4171
                            If FRATE < SPP Then GoTo 4172
4171:
                            If sSectionPipeData_a(iSec, 2) > 300 Then
                                If sSectionPipeData_a(iSec, 5) = 8 Then GoTo 4172
                            End If
                            SPP = FRATE
                            iEnlargeSec = iSec
                            SAD = True
4172:
                        Next iSec
                        ' When no row can grow and N is still above 76, stepping resumes.
                        ' Otherwise, at the pressure floor, the calculation ends with a warning.
                        ' In metric runs the floor is given as 0.0689·(N − 15) bar, so N = 121
                        ' reads 7.3 bar.
                        If SAD = False Then
                            If N > 76 Then GoTo 4140
                            If N <= iPminimum + 1 And bUnitsEng = False Then
                                errorcounter = errorcounter + 1
                                If errorcounter < 500 Then
                                    errorArray(errorcounter) = "WARNING Pressure in Section " & Str(sSectionPipeData_a(I1, 1)) & "-" & Str(sSectionPipeData_a(I1, 2)) & _
                                        " drops below " & Str(0.0689 * (N - 15)) & "  bar"
                                End If
                                errorcounter = errorcounter + 1
                                If errorcounter < 500 Then errorArray(errorcounter) = "Flow rate in section is " & VB6.Format(Str(0.4535924 * sSectionPipeData_a(I1, 13)), "0.0") & " kgs/sec."
                            End If
                            If N <= iPminimum + 1 And bUnitsEng = True Then
                                errorcounter = errorcounter + 1
                                If errorcounter < 500 Then
                                    errorArray(errorcounter) = "WARNING PRESSURE IN SEC" & Str(sSectionPipeData_a(I1, 1)) & "-" & Str(sSectionPipeData_a(I1, 2)) & _
                                        " DROPS BELOW " & Str(N - 1) & " PSIA"
                                End If
                            End If
                            If N <= iPminimum + 1 Then
                                If bResearchVersion = True Then
                                    If bExtendedPipe = True Then
                                        errorcounter = errorcounter + 1
                                        If errorcounter < 500 Then
                                            errorArray(errorcounter) = "Extended method used"
                                        End If
                                    Else
                                        errorcounter = errorcounter + 1
                                        If errorcounter < 500 Then
                                            errorArray(errorcounter) = "Traditional method used"
                                        End If
                                    End If
                                End If
                                If sSectionPipeData_a(I1, 5) < 100 Then
                                    errorcounter = errorcounter + 1
                                    If errorcounter < 500 Then
                                        errorArray(errorcounter) = "PIPE SIZE IS MAXIMUM FOR FLOW RATE.  CHECK FOR EXCESSIVE PIPE LENGTHS OR FLOW RATES"
                                    End If
                                Else
                                    errorcounter = errorcounter + 1
                                    If errorcounter < 500 Then
                                        errorArray(errorcounter) = "CHECK FOR FIXED PIPE SIZES, EXCESSIVE PIPE LENGTHS OR FLOW RATES"
                                    End If
                                End If
                                bFAT = True
                                Call ListErrors()
                                GoTo FinishCalc
                            End If
                            If N <= iPminimum + 1 Then GoTo BalanceCheck
                        End If
4173:
                        ' The chosen row grows by one size code. 4231 then clears the pressures
                        ' and starts a fresh pass with the new size.
                        sSectionPipeData_a(iEnlargeSec, 5) = sSectionPipeData_a(iEnlargeSec, 5) + 1
                        GoTo 4231
4180:
                        ' The end pressure, column 14, is N but never above the row's start
                        ' pressure. Column 26 records the drop at the end density, which branches
                        ' credit as DELT; in extended mode before the interface it is 0.
                        XPS = N
                        If XPS > CInt(sSectionPipeData_a(I1, 17)) Then
                            sSectionPipeData_a(I1, 14) = sSectionPipeData_a(I1, 17)
                        Else
                            sSectionPipeData_a(I1, 14) = N
                        End If
                        MP = 0
                        If bExtendedPipe And WP < PSTOP Then
                            sSectionPipeData_a(I1, 26) = 0
                        Else
                            sSectionPipeData_a(I1, 26) = CShort(3.63 * ENPV / (sSectionPipeData_a(I1, 31) * sDensity_a(N) * sPipeParameter_a(ORI, 1) ^ 4))
                        End If
                        ' If the climb at 670 computed a feed instead of the listed row, control
                        ' returns to the listed row with its heat total cleared.
                        If I1 <> iCurrentSecInd Then
                            I1 = iCurrentSecInd
                            sSectionPipeData_a(I1, 18) = 0
                            GoTo 9000
                        End If
4181:
                    Next iCurrentSecInd
                    ' The agent held in rows 2 onward is each row's volume (column 15 from
                    ' PIPEVOLUME) times column 31 times the mean of its start and end densities.
                    ' Rows on partial manifolds are also totalled separately for the scaling at
                    ' 999.
                    AGENTINPIPE = 0
                    VolumeTemp = 0
                    PSTOPX = 0
                    PSTOPZ = 0
                    PIPEVOLUME()
                    For iCurrentSecInd = iTotNumberOfSections To 2 Step -1
                        AGENTINPIPE = AGENTINPIPE + sSectionPipeData_a(iCurrentSecInd, 15) * 0.5 * sSectionPipeData_a(iCurrentSecInd, 31) * (sDensity_a(sSectionPipeData_a(iCurrentSecInd, 17)) + sDensity_a(sSectionPipeData_a(iCurrentSecInd, 14)))
                        VolumeTemp = VolumeTemp + sSectionPipeData_a(iCurrentSecInd, 15)
                        If sSectionPipeData_a(iCurrentSecInd, 24) > 0 And sSectionPipeData_a(iCurrentSecInd, 24) < iNumberCyl Then
                            PSTOPX = PSTOPX + sSectionPipeData_a(iCurrentSecInd, 15) * 0.5 * sSectionPipeData_a(iCurrentSecInd, 31) * (sDensity_a(sSectionPipeData_a(iCurrentSecInd, 17)) + sDensity_a(sSectionPipeData_a(iCurrentSecInd, 14)))
                            PSTOPZ = PSTOPZ + sSectionPipeData_a(iCurrentSecInd, 15)
                        End If
                    Next iCurrentSecInd
                    If iNumberCyl > 1 Then
                        For iCurrentSecInd = 1 To iTotNumberOfSections
                            If sSectionPipeData_a(iCurrentSecInd, 24) > 0 And sSectionPipeData_a(iCurrentSecInd, 24) < iNumberCyl Then GoTo 4188
                            If sSectionPipeData_a(iCurrentSecInd, 24) = iNumberCyl Then
                                ' The partial-manifold totals are divided by the cylinder count of
                                ' the row before the full manifold and multiplied by iNumberCyl.
                                ' Example: 3 lb over a 2-cylinder row with 6 cylinders adds 9 lb.
                                ' The test uses that row's count against iNumberCyl - 1, and
                                ' skips a row that is no manifold (count 0).
                                If sSectionPipeData_a(iCurrentSecInd - 1, 24) > 0 And sSectionPipeData_a(iCurrentSecInd - 1, 24) < iNumberCyl - 1 Then
                                    PSTOPX = PSTOPX / sSectionPipeData_a(iCurrentSecInd - 1, 24)
                                    AGENTINPIPE = AGENTINPIPE + PSTOPX * iNumberCyl
                                    PSTOPZ = PSTOPZ / sSectionPipeData_a(iCurrentSecInd - 1, 24)
                                    PSTOPZ = PSTOPZ * iNumberCyl
                                    VolumeTemp = VolumeTemp + PSTOPZ
                                End If
                            End If
4188:
                        Next iCurrentSecInd
                    End If
                    ' The dead volume is counted at the density of row 1's end pressure.
                    AGENTINPIPE = AGENTINPIPE + sDeadVolume * sDensity_a(sSectionPipeData_a(1, 14))
                    VolumeTemp = VolumeTemp + sDeadVolume
                    ' CCC is the agent in pipe over the total stored; for example, 60 lb in pipe
                    ' with 2 cylinders of 150 lb gives 0.2. PSNPT is the stored agent's volume at
                    ' row 1's start density, and PSTOP, pipe volume minus PSNPT, places the
                    ' extended-mode interface on the next pass.
                    CCC = AGENTINPIPE / (iNumberCyl * sWeightInCyl)
                    PSNPT = iNumberCyl * sWeightInCyl / sDensity_a(sSectionPipeData_a(1, 17))
                    PSTOP = VolumeTemp - PSNPT
                    FPV = 74.327 * Math.Exp(-1.144 * sFillDensity)
                    ' Extended mode takes the reference pressure from the gas expansion. For
                    ' example, 100 L of cylinders, 20 L of pipe and 60 L of agent give GASTEM =
                    ' (100 + 20 − 30)/100 = 0.9 and FF1 = 0.875. At fill density 1.0, FPV = 23.68,
                    ' so p8 = 23.68/0.875·14.5 = 392.
                    If bExtendedPipe = True Then
                        GFF = iNumberCyl * sCylinderVolume
                        PIPELITRES = VolumeTemp / 0.03531467
                        AGENTLITRES = PSNPT / 0.03531467
                        GASTEM = (GFF + PIPELITRES - 0.5 * AGENTLITRES) / GFF
                        FF1 = 1.0543 * GASTEM - 0.0736
                        XTW = FPV * (1 / FF1)
                        p8 = XTW * 14.5
                        GHOSTITER = (iNumberCyl * sCylinderVolume * 0.03531467 + VolumeTemp - PSNPT) / (iNumberCyl * sCylinderVolume * 0.03531467)
                        FF1 = 1.0543 * GHOSTITER - 0.0736
                        Yxx = FPV * (1 / FF1)
                        ' CONV compares the fill-density pressure with the pressure after full
                        ' expansion on a log scale. Research runs report it as Gamma at 2052 and
                        ' stop when it is below 1 while p8 is above 1.
                        CONV = Math.Log(FPV / Yxx) / Math.Log(GHOSTITER)
                    Else
4182:
                        ' Traditional mode reads the reference from the fill-density line at 95%.
                        ' At fill density 1.0 with CCC = 0.2, that is 0.95·(629.31 − 76.0) =
                        ' 525.6. At fill density 1.0 or more, it is scaled by a factor capped at 1
                        ' that depends on stored weight per pipe volume; at 0.3 or less it is
                        ' raised by 10%.
                        p8 = 0.95 * (PMAX + BBBB * CCC)
                        TPS = 0.000001 * (sWeightInCyl / VolumeTemp) ^ 2 - 0.0014 * (sWeightInCyl / VolumeTemp) + 1.151
                        PP = TPS
                        Select Case TPS
                            Case Is > 1
                                TPS = 1
                        End Select
                        Select Case sFillDensity
                            Case Is >= 1
                                p8 = TPS * p8
                            Case Is <= 0.3!
                                p8 = 1.1 * p8
                        End Select
                        Select Case bResearchVersion
                            Case False
                                PER = 0.8
                            Case True
                                PER = 1.1
                        End Select
                        ' Above PER, which is 80% or 110% in research runs, the traditional method
                        ' is not allowed. An automatic run leaves with the repeat flags set so the
                        ' caller can rerun in extended mode.
                        If CCC > PER Then
                            CCC = AGENTINPIPE / (iNumberCyl * sWeightInCyl)
                            errorcounter = errorcounter + 1
                            If errorcounter < 500 Then
                                errorArray(errorcounter) = "Percent in pipe estimated at " & VB6.Format(Str(CCC), "0.0%")
                            End If
                            errorcounter = errorcounter + 1
                            If errorcounter < 500 Then
                                errorArray(errorcounter) = "System must be calculated using Extended Reach method."
                            End If
                            bFAT = True
                            If bAutomatic = True Then
                                bRepeat = True
                                bExtendedPipe = True
                                sRepeatPercentInPipe = CCC
                                Exit Sub
                            End If
                            Call ListErrors()
                            GoTo FinishCalc
                        End If
                    End If

                    ' Even under PER, a non-research automatic traditional run with more than 80%
                    ' agent in the pipe leaves for an extended rerun.
                    If CCC > 0.8 And Not bExtendedPipe And Not bResearchVersion Then
                        If bAutomatic = True Then
                            bRepeat = True
                            bExtendedPipe = True
                            sRepeatPercentInPipe = CCC
                            Exit Sub
                        End If
                    End If

                    ' Above 80% agent in pipe the traditional method widens the tolerance 2 psi
                    ' more and fails once it passes 6. This reads ITERCOUNT before the reset below.
                    If CCC > 0.8 And Not bExtendedPipe Then
                        If ITERCOUNT > iTotNumberOfSections * 50 Then
                            ITER = ITER + 2
                            If ITER > 6 Then
                                errorcounter = errorcounter + 1
                                If errorcounter < 500 Then
                                    errorArray(errorcounter) = "System pressures are not converging.  Attempt calculation using Extended Reach method."
                                End If
                                bFAT = True
                                If bAutomatic = True Then
                                    bRepeat = True
                                    bExtendedPipe = True
                                    sRepeatPercentInPipe = CCC
                                    Exit Sub
                                End If
                                Call ListErrors()
                                GoTo FinishCalc
                            End If
                        End If
                    End If

                    ' After 50 passes per section without meeting ITER, the counter restarts and
                    ' the tolerance grows by 2 psi, up to 6.
                    If ITERCOUNT > iTotNumberOfSections * 50 Then
                        ITERCOUNT = 1
                        If ITER < 6 Then ITER = ITER + 2
                    End If

                    ' WPP moves 95% of the way to the reference. For example, WPP 591.3 and p8
                    ' 525.6 differ by 65.7 > 2, so WPP becomes 0.95·525.6 + 0.05·591.3 = 528.9,
                    ' and the march is run again.
                    If Math.Abs(WPP - p8) > ITER Then
                        WPP = 0.95 * p8 + 0.05 * WPP
                        If ITERCOUNT < 30000 Then ITERCOUNT = ITERCOUNT + 1
                        Continue Do
                    End If
                    ' Once pressures converge in a design run, each nozzle's orifice is sized from
                    ' its flow and end pressure through sSpecificRate_a. The flow loop is then
                    ' left with Exit Do, so a design pass needs only one converged march.
                    If bFixCode = False Then
5000:
                        For iCurrentSecInd = iTotNumberOfSections To 1 Step -1
                            If sSectionPipeData_a(iCurrentSecInd, 5) > 100 Then
                                ORI = (sSectionPipeData_a(iCurrentSecInd, 22) - 1) * iIncrementPipeSizes + (sSectionPipeData_a(iCurrentSecInd, 5) - 100)
                            End If
                            If sSectionPipeData_a(iCurrentSecInd, 2) < 301 Then GoTo 5010
                            If sSectionPipeData_a(iCurrentSecInd, 5) < 100 Then
                                ORI = sSectionPipeData_a(iCurrentSecInd, 5) + iIncrementPipeSizes * (sSectionPipeData_a(iCurrentSecInd, 22) - 1)
                            End If
                            TPS = sSectionPipeData_a(iCurrentSecInd, 31) ^ 0.5 * sSpecificRate_a(sSectionPipeData_a(iCurrentSecInd, 14)) * 0.7853982448577881 * sPipeParameter_a(ORI, 1) ^ 2
                            TPS = sSectionPipeData_a(iCurrentSecInd, 13) / TPS
                            VOS = TPS * PI4 * sPipeParameter_a(ORI, 1) ^ 2
                            GOC = 0.5791
                            GOE = VOS / GOC
                            ' The discharge coefficient and orifice size depend on each other, so
                            ' they are solved together. The diameter comes from VOS/GOC, GOC is
                            ' refit as −0.2095X² + 0.0807X + 0.5731 with X = diameter over pipe
                            ' parameter 1, and it is averaged with the previous value until the
                            ' relative change is below 0.0001. At X ≥ 0.75, GOC is fixed at 0.5.
                            Do
5005:
                                sSectionPipeData_a(iCurrentSecInd, 30) = (GOE / PI4) ^ 0.5
                                XXX = sSectionPipeData_a(iCurrentSecInd, 30) / sPipeParameter_a(ORI, 1)
                                Select Case XXX
                                    Case Is >= 0.75
                                        GOC = 0.5
                                        Exit Do
                                End Select
                                TPS = GOC
                                GOC = -0.2095 * XXX ^ 2 + 0.0807 * XXX + 0.5731
                                If GOC <= 0 Then GOC = 1
                                ERRORPERCENT = 1 - TPS / GOC
                                ERRORPERCENT = Math.Abs(ERRORPERCENT)
                                If ERRORPERCENT < 0.0001 Then Exit Do
                                GOC = TPS + GOC
                                GOC = GOC / 2
                                GOE = VOS / GOC
                            Loop
5008:
                            ' The port diameter is the combined diameter over √7 or √16, in mm,
                            ' rounded by RoundToTenth, and column 30 is rebuilt from it. For
                            ' example, a combined 1.0 gives 0.378 × 25.4 = 9.6 mm, and √7·9.6 =
                            ' 25.4 again.
                            Select Case bNozzlePort16(iCurrentSecInd)
                                Case False
                                    sSectionPipeData_a(iCurrentSecInd, 29) = (sSectionPipeData_a(iCurrentSecInd, 30) ^ 2 / 7) ^ 0.5
                                Case True
                                    sSectionPipeData_a(iCurrentSecInd, 29) = (sSectionPipeData_a(iCurrentSecInd, 30) ^ 2 / 16) ^ 0.5
                            End Select
                            sSectionPipeData_a(iCurrentSecInd, 29) = 25.4 * sSectionPipeData_a(iCurrentSecInd, 29)
                            RoundToTenth(sSectionPipeData_a(iCurrentSecInd, 29))
                            Select Case bNozzlePort16(iCurrentSecInd)
                                Case False
                                    sSectionPipeData_a(iCurrentSecInd, 30) = (7 * sSectionPipeData_a(iCurrentSecInd, 29) ^ 2) ^ 0.5
                                Case True
                                    sSectionPipeData_a(iCurrentSecInd, 30) = (16 * sSectionPipeData_a(iCurrentSecInd, 29) ^ 2) ^ 0.5
                            End Select
5010:
                        Next iCurrentSecInd
                        Exit Do
                    End If
6000:
                    ' In fixed-code passes, every 25 passes per section loosen CONVERGE by 0.005,
                    ' up to 0.07, and IPPMAX restarts at 2. The nozzle loop below compares each
                    ' flow with the theoretical flow, Prom, at the nozzle's end pressure.
                    IPPMAX = IPPMAX + 1
                    If IPPMAX > iTotNumberOfSections * 25 Then
                        CONVERGE = CONVERGE + 0.005
                        IPPMAX = 2
                        Select Case CONVERGE
                            Case Is > 0.07!
                                CONVERGE = 0.07
                        End Select
                    End If
                    iResultsFile = FreeFile()
                    k = 0
                    For iCurrentSecInd = 1 To iTotNumberOfSections
                        If sSectionPipeData_a(iCurrentSecInd, 2) < 301 Then GoTo 6100
                        If sSectionPipeData_a(iCurrentSecInd, 5) >= 100 Then
                            PPS = sSectionPipeData_a(iCurrentSecInd, 13)
                            ORI = (sSectionPipeData_a(iCurrentSecInd, 22) - 1) * iIncrementPipeSizes + (sSectionPipeData_a(iCurrentSecInd, 5) - 100)
                            GoTo 6026
                        End If
6025:
                        If sSectionPipeData_a(iCurrentSecInd, 5) < 100 Then
                            ORI = sSectionPipeData_a(iCurrentSecInd, 5) + iIncrementPipeSizes * (sSectionPipeData_a(iCurrentSecInd, 22) - 1)
                        End If
6026:
                        N = sSectionPipeData_a(iCurrentSecInd, 14)
                        XXX = sSectionPipeData_a(iCurrentSecInd, 30) / 25.4 / sPipeParameter_a(ORI, 1)
                        GOC = -0.2095 * XXX ^ 2 + 0.0807 * XXX + 0.5731
                        Prom = sSectionPipeData_a(iCurrentSecInd, 31) ^ 0.5 * sSpecificRate_a(N) * 0.7853982448577881 * GOC * (sSectionPipeData_a(iCurrentSecInd, 30) / 25.4) ^ 2
                        If Math.Abs(1 - Prom / sSectionPipeData_a(iCurrentSecInd, 13)) <= CONVERGE Then GoTo 6100
                        ' The first miss stores Prom in column 21 as the previous value. When the
                        ' previous flow PPS exceeds it, the flow is averaged with column 21 to
                        ' damp swings.
                        If sSectionPipeData_a(iCurrentSecInd, 21) = 0 Then sSectionPipeData_a(iCurrentSecInd, 21) = Prom
                        If PPS > sSectionPipeData_a(iCurrentSecInd, 21) Then
                            sSectionPipeData_a(iCurrentSecInd, 13) = (sSectionPipeData_a(iCurrentSecInd, 21) + sSectionPipeData_a(iCurrentSecInd, 13)) / 2
                            sSectionPipeData_a(iCurrentSecInd, 21) = PPS
                            k = 1
                            GoTo 6100
                        End If
6027:
                        ' Otherwise the flow moves 30% of the gap, scaled by end pressure over
                        ' start pressure. For example, flow 5, Prom 6, end 300 and WPP 600 give
                        ' +0.15. If no nozzle changed (k = 0), the flows have converged and the
                        ' loop ends.
                        Prom = 0.3 * (Prom - sSectionPipeData_a(iCurrentSecInd, 13)) * sSectionPipeData_a(iCurrentSecInd, 14) / WPP
                        sSectionPipeData_a(iCurrentSecInd, 13) = sSectionPipeData_a(iCurrentSecInd, 13) + Prom
                        sSectionPipeData_a(iCurrentSecInd, 21) = PPS
                        k = 1
6100:
                    Next iCurrentSecInd
                    If k = 0 Then Exit Do
4231:
                    ' After 1000 flow cuts, or after MAXI passes, the fixed system cannot
                    ' converge. Each nozzle that is outside CONVERGE is reported and marked fatal.
                    ' Control then jumps to 7200, where times are computed from the current
                    ' values.
                    If iTPNO >= 1000 Or IPPMAX >= MAXI Then
                        errorcounter = errorcounter + 1
                        If errorcounter < 500 Then
                            errorArray(errorcounter) = "CALCULATION OF FIXED PIPE AND FIXED NOZZLE SYSTEM FAILS"
                        End If
                        errorcounter = errorcounter + 1
                        If errorcounter < 500 Then errorArray(errorcounter) = "PIPING SYSTEM IS TOO LONG, PIPE SIZES TOO SMALL OR NOZZLE SIZES TOO LARGE  REDESIGN SYSTEM   -  FURTHER CALCULATION USING THIS DATA WILL NOT PRODUCE AN ACCEPTABLE ANSWER"
                        If bResearchVersion = True Then
                            bResultsExist = True
                        End If
                        IPPMAX = IPPMAX + 1
                        For iCurrentSecInd = 1 To iTotNumberOfSections
                            If sSectionPipeData_a(iCurrentSecInd, 2) < 301 Then Continue For
                            If sSectionPipeData_a(iCurrentSecInd, 5) >= 100 Then
                                PPS = sSectionPipeData_a(iCurrentSecInd, 13)
                                ORI = (sSectionPipeData_a(iCurrentSecInd, 22) - 1) * iIncrementPipeSizes + (sSectionPipeData_a(iCurrentSecInd, 5) - 100)
                                GoTo PexCalc
                            End If
                            If sSectionPipeData_a(iCurrentSecInd, 5) < 100 Then
                                ORI = sSectionPipeData_a(iCurrentSecInd, 5) + iIncrementPipeSizes * (sSectionPipeData_a(iCurrentSecInd, 22) - 1)
                            End If
PexCalc:
                            N = sSectionPipeData_a(iCurrentSecInd, 14)
                            XXX = sSectionPipeData_a(iCurrentSecInd, 30) / 25.4 / sPipeParameter_a(ORI, 1)
                            GOC = -0.2095 * XXX ^ 2 + 0.0807 * XXX + 0.5731
                            Prom = sSectionPipeData_a(iCurrentSecInd, 31) ^ 0.5 * sSpecificRate_a(N) * 0.7853982448577881 * GOC * (sSectionPipeData_a(iCurrentSecInd, 30) / 25.4) ^ 2
                            PEX = Math.Abs(1 - Prom / sSectionPipeData_a(iCurrentSecInd, 13))
                            If PEX > CONVERGE Then
                                errorcounter = errorcounter + 1
                                If errorcounter < 500 Then
                                    errorArray(errorcounter) = "Flow for nozzle " & Str(sSectionPipeData_a(iCurrentSecInd, 2)) & " fails to converge within " & VB6.Format(Str(CONVERGE), "###.#%") & " Convergence to " & VB6.Format(PEX, "##.##%")
                                End If
                                errorcounter = errorcounter + 1
                                If errorcounter < 500 Then errorArray(errorcounter) = "Flow rate calculated " & Str(PPS * 60) & " Flow rate theoretical " & Str(Prom * 60) & " at " & Str(N) & " psia"
                            End If
                            bFAT = True
                        Next iCurrentSecInd
                        FileClose(iResultsFile)
                        GoTo 7200
                    End If
                    ' Before the next pass, all computed pressures and times are cleared and
                    ' column 31 returns to 1. When the previous pass failed on pressure (SFP = 1),
                    ' every flow is cut by 2%.
                    For iCurrentSecInd = 1 To iTotNumberOfSections
                        sSectionPipeData_a(iCurrentSecInd, 18) = 0
                        sSectionPipeData_a(iCurrentSecInd, 26) = 0
                        sSectionPipeData_a(iCurrentSecInd, 17) = 0
                        sSectionPipeData_a(iCurrentSecInd, 14) = 0
                        sSectionPipeData_a(iCurrentSecInd, 31) = 1
                        If bFixCode And SFP = 1 Then sSectionPipeData_a(iCurrentSecInd, 13) = 0.98 * sSectionPipeData_a(iCurrentSecInd, 13)
                    Next iCurrentSecInd
                    If bFixCode And SFP = 1 Then iTPNO = iTPNO + 1
6111:
                    ' Pipe row flows are rebuilt from the current nozzle flows in the same order
                    ' as at 546 and 569. TER is then found again, and the manifold rows get their
                    ' cylinder shares.
                    TER = 0
                    For iCurrentSecInd = 1 To iTotNumberOfSections
                        If sSectionPipeData_a(iCurrentSecInd, 2) < 301 Then sSectionPipeData_a(iCurrentSecInd, 13) = 0
6150:
                    Next iCurrentSecInd
                    For iCurrentSecInd = iTotNumberOfSections To 1 Step -1
                        If sSectionPipeData_a(iCurrentSecInd, 2) < 301 Then GoTo 6590
6520:
                        iNozzle = iCurrentSecInd
                        For L = iTotNumberOfSections To 1 Step -1
                            If sSectionPipeData_a(iNozzle, 1) <> sSectionPipeData_a(L, 2) Then
                            Else
                                If sSectionPipeData_a(L, 24) >= 1 And sSectionPipeData_a(iCurrentSecInd, 2) < 301 Then
                                    errorcounter = errorcounter + 1
                                    If errorcounter < 500 Then
                                        errorArray(errorcounter) = "14a ERROR--MANIFOLD SECTION MAY NOT FEED NOZZLE BRANCH DIRECTLY"
                                    End If
                                    bFAT = True
                                    Call ListErrors()
                                    GoTo FinishCalc
                                End If
                                sSectionPipeData_a(L, 13) = sSectionPipeData_a(L, 13) + sSectionPipeData_a(iNozzle, 13)
                            End If
6523:
                        Next L
6590:
                    Next iCurrentSecInd
                    For iCurrentSecInd = iTotNumberOfSections To 1 Step -1
                        If sSectionPipeData_a(iCurrentSecInd, 2) >= 301 Then
                        Else
                            If sSectionPipeData_a(iCurrentSecInd, 24) >= 1 Then GoTo 6595
                            For L = iTotNumberOfSections To 1 Step -1
                                If sSectionPipeData_a(iCurrentSecInd, 1) <> sSectionPipeData_a(L, 2) Then
                                Else
                                    sSectionPipeData_a(L, 13) = sSectionPipeData_a(L, 13) + sSectionPipeData_a(iCurrentSecInd, 13)
                                End If
6592:
                            Next L
                        End If
6595:
                    Next iCurrentSecInd
                    For iCurrentSecInd = 1 To iTotNumberOfSections
                        If sSectionPipeData_a(iCurrentSecInd, 13) >= TER Then TER = sSectionPipeData_a(iCurrentSecInd, 13)
6596:
                    Next iCurrentSecInd
                    SFP = 0
                    For iCurrentSecInd = 1 To iTotNumberOfSections
                        If sSectionPipeData_a(iCurrentSecInd, 24) = 0 Or sSectionPipeData_a(iCurrentSecInd, 2) > 300 Then GoTo 6597
                        sSectionPipeData_a(iCurrentSecInd, 13) = TER * sSectionPipeData_a(iCurrentSecInd, 24) / iNumberCyl
6597:
                    Next iCurrentSecInd
                    'End of special loop for fixed pipe fixed orifice systems
                    FileClose(iResultsFile)
                Loop
7000:
                ' Label 7000 is matched by the error handler for overflows in the timing step
                ' below. bFixCode is switched off again so that balancing and time correction
                ' treat a second pass as a design run.
                If Not OVERWRITEFLAG Then bFixCode = False

                ' Column 26 becomes a time: the heat total, column 18, over flow times SINTER. For
                ' example, 1.2/(4·0.5) = 0.6 s. If no row gathered any heat total, arrival times
                ' are skipped.
                SINTER = 0.5
                If bExtendedPipe = True Then SINTER = 0.75
                TQ = 0
                TX = 0
                For iCurrentSecInd = 1 To iTotNumberOfSections
                    If sSectionPipeData_a(iCurrentSecInd, 5) > 100 Then ORI = (sSectionPipeData_a(iCurrentSecInd, 22) - 1) * _
                       iIncrementPipeSizes + (sSectionPipeData_a(iCurrentSecInd, 5) - 100)
                    TQ = TQ + sSectionPipeData_a(iCurrentSecInd, 18)
                    sSectionPipeData_a(iCurrentSecInd, 26) = sSectionPipeData_a(iCurrentSecInd, 18) / (sSectionPipeData_a(iCurrentSecInd, 13) * SINTER)
                Next iCurrentSecInd
                If TQ = 0 Then GoTo 7200
                ' Column 28 is the arrival time at a row's end: its own time plus its feed's
                ' column 28. A feed still at 0 is computed first by moving L to it (7130), and
                ' then the row is retried. A genuine zero time therefore looks the same as "not
                ' yet computed".
                sSectionPipeData_a(1, 28) = sSectionPipeData_a(1, 26)
                iCurrentSecInd = 0
7100:
                iCurrentSecInd = iCurrentSecInd + 1
                If iCurrentSecInd = iTotNumberOfSections + 1 Then GoTo 7200
                L = iCurrentSecInd
7110:
                For iFeed = 1 To iTotNumberOfSections
                    If sSectionPipeData_a(iFeed, 2) <> sSectionPipeData_a(L, 1) Then
                    Else
                        If sSectionPipeData_a(iFeed, 28) = 0 Then GoTo 7130
                        sSectionPipeData_a(L, 28) = sSectionPipeData_a(L, 26) + sSectionPipeData_a(iFeed, 28)
                        Exit For
                    End If
7120:
                Next iFeed
7125:
                If L = iCurrentSecInd Then GoTo 7100
                L = iCurrentSecInd
                GoTo 7110
7130:
                L = iFeed
                GoTo 7110

7200:
                ' The search starts TZ from the first nozzle row after row 1. The loop below then
                ' sets TZ to the earliest nozzle arrival and TY to the latest. This relies on at
                ' least one nozzle row existing, which 119 ensures.
                iCurrentSecInd = 1
                TY = 0
                Do
                    iCurrentSecInd = iCurrentSecInd + 1
                    If sSectionPipeData_a(iCurrentSecInd, 2) >= 301 Then TZ = sSectionPipeData_a(iCurrentSecInd, 28)
                Loop Until sSectionPipeData_a(iCurrentSecInd, 2) >= 301
                For iCurrentSecInd = 1 To iTotNumberOfSections
                    If sSectionPipeData_a(iCurrentSecInd, 2) < 301 Then GoTo 7137
                    If sSectionPipeData_a(iCurrentSecInd, 28) <= TZ Then TZ = sSectionPipeData_a(iCurrentSecInd, 28)
7135:
                    If sSectionPipeData_a(iCurrentSecInd, 28) < TY Then GoTo 7137
                    TY = sSectionPipeData_a(iCurrentSecInd, 28)
7137:
                Next iCurrentSecInd
                ' A nozzle's quantity, column 18, is what it discharges while flow builds up
                ' (arrival time × SINTER × flow) plus full flow until the last arrival. For
                ' example, arrival 1.0, TY 1.5, flow 4 and SINTER 0.5 give 2 + 2 = 4.
                For iCurrentSecInd = 1 To iTotNumberOfSections
                    sSectionPipeData_a(iCurrentSecInd, 27) = 0
                    If sSectionPipeData_a(iCurrentSecInd, 2) >= 301 Then
                        sSectionPipeData_a(iCurrentSecInd, 18) = sSectionPipeData_a(iCurrentSecInd, 28) * SINTER * sSectionPipeData_a(iCurrentSecInd, 13) + sSectionPipeData_a(iCurrentSecInd, 13) * (TY - sSectionPipeData_a(iCurrentSecInd, 28))
                        TX = TX + sSectionPipeData_a(iCurrentSecInd, 18)
                    End If
7190:
                Next iCurrentSecInd
                ' The end of liquid discharge is TY plus the time for the remaining 95% of stored
                ' agent to leave at TER. For example, 300 lb, TX 20 and TER 30 give (285 − 20)/30
                ' = 8.83, so the end is at 10.33 s.
                TOTALMASS = iNumberCyl * sWeightInCyl * sFF - TX
                TOTALFLOW = TOTALMASS / TER
                sEndofLiquidTime = TY + TOTALFLOW
                AGENTINPIPE = 0
                VolumeTemp = 0
                PSTOPZ = 0
                PSTOPX = 0
                ' Column 32 is the agent mass per row, without column 31, and column 33 is the
                ' time to empty it at the row flow. p8 is set here to the agent-in-pipe fraction,
                ' and it is reported at 1723.
                PIPEVOLUME()
                For iCurrentSecInd = iTotNumberOfSections To 2 Step -1
                    AGENTINPIPE = AGENTINPIPE + sSectionPipeData_a(iCurrentSecInd, 15) * 0.5 * sSectionPipeData_a(iCurrentSecInd, 31) * (sDensity_a(sSectionPipeData_a(iCurrentSecInd, 17)) + sDensity_a(sSectionPipeData_a(iCurrentSecInd, 14)))
                    sSectionPipeData_a(iCurrentSecInd, 32) = sSectionPipeData_a(iCurrentSecInd, 15) * 0.5 * (sDensity_a(sSectionPipeData_a(iCurrentSecInd, 17)) + sDensity_a(sSectionPipeData_a(iCurrentSecInd, 14)))
                    sSectionPipeData_a(iCurrentSecInd, 33) = sSectionPipeData_a(iCurrentSecInd, 32) / sSectionPipeData_a(iCurrentSecInd, 13)
                    VolumeTemp = VolumeTemp + sSectionPipeData_a(iCurrentSecInd, 15)
                    If sSectionPipeData_a(iCurrentSecInd, 24) > 0 And sSectionPipeData_a(iCurrentSecInd, 24) < iNumberCyl Then
                        PSTOPX = PSTOPX + sSectionPipeData_a(iCurrentSecInd, 15) * 0.5 * sSectionPipeData_a(iCurrentSecInd, 31) * (sDensity_a(sSectionPipeData_a(iCurrentSecInd, 17)) + sDensity_a(sSectionPipeData_a(iCurrentSecInd, 14)))
                        PSTOPZ = PSTOPZ + sSectionPipeData_a(iCurrentSecInd, 15)
                    End If
                Next iCurrentSecInd
                If iNumberCyl > 1 Then
                    For iCurrentSecInd = 1 To iTotNumberOfSections
                        If sSectionPipeData_a(iCurrentSecInd, 24) > 0 And sSectionPipeData_a(iCurrentSecInd, 24) < iNumberCyl Then GoTo 14188
                        If sSectionPipeData_a(iCurrentSecInd, 24) = iNumberCyl Then
                            If sSectionPipeData_a(iCurrentSecInd - 1, 24) > 0 And sSectionPipeData_a(iCurrentSecInd - 1, 24) < iNumberCyl - 1 Then
                                PSTOPX = PSTOPX / sSectionPipeData_a(iCurrentSecInd - 1, 24)
                                AGENTINPIPE = AGENTINPIPE + PSTOPX * iNumberCyl
                                PSTOPZ = PSTOPZ / sSectionPipeData_a(iCurrentSecInd - 1, 24)
                                PSTOPZ = PSTOPZ * iNumberCyl
                                VolumeTemp = VolumeTemp + PSTOPZ
                            End If
                        End If
14188:
                    Next iCurrentSecInd
                End If
                VolumeTemp = VolumeTemp + sDeadVolume
                p8 = AGENTINPIPE / (iNumberCyl * sWeightInCyl)
                ' The end time is scaled by −0.156·ln(p8) + 1.1486, capped at 1.3. For example, p8
                ' = 0.5 gives 1.257. Math.Log(0) is negative infinity, so an empty pipe also ends
                ' up at the cap.
                TPS = -0.156 * Math.Log(p8) + 1.1486
                If TPS > 1.3 Then TPS = 1.3
                sEndofLiquidTime = sEndofLiquidTime * TPS
                ' Extended mode adds a low-flow time. Elevdropsum ends as half the mean nozzle end
                ' pressure, and Ysum as the combined diameter over all rows, in inches.
                ' LOWFLOWTIME stays 0 in traditional mode, which matters again at 1816.
                If bExtendedPipe = True Then
                    'Compensate for initial low flow rates
                    Ysum = 0
                    Elevdropsum = 0
                    For iCurrentSecInd = 1 To iTotNumberOfSections
                        If sSectionPipeData_a(iCurrentSecInd, 2) > 300 Then
                            Elevdropsum = Elevdropsum + sSectionPipeData_a(iCurrentSecInd, 14)
                        End If
                        If bNozzlePort16(iCurrentSecInd) = True Then
                            Ysum = Ysum + 16 * sSectionPipeData_a(iCurrentSecInd, 29) ^ 2
                        Else
                            Ysum = Ysum + 7 * sSectionPipeData_a(iCurrentSecInd, 29) ^ 2
                        End If
                    Next iCurrentSecInd
                    Ysum = Ysum ^ 0.5 / 25.4
                    Elevdropsum = 0.5 * Elevdropsum / nozzleno
                    multiplier = Elevdropsum * 0.07528 / 14.5
                    Gf = 0.315 * Ysum ^ 2 * (Elevdropsum * multiplier) ^ 0.5
                    LOWFLOWTIME = multiplier * VolumeTemp / Gf
                    sEndofLiquidTime = LOWFLOWTIME + sEndofLiquidTime
                End If
                If bExtendedPipe = True Then
                    Select Case sFillDensity
                        Case Is >= 1.2!
                            sEndofLiquidTime = sEndofLiquidTime * 1.1
                    End Select
                End If
                ' A spread of more than 0.7 s between the earliest and latest nozzle arrival is
                ' fatal.
                If TY - TZ > 0.7 Then
                    TPS = TY - TZ
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then
                        errorArray(errorcounter) = "WARNING: Difference in liquid arrival time is " & VB6.Format(Str(TPS), "0.00") & " sec. The limit time is 0.7 seconds."
                    End If
                    bFAT = True
                End If
                ' Rows from 2 until the first tee row form the main line, skipping partial
                ' manifold rows with more than one cylinder. iMainEnd keeps the last such row and
                ' bounds the path walks below; it stays 0 if row 2 already has a tee.
                TXX = iNumberCyl * sWeightInCyl * sFF / TER
                For iCurrentSecInd = 2 To iTotNumberOfSections
                    If sSectionPipeData_a(iCurrentSecInd, 24) > 1 And sSectionPipeData_a(iCurrentSecInd, 24) < iNumberCyl Then GoTo 8008
                    If sSectionPipeData_a(iCurrentSecInd, 16) >= 1 Then Exit For
                    TXX = TXX + sSectionPipeData_a(iCurrentSecInd, 33)
                    iMainEnd = iCurrentSecInd
8008:
                Next iCurrentSecInd

                ' Each nozzle's column 33 becomes the drain time of its whole path, adding every
                ' upstream row's column 33 down to iMainEnd. TXP is then the longest of these path
                ' times.
                For iCurrentSecInd = iTotNumberOfSections To 2 Step -1
                    If sSectionPipeData_a(iCurrentSecInd, 2) > 300 Then
                        L = iCurrentSecInd
                        Do
80082:
                            For iFeed = L To iMainEnd Step -1
                                If sSectionPipeData_a(L, 1) = sSectionPipeData_a(iFeed, 2) Then
                                    sSectionPipeData_a(iCurrentSecInd, 33) = sSectionPipeData_a(iCurrentSecInd, 33) + sSectionPipeData_a(iFeed, 33)
                                    L = iFeed
                                End If
                                If L = iMainEnd Then GoTo 80081
                            Next iFeed
                        Loop
                    End If
80081:
                Next iCurrentSecInd
                TXP = 0
                For iCurrentSecInd = iTotNumberOfSections To 2 Step -1
                    If sSectionPipeData_a(iCurrentSecInd, 2) > 300 Then
                        If sSectionPipeData_a(iCurrentSecInd, 33) > TXP Then TXP = sSectionPipeData_a(iCurrentSecInd, 33)
                    End If
                Next iCurrentSecInd

                sTotalWeightDischarged = TX
8009:
                ' When the quantity discharged up to the last arrival exceeds 95% of the stored
                ' agent, the result is fatal, and a two-line message follows.
                If TX > iNumberCyl * sWeightInCyl * sFF Then bFAT = True

                If TX > iNumberCyl * sWeightInCyl * sFF Then
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then
                        errorArray(errorcounter) = "CYLINDERS RUN OUT OF LIQUID NOVEC 1230 SUPPLY BEFORE"
                    End If
                End If
                If TX > iNumberCyl * sWeightInCyl * sFF Then
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then
                        errorArray(errorcounter) = "            ALL NOZZLES BEGIN DISCHARGING LIQUID"
                    End If
                End If
                TTO = iNumberCyl * sWeightInCyl - TX
                For iCurrentSecInd = iTotNumberOfSections To 1 Step -1
                    If sSectionPipeData_a(iCurrentSecInd, 2) >= 301 Then
                        DIV = sSectionPipeData_a(iCurrentSecInd, 13) * TTO / TER
                        ' Each nozzle gets the agent draining from the pipe: half its flow over
                        ' the gap to the longest path plus full flow over its own path. The rest
                        ' of the stored agent, TTO, is then split in proportion to flow over TER;
                        ' for example, TTO 100, flow 4 and TER 10 give 40.
                        DIV = (TXP - sSectionPipeData_a(iCurrentSecInd, 33)) * sSectionPipeData_a(iCurrentSecInd, 13) * 0.5 + sSectionPipeData_a(iCurrentSecInd, 33) * sSectionPipeData_a(iCurrentSecInd, 13)
                        sSectionPipeData_a(iCurrentSecInd, 18) = sSectionPipeData_a(iCurrentSecInd, 18) + DIV
                        sTotalWeightDischarged = sTotalWeightDischarged + DIV
                    End If
                Next iCurrentSecInd
                TTO = iNumberCyl * sWeightInCyl - sTotalWeightDischarged
                For iCurrentSecInd = iTotNumberOfSections To 1 Step -1
                    If sSectionPipeData_a(iCurrentSecInd, 2) >= 301 Then
                        DIV = sSectionPipeData_a(iCurrentSecInd, 13) * TTO / TER
                        sSectionPipeData_a(iCurrentSecInd, 18) = sSectionPipeData_a(iCurrentSecInd, 18) + DIV
                        sTotalWeightDischarged = sTotalWeightDischarged + DIV
                    End If
                Next iCurrentSecInd

' Autobalance runs only for design runs with more than one nozzle and system type "TQ". WEIGHTFLOW
' is stored agent over total required, and under 0.9999 the storage cannot meet the requests. That
' case jumps past the pipe volume lines to DeadVolumeCheck.
BalanceCheck:
                SV = True
                If Not bFixCode And bAutoBal And Not MBYPASS And nozzleno > 1 Then
                    If strSystemType = "TQ" Then
                        TOREQ = 0
                        For iCurrentSecInd = 1 To iTotNumberOfSections
                            If sSectionPipeData_a(iCurrentSecInd, 2) >= 301 Then
                                TOREQ = TOREQ + sSectionPipeData_a(iCurrentSecInd, 10)
                            End If
                        Next iCurrentSecInd
                        WEIGHTFLOW = sWeightInCyl * iNumberCyl / TOREQ
                        If WEIGHTFLOW < 0.9999 Then
                            errorcounter = errorcounter + 1
                            If errorcounter < 500 Then errorArray(errorcounter) = "Insufficient agent in storage to produce requested amount discharged per nozzle."
                            bFAT = True
                            bResultsExist = True
                            GoTo DeadVolumeCheck
                        End If
                        For iCurrentSecInd = 1 To iTotNumberOfSections
                            If sSectionPipeData_a(iCurrentSecInd, 2) >= 301 Then
                                ' A nozzle fails balance only when it delivers less than its
                                ' required quantity and is off by more than sConverge from its
                                ' scaled target. Nozzles that deliver too much never set SV False.
                                ERRORPERCENT = (sSectionPipeData_a(iCurrentSecInd, 18) - WEIGHTFLOW * sSectionPipeData_a(iCurrentSecInd, 10)) / (WEIGHTFLOW * sSectionPipeData_a(iCurrentSecInd, 10))
                                If Math.Abs(ERRORPERCENT) > sConverge And sSectionPipeData_a(iCurrentSecInd, 18) < sSectionPipeData_a(iCurrentSecInd, 10) Then SV = False
                            End If
                        Next iCurrentSecInd

                        ' Up to 5 balance rounds scale each nozzle flow by √(required/delivered).
                        ' For example, 50 wanted and 40 delivered give ×1.118. All computed
                        ' columns are cleared, and Continue Do restarts the flow loop at 544.
                        If SV = False Then
                            BALCOUNT = BALCOUNT + 1
                            If BALCOUNT > 5 Then GoTo TimeCheck
                            For iCurrentSecInd = 1 To iTotNumberOfSections
                                If sSectionPipeData_a(iCurrentSecInd, 2) >= 301 Then
                                    FLOWFACTOR = (sSectionPipeData_a(iCurrentSecInd, 10) / sSectionPipeData_a(iCurrentSecInd, 18)) ^ 0.5
                                    sSectionPipeData_a(iCurrentSecInd, 13) = FLOWFACTOR * sSectionPipeData_a(iCurrentSecInd, 13)
                                End If
                                If sSectionPipeData_a(iCurrentSecInd, 2) < 301 Then sSectionPipeData_a(iCurrentSecInd, 13) = 0
                                sSectionPipeData_a(iCurrentSecInd, 18) = 0
                                sSectionPipeData_a(iCurrentSecInd, 17) = 0
                                sSectionPipeData_a(iCurrentSecInd, 14) = 0
                                sSectionPipeData_a(iCurrentSecInd, 25) = 0
                                sSectionPipeData_a(iCurrentSecInd, 26) = 0
                                sSectionPipeData_a(iCurrentSecInd, 27) = 0
                                sSectionPipeData_a(iCurrentSecInd, 28) = 0
                                sSectionPipeData_a(iCurrentSecInd, 29) = 0
                                sSectionPipeData_a(iCurrentSecInd, 31) = 1
                            Next iCurrentSecInd
                            TER = 0
                            IPPMAX = 1
                            sTotalWeightDischarged = 0
                            sEndofLiquidTime = 0
                            TX = 0
                            bFAT = False
                            bResultsExist = False
                            sTotalWeightDischarged = 0
                            TY = 0
                            ITERCOUNT = 0
                            Continue Do
                        End If
                    End If
                End If
                ' Short end times lose 0.3 s and are then raised 10% above 8 s; longer ones are
                ' raised 5%. For example, 9.0 becomes 9.57 and 11.0 becomes 11.55.
                If sEndofLiquidTime < 10.5 Then
                    sEndofLiquidTime = sEndofLiquidTime - 0.3
                    If sEndofLiquidTime > 8 Then sEndofLiquidTime = sEndofLiquidTime * 1.1
                Else
                    If sEndofLiquidTime > 8 Then sEndofLiquidTime = sEndofLiquidTime * 1.05
                End If
                TPS = sEndofLiquidTime - TY
TimeCheck:
                ' In design runs, a discharge of 10 s or more after the last arrival shortens
                ' TIMEDIS by a tenth of the overshoot. For example, TIMEDIS 10 with end 11.5
                ' becomes 9.85. Nozzle flows are then reset to required/TIMEDIS and the loop runs
                ' again.
                If TPS >= 10 And OVERWRITEFLAG = False Then
                    TIMEDIS = TIMEDIS - 0.1 * (sEndofLiquidTime - TIMEDIS)
                    For iCurrentSecInd = 1 To iTotNumberOfSections
                        If sSectionPipeData_a(iCurrentSecInd, 2) >= 301 Then sSectionPipeData_a(iCurrentSecInd, 13) = sSectionPipeData_a(iCurrentSecInd, 10) / TIMEDIS
                        If sSectionPipeData_a(iCurrentSecInd, 2) < 301 Then sSectionPipeData_a(iCurrentSecInd, 13) = 0
                        sSectionPipeData_a(iCurrentSecInd, 18) = 0
                        sSectionPipeData_a(iCurrentSecInd, 17) = 0
                        sSectionPipeData_a(iCurrentSecInd, 14) = 0
                        sSectionPipeData_a(iCurrentSecInd, 25) = 0
                        sSectionPipeData_a(iCurrentSecInd, 26) = 0
                        sSectionPipeData_a(iCurrentSecInd, 27) = 0
                        sSectionPipeData_a(iCurrentSecInd, 28) = 0
                        sSectionPipeData_a(iCurrentSecInd, 29) = 0
                        sSectionPipeData_a(iCurrentSecInd, 31) = 1
                    Next iCurrentSecInd
                    TER = 0
                    IPPMAX = 1
                    sTotalWeightDischarged = 0
                    sEndofLiquidTime = 0
                    TX = 0
                    bFAT = False
                    bResultsExist = False
                    MBYPASS = False
                    sTotalWeightDischarged = 0
                    TY = 0
                    ITERCOUNT = 0
                Else
                    ' Each nozzle overwrites M, so only the last nozzle's area ratio decides
                    ' whether to go on. At 0.75 or above, each nozzle in turn adjusts TIMEDIS
                    ' (×0.99 when the ratio is ≥ 0.75, ×1.01 when ≤ 0.2) before its flow is reset,
                    ' and the flow loop runs again. Otherwise the loop ends.
                    M = False
                    If bFixCode = False And MBYPASS = False Then
                        For iCurrentSecInd = 1 To iTotNumberOfSections
                            If sSectionPipeData_a(iCurrentSecInd, 2) >= 301 Then
                                FindPS1(iCurrentSecInd, ORI)
                                SSS = (sSectionPipeData_a(iCurrentSecInd, 30) / 25.4) ^ 2 / sPipeParameter_a(ORI, 1) ^ 2
                                Select Case SSS
                                    Case Is >= 0.75
                                        M = True
                                    Case Is <= 0.2!
                                        M = False
                                    Case Else
                                        M = False
                                End Select
                            End If
                        Next iCurrentSecInd
                    End If
                    If Not (M And Not bFixCode) Then Exit Do
                    For iCurrentSecInd = 1 To iTotNumberOfSections
                        If sSectionPipeData_a(iCurrentSecInd, 2) >= 301 Then
                            FindPS1(iCurrentSecInd, ORI)
                            SSS = (sSectionPipeData_a(iCurrentSecInd, 30) / 25.4) ^ 2 / sPipeParameter_a(ORI, 1) ^ 2
                            Select Case SSS
                                Case Is >= 0.75
                                    TIMEDIS = TIMEDIS * 0.99
                                Case Is <= 0.2!
                                    TIMEDIS = TIMEDIS * 1.01
                            End Select
                            sSectionPipeData_a(iCurrentSecInd, 13) = sSectionPipeData_a(iCurrentSecInd, 10) / TIMEDIS
                        End If
                        If sSectionPipeData_a(iCurrentSecInd, 2) < 301 Then sSectionPipeData_a(iCurrentSecInd, 13) = 0
                        sSectionPipeData_a(iCurrentSecInd, 18) = 0
                        sSectionPipeData_a(iCurrentSecInd, 17) = 0
                        sSectionPipeData_a(iCurrentSecInd, 14) = 0
                        sSectionPipeData_a(iCurrentSecInd, 25) = 0
                        sSectionPipeData_a(iCurrentSecInd, 26) = 0
                        sSectionPipeData_a(iCurrentSecInd, 27) = 0
                        sSectionPipeData_a(iCurrentSecInd, 28) = 0
                        sSectionPipeData_a(iCurrentSecInd, 29) = 0
                        sSectionPipeData_a(iCurrentSecInd, 31) = 1
                    Next iCurrentSecInd
                    TER = 0
                    IPPMAX = 1
                    sTotalWeightDischarged = 0
                    sEndofLiquidTime = 0
                    TX = 0
                    bFAT = False
                    bResultsExist = False
                    MBYPASS = False
                    sTotalWeightDischarged = 0
                    TY = 0
                    ITERCOUNT = 0
                End If
            Loop

            ' Fixed-code runs, and the second pass (MBYPASS), end here. A finished design run
            ' instead marks every size as given, rebuilds column 30 from the rounded ports, clears
            ' computed columns, and runs again with bFixCode on. TIMEDIS and CONVERGE carry over
            ' into that pass.
            If OVERWRITEFLAG Or MBYPASS Then Exit Do
            For iCurrentSecInd = 1 To iTotNumberOfSections
                If sSectionPipeData_a(iCurrentSecInd, 5) < 100 Then sSectionPipeData_a(iCurrentSecInd, 5) = sSectionPipeData_a(iCurrentSecInd, 5) + 100
                If sSectionPipeData_a(iCurrentSecInd, 2) > 300 Then
                    Select Case bNozzlePort16(iCurrentSecInd)
                        Case False
                            sSectionPipeData_a(iCurrentSecInd, 30) = (7 * sSectionPipeData_a(iCurrentSecInd, 29) ^ 2) ^ 0.5
                        Case True
                            sSectionPipeData_a(iCurrentSecInd, 30) = (16 * sSectionPipeData_a(iCurrentSecInd, 29) ^ 2) ^ 0.5
                    End Select
                    If bNozzlePortOne = True Then sSectionPipeData_a(iCurrentSecInd, 30) = sSectionPipeData_a(iCurrentSecInd, 29)
                End If
                sSectionPipeData_a(iCurrentSecInd, 13) = 0
                sSectionPipeData_a(iCurrentSecInd, 14) = 0
                sSectionPipeData_a(iCurrentSecInd, 15) = 0
                sSectionPipeData_a(iCurrentSecInd, 17) = 0
                sSectionPipeData_a(iCurrentSecInd, 18) = 0
                sSectionPipeData_a(iCurrentSecInd, 25) = 0
                sSectionPipeData_a(iCurrentSecInd, 26) = 0
                sSectionPipeData_a(iCurrentSecInd, 28) = 0
                sSectionPipeData_a(iCurrentSecInd, 31) = 1
                sSectionPipeData_a(iCurrentSecInd, 32) = 0
                sSectionPipeData_a(iCurrentSecInd, 33) = 0
            Next iCurrentSecInd
            SV = False
            GOC = 0.6
            MBYPASS = True
            ELEVCODE = 0
            CCC = 0.1
            bFixCode = True
        Loop

        ' The pipe volume here is VolumeTemp from 1415 and includes the dead volume. It is shown
        ' in cubic feet and in litres.
        errorcounter = errorcounter + 1
        If errorcounter < 500 Then errorArray(errorcounter) = "Pipe Volume is " & Str(VolumeTemp) & " cubic feet  " & Str(VolumeTemp / 0.03531467) & " L"
        errorcounter = errorcounter + 1
        If errorcounter < 500 Then
            If bUnitsEng = False Then
                errorArray(errorcounter) = "Dead Volume is " & VB6.Format(Str(sDeadVolume / 0.03531467), "0.0") & " Liters"
            Else
                errorArray(errorcounter) = "Dead Volume is " & Str(sDeadVolume) & " cubic feet"
            End If
        End If

' The dead volume, converted back to litres, is compared with the total cylinder volume. For
' example, 30 L against 2×100 L is 15%, which is over the 12% limit and fatal.
DeadVolumeCheck:
        If sDeadVolume > 0 Then
            TPS = sDeadVolume / 0.03531467 / (sCylinderVolume * iNumberCyl)
            Select Case TPS
                Case Is > 0.12!
                    bFAT = True
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then errorArray(errorcounter) = "WARNING: Dead Volume is " & VB6.Format(Str(TPS * 100), "0.0") & "% of the total cylinder volume.  This is above the 12% maximum."
            End Select
        End If
        errorcounter = errorcounter + 1
        ' p8 holds the agent-in-pipe fraction from 1416. On paths that jump here early it may
        ' still hold the reference pressure from 1029 or 1036.
        If errorcounter < 500 Then errorArray(errorcounter) = "Pipe System contains " & VB6.Format(Str(p8), "0.0%") & " agent in pipe."
        TPS = p8 * 100

        ' Limits on agent in pipe: extended at least 75%, traditional at most 80%, either at most
        ' 400%.
        Select Case TPS
            Case Is < 75
                If bExtendedPipe = True Then
                    errorcounter = errorcounter + 1
                    If errorcounter < 499 Then
                        errorArray(errorcounter) = "WARNING: Extended Pipe System contains " & VB6.Format(Str(p8), "0.0%") & " agent in pipe.  Lower limit is 75%."
                        errorcounter = errorcounter + 1
                        errorArray(errorcounter) = "  Attempt to recalculate system specifying traditional method."
                    End If
                    bFAT = True
                End If
            Case Is > 400
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then errorArray(errorcounter) = "WARNING: Pipe contains " & VB6.Format(Str(p8), "0.0%") & " agent in pipe.  Limit is 400%."
                bFAT = True
            Case Is > 80
                If bExtendedPipe = False Then
                    errorcounter = errorcounter + 1
                    If errorcounter < 499 Then
                        errorArray(errorcounter) = "WARNING: Traditional Pipe System contains " & VB6.Format(Str(p8), "0.0%") & " agent in pipe.  Upper limit is 80%."
                    End If
                    If bExtendedPipe = False Then
                        Call UnBalancedCheck(nozzleno, errorcounter)
                        errorcounter = errorcounter + 1
                        If bBalancedTees = False Then
                            errorArray(errorcounter) = "  Balance pipe network and Attempt to recalculate system specifying extended pipe method."
                        Else
                            errorArray(errorcounter) = "  Attempt to recalculate system specifying extended pipe method."
                        End If
                    End If
                    bFAT = True
                End If
        End Select

        ' Above 80% agent in pipe, an unbalanced tee network is fatal whichever method was used.
        Select Case p8
            Case Is > 0.8!
                Call UnBalancedCheck(nozzleno, errorcounter)
                If bBalancedTees = False Then
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then
                        errorArray(errorcounter) = "WARNING Unbalanced system is not permitted when percent agent is pipe is greater than 80%."
                    End If
                    bFAT = True
                End If
        End Select
        ' The discharge time after the last arrival is checked against 5 to 10.01 s. When it is
        ' over 10, the time after the first arrival is used instead, which is longer still.
        TPS = sEndofLiquidTime - TY
        Select Case TPS
            Case Is > 10
                TPS = sEndofLiquidTime - TZ
        End Select
        Select Case TPS
            Case Is < 5
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then
                    errorArray(errorcounter) = "WARNING: The shortest liquid discharge time is " & VB6.Format(Str(TPS), "0.00") & " sec. The minimum limit is 5 seconds."
                End If
                bFAT = True
            Case Is > 10.01!
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then
                    errorArray(errorcounter) = "WARNING: The longest liquid discharge time is " & VB6.Format(Str(TPS), "0.00") & " sec. The maximum limit is 10 seconds."
                End If
                bFAT = True
        End Select
        ' The average is the mean over the nozzles of end time minus arrival time, each rounded to
        ' 2 decimals. An arrival spread of 0.7 s or more is fatal, and research runs report it in
        ' either case.
        If nozzleno > 1 Then
            WPPP = 0
            For iCurrentSecInd = 1 To iTotNumberOfSections
                If sSectionPipeData_a(iCurrentSecInd, 2) >= 301 Then WPPP = WPPP + Math.Round(sEndofLiquidTime - sSectionPipeData_a(iCurrentSecInd, 28), 2)
            Next iCurrentSecInd
            WPPP = WPPP / nozzleno
            If errorcounter < 500 Then
                errorcounter = errorcounter + 1
                errorArray(errorcounter) = "Average liquid discharge time for all nozzles is " & VB6.Format(Str(WPPP), "0.00") & " sec. "
            End If
            TPS = TY - TZ
            If TPS >= 0.7 Then
                bFAT = True
                If errorcounter < 500 Then
                    errorcounter = errorcounter + 1
                    errorArray(errorcounter) = "WARNING: Liquid discharge time imbalance is " & VB6.Format(Str(TPS), "0.00") & " sec. The maximum limit is 0.7 seconds."
                End If
            ElseIf bResearchVersion Then
                If errorcounter < 500 Then
                    errorcounter = errorcounter + 1
                    errorArray(errorcounter) = "INFO: Liquid discharge time imbalance is " & VB6.Format(Str(TPS), "0.00") & " sec. The maximum limit is 0.7 seconds."
                End If
            End If
        End If
        ' The latest arrival, including any extended low-flow time, is rounded to 2 decimals
        ' through Format and Val before it is compared with 3.8 s.
        TPS = LOWFLOWTIME + TY
        TPS = Val(VB6.Format(Str(TPS), "0.00"))
        Select Case TPS
            Case Is > 3.8!
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then
                    errorArray(errorcounter) = "WARNING: Longest liquid arrival time is " & VB6.Format(Str(TPS), "0.00") & " sec. The limit is 3.8 sec."
                End If
                bFAT = True
            Case Else
                If bResearchVersion Then
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then
                        errorArray(errorcounter) = "INFO: Longest liquid arrival time is " & VB6.Format(Str(TPS), "0.00") & " sec."
                    End If
                End If
        End Select
        Call TEESPLITCHECK()
        For L = 1 To iTotNumberOfSections
            ' The speed check divides NXR by PERFECTFLOW for each row at its end pressure. NXR
            ' uses the combined port diameter in inches for nozzles and pipe parameter 1 for pipe
            ' rows, and a ratio above 0.75 is fatal.
            PERFECTFLOW = Math.Pow(4636.8 * sSectionPipeData_a(L, 14) * 1.4578 / sDensity_a(sSectionPipeData_a(L, 14)), 0.5)
            If sSectionPipeData_a(L, 2) > 300 Then
                If bNozzlePort16(L) = True Then
                    GOE = Math.Pow(16 * (0.03936996 * sSectionPipeData_a(L, 29)) ^ 2, 0.5)
                Else
                    GOE = Math.Pow(7 * (0.03936996 * sSectionPipeData_a(L, 29)) ^ 2, 0.5)
                End If
                NXR = 183.3 * sSectionPipeData_a(L, 13) / (sDensity_a(sSectionPipeData_a(L, 14)) * GOE ^ 2)
            End If
            If sSectionPipeData_a(L, 2) <= 300 Then
                FindPS1(L, ORI)
                NXR = 183.3 * sSectionPipeData_a(L, 13) / (sDensity_a(sSectionPipeData_a(L, 14)) * sPipeParameter_a(ORI, 1) ^ 2)
            End If
            If NXR / PERFECTFLOW > 0.75 Then
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then
                    errorArray(errorcounter) = "WARNING Flow velocity in Sec " & Str(sSectionPipeData_a(L, 1)) & " - " & Str(sSectionPipeData_a(L, 2)) & " is " & Str(NXR / PERFECTFLOW) & " times velocity of sound. Limit is 75% velocity of sound"
                End If
                bFAT = True
            ElseIf bResearchVersion Then
            End If
        Next L

        For iCurrentSecInd = 1 To iTotNumberOfSections
            If sSectionPipeData_a(iCurrentSecInd, 2) >= 301 Then
                ' Nozzle end pressure is taken to bar as psia × 6.894757/100 − 1. For example, 87
                ' psia gives 4.998, which is under 5 and fatal.
                If 6.894757 * sSectionPipeData_a(iCurrentSecInd, 14) / 100 - 1 < 5 Then
                    bFAT = True
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then errorArray(errorcounter) = "WARNING: Pressure at Nozzle: " & Str(sSectionPipeData_a(iCurrentSecInd, 2)) & _
                        " is " & VB6.Format(Str(6.894757 * sSectionPipeData_a(iCurrentSecInd, 14) / 100 - 1), "0.00") & _
                        " bar is below permitted minumum of 5 bar "
                End If
            End If
        Next iCurrentSecInd

        ' Each nozzle's end pressure over row 1's start pressure is rounded to 2 decimals, with
        ' 14.5 subtracted from both in metric runs. Below 0.4 it is fatal.
        For iCurrentSecInd = 1 To iTotNumberOfSections
            If sSectionPipeData_a(iCurrentSecInd, 2) >= 301 Then
                Select Case bUnitsEng
                    Case False
                        PS1 = (sSectionPipeData_a(iCurrentSecInd, 14) - 14.5) / (sSectionPipeData_a(1, 17) - 14.5)
                    Case True
                        PS1 = sSectionPipeData_a(iCurrentSecInd, 14) / sSectionPipeData_a(1, 17)
                End Select
                PS1 = Val(VB6.Format(Str(PS1), "0.00"))
                Select Case PS1
                    Case Is < 0.4!
                        bFAT = True
                        errorcounter = errorcounter + 1
                        If errorcounter < 500 Then errorArray(errorcounter) = "WARNING: Nozzle Pressure/Reference Pressure Ratio at nozzle " & _
                            Str(sSectionPipeData_a(iCurrentSecInd, 2)) & " is " & VB6.Format(Str(PS1 * 100), "0.0") & "%. "
                        errorcounter = errorcounter + 1
                        If errorcounter < 500 Then
                            errorArray(errorcounter) = " The minimum limit is 40%."
                        End If
                End Select
            End If
        Next iCurrentSecInd
        ' In traditional runs, the start pressure of each tee row must lie between 45% and 93% of
        ' row 1's start pressure. A failure sets bFAT only when its message fits in errorArray.
        If bExtendedPipe = False Then
            For iCurrentSecInd = 1 To iTotNumberOfSections
                If sSectionPipeData_a(iCurrentSecInd, 16) <> 0 And sSectionPipeData_a(iCurrentSecInd, 1) <> sSectionPipeData_a(iCurrentSecInd - 1, 1) Then
                    Select Case bUnitsEng
                        Case False
                            PS1 = (sSectionPipeData_a(iCurrentSecInd, 17) - 14.5) / (sSectionPipeData_a(1, 17) - 14.5)
                        Case True
                            PS1 = sSectionPipeData_a(iCurrentSecInd, 17) / sSectionPipeData_a(1, 17)
                    End Select

                    Select Case PS1
                        Case Is <= 0.45!
                            errorcounter = errorcounter + 1
                            If errorcounter < 500 Then
                                errorArray(errorcounter) = "WARNING: Tee Pressure/Reference Pressure Ratio at section " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) _
                                & " is " & VB6.Format(Str(PS1 * 100), "0.0") & "%. The minimum limit is 45%."
                                bFAT = True
                            End If
                        Case Is >= 0.93!
                            errorcounter = errorcounter + 1
                            If errorcounter < 500 Then
                                errorArray(errorcounter) = "WARNING: Tee Pressure/Reference Pressure Ratio at section " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & _
                                " is " & VB6.Format(Str(PS1 * 100), "0.0") & "%. The maximum limit is 93%."
                                bFAT = True
                            End If
                        Case Else
                    End Select
                End If
            Next iCurrentSecInd
        End If
        ' TY is reused here with a start of 1000 to find the lowest nozzle pressure. The spread
        ' between highest and lowest, over 14.5, must not exceed 32.
        TPS = 0
        TY = 1000
        For iCurrentSecInd = 1 To iTotNumberOfSections
            If sSectionPipeData_a(iCurrentSecInd, 2) >= 301 Then
                If sSectionPipeData_a(iCurrentSecInd, 14) > TPS Then TPS = sSectionPipeData_a(iCurrentSecInd, 14)
                If sSectionPipeData_a(iCurrentSecInd, 14) < TY Then TY = sSectionPipeData_a(iCurrentSecInd, 14)
            End If
        Next iCurrentSecInd

        TPS = TPS - TY
        TPS = TPS / 14.5
        TPS = Val(VB6.Format(Str(TPS), "0.00"))
        Select Case TPS
            Case Is > 32
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then
                    errorArray(errorcounter) = "WARNING: Pressure differential at nozzles is " & VB6.Format(Str(TPS), "0.00") & " bar is above permitted maximum of 32 bar "
                End If
                bFAT = True
        End Select

        ' XXX is the combined orifice area over the feed pipe area, using inches for both. It must
        ' lie from 0.101 to 0.785, and research runs list every value.
        For iCurrentSecInd = 1 To iTotNumberOfSections
            If sSectionPipeData_a(iCurrentSecInd, 2) >= 301 Then
                FindPS1(iCurrentSecInd, ORI)
                XXX = (sSectionPipeData_a(iCurrentSecInd, 30) / 25.4) ^ 2 / sPipeParameter_a(ORI, 1) ^ 2
                If bResearchVersion Then
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then
                        errorArray(errorcounter) = "Ratio of orifice area to feed pipe area is " & VB6.Format(Str(XXX), "0.000") & "  for nozzle " & Str(sSectionPipeData_a(iCurrentSecInd, 2))
                    End If
                End If
                Select Case XXX
                    Case Is < 0.101!
                        bFAT = True
                        errorcounter = errorcounter + 1
                        If errorcounter < 500 Then
                            errorArray(errorcounter) = "WARNING Ratio of orifice area to feed pipe area is " & VB6.Format(Str(XXX), "0.000") & "  for nozzle " & Str(sSectionPipeData_a(iCurrentSecInd, 2)) & " Limit is 0.101 minimum"
                        End If
                    Case Is > 0.785!
                        bFAT = True
                        errorcounter = errorcounter + 1
                        If errorcounter < 500 Then
                            errorArray(errorcounter) = "WARNING Ratio of orifice area to feed pipe area is " & VB6.Format(Str(XXX), "0.000") & "  for nozzle " & Str(sSectionPipeData_a(iCurrentSecInd, 2)) & "  Limit is 0.785 maximum"
                        End If
                End Select
            End If
        Next iCurrentSecInd

        ' The flow limits apply to pipe rows other than manifolds and size code 1. Short rows,
        ' under 4 ft with an equivalent length over 0.05, are also skipped. Column 34 keeps flow
        ' over the minimum V; for example, V = 2 allows up to 13.4, so 14 is fatal.
        For iCurrentSecInd = 1 To iTotNumberOfSections
            If sSectionPipeData_a(iCurrentSecInd, 24) >= 1 Then Continue For
            If sSectionPipeData_a(iCurrentSecInd, 5) = 101 Then Continue For
            If sSectionPipeData_a(iCurrentSecInd, 5) = 1 Then Continue For
            If sSectionPipeData_a(iCurrentSecInd, 11) > 0.05 And sSectionPipeData_a(iCurrentSecInd, 3) < 4 Then Continue For
            If sSectionPipeData_a(iCurrentSecInd, 5) < 100 Then GoTo 16025
            TXTX8 = (sSectionPipeData_a(iCurrentSecInd, 22) - 1) * iIncrementPipeSizes + (sSectionPipeData_a(iCurrentSecInd, 5) - 100)
            GoTo 16026
16025:
            TXTX8 = sSectionPipeData_a(iCurrentSecInd, 5) + iIncrementPipeSizes * (sSectionPipeData_a(iCurrentSecInd, 22) - 1)
16026:
            If bExtendedPipe = True Then
                V = 4.2065 * sPipeParameter_a(TXTX8, 1) ^ 2 - 0.6064 * sPipeParameter_a(TXTX8, 1) + 0.294
            Else
                V = 4.2065 * sPipeParameter_a(TXTX8, 1) ^ 2 - 0.6064 * sPipeParameter_a(TXTX8, 1) + 0.294
            End If
            sSectionPipeData_a(iCurrentSecInd, 34) = sSectionPipeData_a(iCurrentSecInd, 13) / V
            If bResearchVersion Then
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then
                    errorArray(errorcounter) = "Flow in Section " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " - " & Str(sSectionPipeData_a(iCurrentSecInd, 2)) & " is " & VB6.Format(Str(sSectionPipeData_a(iCurrentSecInd, 34)), "###.000") & " times the minimum."
                End If
            End If
            Select Case sSectionPipeData_a(iCurrentSecInd, 13)
                Case Is < V
                    If bUnitsEng = False Then
                        V = 0.4535924 * V
                    End If
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then
                        errorArray(errorcounter) = "WARNING: Flow in Section " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " - " & Str(sSectionPipeData_a(iCurrentSecInd, 2)) & " is below permitted minumum " & VB6.Format(Str(V), "###.00") & " " & strQuantityUnit & "/sec"
                    End If
                    bFAT = True
                Case Is > CSng(6.7 * V)
                    If bUnitsEng = False Then V = 0.4535924 * V
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then
                        errorArray(errorcounter) = "WARNING: Flow in Section " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " - " & Str(sSectionPipeData_a(iCurrentSecInd, 2)) & " is above permitted maximum " & VB6.Format(Str(V * 6.7), "###.00") & " " & strQuantityUnit & "/sec"
                    End If
                    bFAT = True
            End Select
        Next iCurrentSecInd
        ' In extended runs, the interface row found at 778 must come before the first non-manifold
        ' tee row. Otherwise the pressure results are flagged invalid.
        If bExtendedPipe = True Then
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = RECOMMEND
            End If
            For iCurrentSecInd = 1 To iTotNumberOfSections
                If sSectionPipeData_a(iCurrentSecInd, 24) = 0 Then
                    If sSectionPipeData_a(iCurrentSecInd, 16) >= 1 Then
                        I1 = iCurrentSecInd
                        GoTo FirstTeeFound
                    End If
                End If
            Next iCurrentSecInd
            GoTo AfterTeeCheck
FirstTeeFound:
            If ELEVCODE >= I1 Then
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then
                    errorArray(errorcounter) = "WARNING: Invalid Pressure Predictions!!! Liquid NOVEC Nitrogen interface must occur prior to first tee split."
                    bFAT = True
                End If
            End If
        End If
AfterTeeCheck:
        If OVERWRITEFLAG = True Then
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = "Nozzle codes are fixed.  Convergance of the iteration of nozzle flow rate and pressure is " & VB6.Format(Str(CONVERGE), "##.#%")
            End If
        End If
        If bExtendedPipe = True Then
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = "Pressure based on extended pipeline method."
            End If
            ' Research runs report Omega and Gamma. A Gamma under 1 with more than 100% agent in
            ' pipe ends with results marked as existing, but it skips the closing method and date
            ' lines.
            If bResearchVersion = True Then
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then
                    errorArray(errorcounter) = "Omega is " & VB6.Format(Str(GASTEM), "0.00")
                End If
                If CONV < 1 And p8 > 1 Then
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then
                        errorArray(errorcounter) = "CAUTION" & VB6.Format(Str(CONV), "0.00") & " is Gamma value. Unpredicatable intermittent slug flow is likely."
                    End If
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then
                        errorArray(errorcounter) = VB6.Format(Str(CONV), "0.00") & " is Gamma value.  Gamma must be between 1.0 and 1.4 for valid calculation."
                    End If
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then
                        errorArray(errorcounter) = "Calculation performed on " & Today & " " & TimeOfDay
                    End If
                    bResultsExist = True
                    FileClose()
                    Call ListErrors()
                    GoTo FinishCalc
                End If
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then
                    errorArray(errorcounter) = VB6.Format(Str(CONV), "0.00") & " is Gamma value."
                End If
            End If
        Else
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = "Pressure based on traditional reference pressure vs percent agent in pipe."
            End If
        End If

        errorcounter = errorcounter + 1
        If errorcounter < 500 Then
            errorArray(errorcounter) = "Calculation performed on " & Today & " " & TimeOfDay
        End If
        ' Reaching this line means the full result path ran, so bResultsExist is set whether or
        ' not warnings set bFAT.
        bResultsExist = True
        FileClose()
FinishCalc:
        If bFAT = True Then
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = "ERRORS in Calculation results performed on " & Today & " " & TimeOfDay
            End If
        End If
        ' Slot 0 of errorArray carries the summary line only when results exist.
        If bResultsExist = True Then
            If bFAT = True Then
                errorArray(0) = "Errors in calculation results"
            Else
                errorArray(0) = "Hydraulic calculation was successful."
            End If
        End If
        ' Metric runs get their inputs and results back in metric. Pressures in columns 14 and 17
        ' become psia × 6.894757/100 − 1, flows and quantities become kg, and lengths become
        ' metres. iPminimum is only scaled by 6.894757, so 120 becomes 827.4.
        If bUnitsEng = False Then
            sDeadVolume = sDeadVolume / 0.03531467
            sWeightInCyl = sWeightInCyl * 0.4535924
            sTotalWeightDischarged = sTotalWeightDischarged * 0.4535924
            For iCurrentSecInd = 1 To iTotNumberOfSections
                sSectionPipeData_a(iCurrentSecInd, 3) = sSectionPipeData_a(iCurrentSecInd, 3) * 0.3048
                sSectionPipeData_a(iCurrentSecInd, 11) = sSectionPipeData_a(iCurrentSecInd, 11) * 0.3048
                sSectionPipeData_a(iCurrentSecInd, 4) = sSectionPipeData_a(iCurrentSecInd, 4) * 0.3048
                sSectionPipeData_a(iCurrentSecInd, 18) = 0.4535924 * sSectionPipeData_a(iCurrentSecInd, 18)
                sSectionPipeData_a(iCurrentSecInd, 13) = 0.4535924 * sSectionPipeData_a(iCurrentSecInd, 13)
                sSectionPipeData_a(iCurrentSecInd, 14) = 6.894757 * sSectionPipeData_a(iCurrentSecInd, 14) / 100 - 1
                sSectionPipeData_a(iCurrentSecInd, 17) = 6.894757 * sSectionPipeData_a(iCurrentSecInd, 17) / 100 - 1
                If OVERWRITEFLAG = False And sSectionPipeData_a(iCurrentSecInd, 2) > 300 And sSectionPipeData_a(iCurrentSecInd, 24) = 0 Then
                    sSectionPipeData_a(iCurrentSecInd, 10) = sSectionPipeData_a(iCurrentSecInd, 10) * 0.4535924
                End If
            Next iCurrentSecInd
            TPipe = (TPipe - 32) / 1.8
            iPminimum = iPminimum * 6.894757
        End If

        ' WriteResults runs after every path that reaches FinishCalc, including fatal input
        ' errors. It is not reached from EndCalc or from the automatic Exit Sub returns.
        Call WriteResults()
        Exit Sub
ErrorHandler:
        ' Erl() gives the last numeric label passed before the error, so labels 4126, 2390, 2154
        ' and 7000 pick the message. Error 6 is overflow in Visual Basic; these cases end at
        ' EndCalc, which lists errors without converting units back or writing results.
        If Err.Number = 6 And Erl() = 4126 Then
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = "ERROR: Fixed pipe system calculation fails on first iteration"
            End If
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = "This geneally occurs if pipe system is too long, pipe sizes too small or orifice sizes too large."
            End If
            bFAT = True
        ElseIf Erl() = 2390 Then
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = ErrorToString() & "16 FLOW PROGRAM DATA FILES NOT FOUND  - Reinstall program."
            End If
            bFAT = True
        ElseIf Erl() = 2154 Then
            errorcounter = errorcounter + 1
            If errorcounter < 500 Then
                errorArray(errorcounter) = ErrorToString() & "15 FLOW PROGRAM DATA FILE Pipe.flo NOT FOUND  -- FATAL ERROR"
            End If
            bFAT = True
        ElseIf Err.Number = 6 And Erl() = 7000 Then
            If bAutoBal = False Then
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then
                    errorArray(errorcounter) = "Flow calculation resulted in very low flow rates or very short discharge times beyond the capability of the computer.  Please check flow rate and quantity of NOVEC 1230 for each nozzle."
                End If
            End If
            If bAutoBal = True Then
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then
                    errorArray(errorcounter) = "Flow calculation resulted in very low flow rates or very short discharge times beyond the capability of the computer.  If AutoBalance feature is ON, turn AutoBalance OFF and attempt to calculate."
                End If
            End If
            bFAT = True
        Else
            errorcounter = errorcounter + 1
            bFAT = True
            If errorcounter < 500 Then
                errorArray(errorcounter) = ErrorToString() & " " & Str(Err.Number)
                bFAT = True
            End If
            If Err.Number = 6 Then
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then
                    errorArray(errorcounter) = " ERROR: " & ErrorToString() & "  Error Number " & Str(Err.Number) _
                        & " Contact Manufacturer to assist in troubleshooting"
                End If
                bFAT = True
            Else
                ' Errors 9 (subscript out of range) and 11 (division by zero) are listed, bFixCode
                ' is set back from OVERWRITEFLAG, and FinishCalc still writes results. Any other
                ' error number goes straight to EndCalc.
                If Err.Number = 9 Or Err.Number = 11 Then
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then
                        errorArray(errorcounter) = " ERROR: " & ErrorToString() & "  Error Number " & Str(Err.Number) _
                            & " Contact Manufacturer to assist in troubleshooting"
                    End If
                    bFAT = True
                Else
                    GoTo EndCalc
                End If
                errorcounter = errorcounter + 1
                If errorcounter < 500 Then
                    errorArray(errorcounter) = "Calculation aborted by user."
                End If
                bFAT = True
                If OVERWRITEFLAG = True Then
                    bFixCode = True
                Else
                    bFixCode = False
                End If
                Call ListErrors()
                GoTo FinishCalc
            End If
        End If
' EndCalc is also reached directly from the 500-section limit and the fill density limit. On those
' paths, metric inputs are left in English units.
EndCalc:
        Call ListErrors()

    End Sub

End Module

Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Partial Module Module1
	
	'Write the hydraulic calculation results to file
    Public Sub WriteResults()
        ' Any failing statement logs one line to the results file and resumes at the next
        ' statement, so a bad field never stops the rest of the file being written.
        On Error GoTo erwriteRes
        'Dimension variables
        Dim iSec As Short
        Dim iPipeNo As Short
        Dim iError As Short
        Dim iFilePass As Short
        Dim sEquivLength As Single 'Equivalent length
        Dim sPresDrop As Single 'Section Pressure Drop
        Dim sPressure As Single 'Start or end pressure
        Dim sPipeSize As Single

        'If the temporary file already exists, then delete it
        If FileExist("ResultsOut.tmp") Then
            Kill("ResultsOut.tmp")
        End If

        'Write data to file from input values
        iFilePass = FreeFile()
        FileOpen(iFilePass, "ResultsOut.tmp", OpenMode.Output)
        If bFAT = True Then
            WriteLine(iFilePass, "Errors exist")
        Else
            WriteLine(iFilePass, "Hydraulic calculation successful")
        End If

        For iCurrentSecInd = 1 To iTotNumberOfSections
            ' Cases 0 to 10 write one section's fields; the WriteLine in case 10 ends the record,
            ' so each section becomes one line.
            For iSec = 0 To 11
                Select Case iSec
                    Case 0 To 1
                        Write(iFilePass, Str(sSectionPipeData_a(iCurrentSecInd, iSec + 1)))
                    Case 2 'column 3 is pipe name index
                        sPipeSize = sSectionPipeData_a(iCurrentSecInd, 5)
                        ' A stored index above 100 is offset by 100, e.g. 105 becomes 5.
                        If sSectionPipeData_a(iCurrentSecInd, 5) > 100 Then
                            sPipeSize = sSectionPipeData_a(iCurrentSecInd, 5) - 100
                        End If
                        ' Steps up the name table by whole increments: base 5, iIncrementPipeSizes
                        ' 3 and column 22 = 2 give 5 + 3 * 1 = 8.
                        iPipeNo = sPipeSize + iIncrementPipeSizes * (sSectionPipeData_a(iCurrentSecInd, 22) - 1)
                        Write(iFilePass, strPipeNames_a(iPipeNo))
                    Case 3 'column 4 is section length
                        Write(iFilePass, Str(sSectionPipeData_a(iCurrentSecInd, 3)))
                    Case 4 'column 5 is equivalent length
                        ' Uses the iPipeNo set in case 2 of this same pass, so case 2 must run
                        ' before case 4. The sum matches ieq in UnBalancedCheck, and column 19 is
                        ' filled there.
                        sEquivLength = sSectionPipeData_a(iCurrentSecInd, 3) + sSectionPipeData_a(iCurrentSecInd, 11) + _
                        sPipeParameter_a(iPipeNo, 1) * sSectionPipeData_a(iCurrentSecInd, 19)
                        Write(iFilePass, Str(sEquivLength))
                    Case 5 'column 6 is elevation change
                        Write(iFilePass, Str(sSectionPipeData_a(iCurrentSecInd, 4)))
                    Case 6 'column 7 is cylinders or tee type
                        ' The first section is always labelled as one cylinder, whatever column 24
                        ' holds, and gets no tee type.
                        If iCurrentSecInd = 1 Then
                            Write(iFilePass, "1 cyl")
                        End If
                        If sSectionPipeData_a(iCurrentSecInd, 24) > 0 And iCurrentSecInd <> 1 Then
                            Write(iFilePass, Str(sSectionPipeData_a(iCurrentSecInd, 24)) & " cyl")
                        End If
                        If sSectionPipeData_a(iCurrentSecInd, 24) <= 0 And iCurrentSecInd <> 1 Then 'or nozzle type
                            ' Codes 1 to 3 map to BHT, Side and Thru; UnBalancedCheck flags any
                            ' code above 1.
                            Select Case sSectionPipeData_a(iCurrentSecInd, 16)
                                Case 1.0#
                                    Write(iFilePass, "BHT")
                                Case 2.0#
                                    Write(iFilePass, "Side")
                                Case 3.0#
                                    Write(iFilePass, "Thru")
                                Case Else
                                    Write(iFilePass, "0")
                            End Select
                        End If
                    Case 7 ' column 8 is start pressure
                        sPressure = sSectionPipeData_a(iCurrentSecInd, 17)
                        ' Negative values are written as zero.
                        If sPressure < 0 Then sPressure = 0
                        Write(iFilePass, VB6.Format(Str(sPressure), "##.#0"))
                    Case 8 ' column 9 is end pressure
                        sPressure = sSectionPipeData_a(iCurrentSecInd, 14)
                        If sPressure < 0 Then sPressure = 0
                        Write(iFilePass, VB6.Format(Str(sPressure), "##.#0"))
                    Case 9 ' column 10 is flow
                        Write(iFilePass, VB6.Format(Str(sSectionPipeData_a(iCurrentSecInd, 13)), "###.0#"))
                    Case 10 'column 11 relates to the nozzle arrangement and discharge
                        ' Nozzle sections write five fields. Other sections write five zeros, so
                        ' every line has the same column count.
                        If sSectionPipeData_a(iCurrentSecInd, 2) >= 301 Then
                            If bNozzlePortOne Then 'One port nozzles
                                Write(iFilePass, "Single Port")
                            Else
                                If bNozzlePort16(iCurrentSecInd) Then
                                    Write(iFilePass, "360/16")
                                Else
                                    Write(iFilePass, "180/7")
                                End If
                            End If  'end if - If bNozzlePortOne = True Then 'all cylinders have single port nozzles
                            Write(iFilePass, VB6.Format(Str(sSectionPipeData_a(iCurrentSecInd, 29)), "0.00")) 'write nozzle coeff
                            ' English and metric units use different rounding formats for the
                            ' equivalent length.
                            If bUnitsEng = True Then 'equivalent length round on length of pipe
                                Write(iFilePass, VB6.Format(Str(sSectionPipeData_a(iCurrentSecInd, 18)), "##.0")) 'write equivalent length round
                            End If
                            If bUnitsEng = False Then 'equivalent length round on length of pipe
                                Write(iFilePass, VB6.Format(Str(sSectionPipeData_a(iCurrentSecInd, 18)), "###.0")) 'write equivalent length round
                            End If
                            Dim sEndLiquid As Single
                            ' Example: end-of-liquid time 10.0 and column 28 = 2.5 write 7.5.
                            sEndLiquid = (sEndofLiquidTime - sSectionPipeData_a(iCurrentSecInd, 28))
                            Write(iFilePass, VB6.Format(Str(sEndLiquid), "0.0"))
                            WriteLine(iFilePass, VB6.Format(Str(sEndofLiquidTime), "#0.00"))
                        Else
                            WriteLine(iFilePass, "0", "0", "0", "0", "0")
                        End If
                End Select
            Next iSec
        Next iCurrentSecInd
        'rewrite error array
        Call ListErrors()
        ' Do...Loop Until runs at least once and reads indices 0 through errorcounter inclusive,
        ' so errorArray must hold at least errorcounter + 1 entries.
        iError = 0
        Do
            If Not errorArray(iError) = "" Then
                WriteLine(iFilePass, errorArray(iError))
            End If
            iError = iError + 1
        Loop Until iError > errorcounter

        FileClose()

        ' Clearing this stops Main from starting another pass once results are written.
        bRepeat = False
        Exit Sub

erwriteRes:
        errorcounter = errorcounter + 1
        If errorcounter < 500 Then
            WriteLine(iFilePass, " Error in writeResults")
            bFAT = True
        End If
        Resume Next
    End Sub
	
	'Main controls the flow in the program
    <STAThread()> _
    Public Sub Main()
        ' Set before the Start label, so a repeated pass keeps these values.
        sRepeatPercentInPipe = 0.0#
        iVaporMultiplier = 1
        bRepeat = False

Start:
        ' All file names here are relative, so they resolve to the application folder.
        ChDir(My.Application.Info.DirectoryPath)
        errorcounter = 0
        bFAT = False

        If FileExist("ResultsOut.tmp") Then
            Kill("ResultsOut.tmp")
        End If


        bContinueCalc = True 'initialise variables and variable values

        ' If input fails, the stored errors are appended to a fresh results file and the
        ' calculation is skipped.
        InputFromFile()
        If bFAT = True Then
            'Display Error Array
            Dim iError As Short

            Dim iFilePass As Short
            iFilePass = FreeFile()
            FileOpen(iFilePass, "ResultsOut.tmp", OpenMode.Append)
            iError = 0
            Do
                If Not errorArray(iError) = "" Then
                    WriteLine(iFilePass, errorArray(iError))
                End If
                iError = iError + 1
            Loop Until iError > errorcounter
            FileClose()
            GoTo Stop1
        End If

        CalcNOVEC()

        ' With no arguments this closes every open file.
        FileClose()
        ' Runs the whole sequence again from Start, resetting errors and deleting the results
        ' file.
        If bRepeat Then
            GoTo Start
        End If
Stop1:
    End Sub

	'Read the settings and the section data from DataIn.tmp
    Public Sub InputFromFile()
        Dim iFileIn As Short
        Dim i As Short
        Dim bExtendedInFile As Boolean

        Call ClearAllArrays()
        On Error GoTo erInputFile
        iFileIn = FreeFile()
        FileOpen(iFileIn, "DataIn.tmp", OpenMode.Input)
        Input(iFileIn, bUnitsEng)
        Input(iFileIn, bFixCode)
        ' A repeated pass keeps the extended method that CalcNOVEC asked for.
        Input(iFileIn, bExtendedInFile)
        If Not bRepeat Then bExtendedPipe = bExtendedInFile
        Input(iFileIn, bAutomatic)
        Input(iFileIn, bAutoBal)
        Input(iFileIn, strSystemType)
        Input(iFileIn, bResearchVersion)
        Input(iFileIn, bNozzlePortOne)
        Input(iFileIn, bFlagUnsavedData)
        Input(iFileIn, iNumberCyl)
        Input(iFileIn, sWeightInCyl)
        Input(iFileIn, sCylinderVolume)
        Input(iFileIn, sFillDensity)
        Input(iFileIn, TPipe)
        Input(iFileIn, sDeadVolume)
        Input(iFileIn, sTimeDischarge)
        Input(iFileIn, iTotNumberOfSections)
        ' Each section: the fields that AUTOSORT moves with it, in its order, then the nozzle type.
        For i = 1 To iTotNumberOfSections
            Input(iFileIn, sSectionPipeData_a(i, 1))
            Input(iFileIn, sSectionPipeData_a(i, 2))
            Input(iFileIn, sSectionPipeData_a(i, 3))
            Input(iFileIn, sSectionPipeData_a(i, 4))
            Input(iFileIn, strSecPipeName_a(i, 1))
            Input(iFileIn, strSecPipeName_a(i, 2))
            Input(iFileIn, sSectionPipeData_a(i, 6))
            Input(iFileIn, sSectionPipeData_a(i, 7))
            Input(iFileIn, sSectionPipeData_a(i, 8))
            Input(iFileIn, sSectionPipeData_a(i, 9))
            Input(iFileIn, sSectionPipeData_a(i, 10))
            Input(iFileIn, sSectionPipeData_a(i, 11))
            Input(iFileIn, sSectionPipeData_a(i, 12))
            Input(iFileIn, sSectionPipeData_a(i, 20))
            Input(iFileIn, sSectionPipeData_a(i, 23))
            Input(iFileIn, sSectionPipeData_a(i, 24))
            Input(iFileIn, sSectionPipeData_a(i, 29))
            Input(iFileIn, bNozzlePort16(i))
        Next i
        FileClose(iFileIn)
        Exit Sub

erInputFile:
        errorcounter = errorcounter + 1
        If errorcounter < 500 Then
            errorArray(errorcounter) = " Error reading input data file DataIn.tmp: " & ErrorToString()
        End If
        bFAT = True
        FileClose(iFileIn)
    End Sub
	
    Public Sub ClearAllArrays()
        On Error GoTo ErClearArrayHand
        bResultsExist = False
        ' This only clears contents; the arrays must already be allocated. An error jumps to the
        ' handler, which skips every remaining step.
        Array.Clear(errorArray, 0, errorArray.Length)
        errorcounter = 0 'Initialise the counter that points to the first index in errorArray
        ' Reset to one section, not zero.
        iTotNumberOfSections = 1

        Array.Clear(sSectionPipeData_a, 0, sSectionPipeData_a.Length)
        Array.Clear(strSecPipeName_a, 0, strSecPipeName_a.Length)

        bResultsExist = False

        Exit Sub
ErClearArrayHand:
        errorcounter = errorcounter + 1
        If errorcounter < 500 Then
            errorArray(errorcounter) = " Error in clear array module"
            bFAT = True
        End If
    End Sub
	
	
	'''''''Add error trapping to verify that TEES are balanced on sw and sx side of network
    Public Sub UnBalancedCheck(ByRef nnoz As Integer, ByRef errorcounter As Integer)
        Dim ipscount1, ipscount2 As Short
        Dim checkRatio As Single 'ratio between one section and the related section
        Dim iSec1, iSec2 As Short
        Dim iRelatedSec As Short
        Dim cStr1, cStr2 As String
        Dim ieq, ieq2 As Single

        ' Start by assuming balance; any failed test below clears the flag.
        bBalancedTees = True
        'A single BHT is always flow balanced
        If nnoz = 1 Then Exit Sub

        On Error GoTo UnbalancHaveHand


        'Simple test for balanced network below (no unbalanced example to test)
        Dim nstest As Single
        'Added additional logic that prevents testing from a number of options
        Dim lastflow As Single
        ' Nozzle counts that are not a multiple of 4 are marked unbalanced, except 2; e.g. 6
        ' fails, 8 passes. No message is added.
        nstest = nnoz Mod 4
        If nstest <> 0 And nnoz <> 2 Then
            bBalancedTees = False
        End If

        'compare on a sxsxsw to sxsx basis or on a sw to sw basis, the initial section flow for the first and last nozzles
        'from the start of section flow specified by user.
        Dim ifccheck As Short
        Dim istack As Single
        Dim iStackIntoOrd As Single

        ' Compares column 10 across every ordered pair of nozzle sections. 12 against 10 gives |1
        ' - 1.2| = 0.2 and warns. The reverse pair gives 0.167, so one mismatch logs two warnings.
        If bFixCode = False Then
            For iCurrentSecInd = iTotNumberOfSections To 1 Step -1
                If sSectionPipeData_a(iCurrentSecInd, 2) > 300 Then 'only check to see if req flow section values are constant for nozzle sections
                    For iSec1 = iTotNumberOfSections To 1 Step -1
                        If sSectionPipeData_a(iSec1, 2) > 300 Then 'only check to see if req flow section values are constant for nozzle sections
                            nstest = 0
                            nstest = sSectionPipeData_a(iCurrentSecInd, 10) / sSectionPipeData_a(iSec1, 10)
                            nstest = 1.0# - nstest
                            If Math.Abs(nstest) > 0.1# Then
                                bBalancedTees = False
                                errorcounter = errorcounter + 1
                                If errorcounter < 500 Then errorArray(errorcounter) = "WARNING: Flow requested from nozzle " + Str(sSectionPipeData_a(iCurrentSecInd, 2)) + " varies by more than 10% from flow requested from Nozzle " + Str(sSectionPipeData_a(iSec1, 2))
                            End If
                        End If
                    Next iSec1
                End If
            Next iCurrentSecInd
        End If

        'Find PS1 values for every branch of the network
        For iSec1 = 1 To iTotNumberOfSections
            Call FindPS1(iSec1, ipscount1)
            If Not sSectionPipeData_a(iSec1, 3) = 900 And Not sSectionPipeData_a(iSec1, 11) = 9999 Then
                ' 0.7853982 is pi/4, giving area from diameter; dividing by 144 turns square
                ' inches into square feet. Example: diameter 2, length 10 gives 3.1416 / 144 * 10
                ' = 0.218.
                sSectionPipeData_a(iSec1, 15) = 0.7853982448577881# * sPipeParameter_a(ipscount1, 1) ^ 2 * sSectionPipeData_a(iSec1, 3) / 144
            End If
        Next iSec1

        'The concept for reconciling FAT cannot be written into VB at this time in Febrauary 2012
        'Additional code revisions necessary to determine what should be given if FAT exists on a network
        'Determine if the network is in or out of balance.  This is how:

        'Steps for checking balancing acts as a comparision between two TEES lying upstream of a node point.
        'For every level of tee in the structure, there are two pipe sections connecting to that
        'tee section.  Length and elevation should be the same for both pipe sections, as the section
        'resides the same distance from the common downstream node according to the manufacturers designs.
        'If the network is unbalanced, there will be either a length or elevation difference between
        'the two "level-related" pipe sections.

        'First, every nodepoint in the system is noted.  This establishes the base case for the analysis.  For each
        'node point, there are potentially three pipe sections connecting the tee and two nozzles.
        'First, match part 1 and part two of the tee to the second level of tees.  Everytime a new level of tee
        'is found, work down the stack of tees until you reach the point where you hit an unvisited tee.  Do this
        'one node point at a time and you never miss the missing node points.

        'Part 1: Length, elevation and diameter compare for a specific node point
        'Part 2: Length and elevation compare for a specific node point with the previous similar pipe

        '--------------------------------------------------------
        '--------------------------------------------------------

        'Simpler means of solving the problem since the nozzle data and node point data are already
        'stored together within the section array.  Second, I was over thinking the issue.


        For iCurrentSecInd = 1 To iTotNumberOfSections
            ' Searches forward only for the first section sharing this node point, so each pair is
            ' compared once, from its earlier section. A section with no later partner still gets
            ' the tee-type check at nextSec.
            iRelatedSec = 0

            'Try to find partner node
            For iSec2 = iCurrentSecInd To iTotNumberOfSections
                If sSectionPipeData_a(iCurrentSecInd, 1) = sSectionPipeData_a(iSec2, 1) And iSec2 <> iCurrentSecInd Then
                    iRelatedSec = iSec2
                    Exit For
                End If
            Next iSec2

            If iRelatedSec = 0 Then
                GoTo nextSec
            End If

            'Compare pipe diameter of Tees
            If Not sSectionPipeData_a(iCurrentSecInd, 5) = sSectionPipeData_a(iRelatedSec, 5) Then
                If sSectionPipeData_a(iCurrentSecInd, 5) > 0 Then
                    Call FindPS1(iCurrentSecInd, ipscount1)
                    cStr1 = Str(sPipeParameter_a(ipscount1, 1))
                Else
                    Call FindPS1(iCurrentSecInd, ipscount1)
                    cStr1 = "not specified "
                End If

                If sSectionPipeData_a(iRelatedSec, 5) > 0 Then
                    Call FindPS1(iRelatedSec, ipscount2)
                    cStr2 = Str(sPipeParameter_a(ipscount2, 1))
                Else
                    Call FindPS1(iRelatedSec, ipscount2)
                    cStr2 = "not specified "

                End If

                If sPipeParameter_a(ipscount1, 1) <> sPipeParameter_a(ipscount2, 1) Then
                    bBalancedTees = False

                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then errorArray(errorcounter) = "WARNING: Tee branches must have the same pipe size. Pipe sizes do not match from Node Point " + Str(sSectionPipeData_a(iCurrentSecInd, 1))

                    errorcounter = errorcounter + 1
                    ' The two detail lines are written only below 499, so they stay within the
                    ' same 500 cap.
                    If errorcounter < 499 Then
                        errorArray(errorcounter) = "Section " + Str(sSectionPipeData_a(iCurrentSecInd, 1)) + " - " + Str(sSectionPipeData_a(iCurrentSecInd, 2)) + " shows " + cStr1 + " inch diameter pipe."
                        errorcounter = errorcounter + 1
                        errorArray(errorcounter) = "Section " + Str(sSectionPipeData_a(iRelatedSec, 1)) + " - " + Str(sSectionPipeData_a(iRelatedSec, 2)) + " shows " + cStr2 + " inch diameter pipe."
                    End If


                    ' A size mismatch skips the length, elevation and tee-type checks for this
                    ' section.
                    GoTo nextnode

                End If
            End If
            Call FindPS1(iCurrentSecInd, ipscount1)
            Call FindPS1(iRelatedSec, ipscount2)

            'First branch in the upstream Tee is isolated from the
            'branch of pipe and nozzle io carrying fire suppression
            'agent to the protected hazard but is under pressure.
            'Other branch has flow to the nozzles.

            'Add length of nozzle to pipe section length for comparison purposes

            sSectionPipeData_a(iCurrentSecInd, 19) = (30 * sSectionPipeData_a(iCurrentSecInd, 6) + 20 * (sSectionPipeData_a(iCurrentSecInd, 23) + sSectionPipeData_a(iCurrentSecInd, 7)) + 60 * (sSectionPipeData_a(iCurrentSecInd, 20) + sSectionPipeData_a(iCurrentSecInd, 8)) + 5 * sSectionPipeData_a(iCurrentSecInd, 9)) / 12
            sSectionPipeData_a(iRelatedSec, 19) = (30 * sSectionPipeData_a(iRelatedSec, 6) + 20 * (sSectionPipeData_a(iRelatedSec, 23) + sSectionPipeData_a(iRelatedSec, 7)) + 60 * (sSectionPipeData_a(iRelatedSec, 20) + sSectionPipeData_a(iRelatedSec, 8)) + 5 * sSectionPipeData_a(iRelatedSec, 9)) / 12

            ' Section value plus column 11 plus diameter times the column 19 fitting sum. Column
            ' 19 = 70 / 12 = 5.83 (one column-6 and two column-7 items) adds 11.67 at diameter 2.
            ieq = (sSectionPipeData_a(iCurrentSecInd, 3) + sSectionPipeData_a(iCurrentSecInd, 11) + sPipeParameter_a(ipscount1, 1) * sSectionPipeData_a(iCurrentSecInd, 19))
            ieq2 = (sSectionPipeData_a(iRelatedSec, 3) + sSectionPipeData_a(iRelatedSec, 11) + sPipeParameter_a(ipscount2, 1) * sSectionPipeData_a(iRelatedSec, 19))

            ' Dividing the smaller by the larger keeps the ratio between 0 and 1 whichever section
            ' is first. 18 against 20 gives 0.1 and passes; 17 against 20 gives 0.15 and warns.
            If ieq > ieq2 Then
                nstest = Math.Abs(1 - ieq2 / ieq)
            Else
                nstest = Math.Abs(1 - ieq / ieq2)
            End If

            Select Case nstest
                Case Is > 0.1#
                    bBalancedTees = False
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then errorArray(errorcounter) = "WARNING: Equivalent length imbalance at Node Point " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " is " + VB6.Format(Str(nstest * 100), "0.0") + "%."
            End Select


            ' Same larger-over-smaller rule as the equivalent-length test, applied to column 3
            ' alone.
            If Not sSectionPipeData_a(iCurrentSecInd, 3) = sSectionPipeData_a(iRelatedSec, 3) Then
                If sSectionPipeData_a(iCurrentSecInd, 3) > sSectionPipeData_a(iRelatedSec, 3) Then
                    nstest = Math.Abs(1 - (sSectionPipeData_a(iRelatedSec, 3) / sSectionPipeData_a(iCurrentSecInd, 3)))
                Else
                    nstest = Math.Abs(1 - (sSectionPipeData_a(iCurrentSecInd, 3) / sSectionPipeData_a(iRelatedSec, 3)))
                End If

                Select Case nstest
                    Case Is > 0.1#
                        bBalancedTees = False
                        errorcounter = errorcounter + 1
                        If errorcounter < 500 Then errorArray(errorcounter) = "WARNING: Section length imbalance at Node Point " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " is " + VB6.Format(Str(nstest * 100), "0.0") + "%."
                End Select
            End If

            If Not sSectionPipeData_a(iCurrentSecInd, 4) = sSectionPipeData_a(iRelatedSec, 4) Then

                'Allowable elevation difference is ten percent

                If Not Math.Abs(sSectionPipeData_a(iRelatedSec, 4)) = 0 And Not Math.Abs(sSectionPipeData_a(iCurrentSecInd, 4)) = 0 Then
                    ' The larger magnitude is picked with Abs, but the division keeps signs, so 2
                    ' against -2 gives |1 - (-1)| = 2 and warns.
                    If Math.Abs(sSectionPipeData_a(iRelatedSec, 4)) > Math.Abs(sSectionPipeData_a(iCurrentSecInd, 4)) Then
                        nstest = Math.Abs(1 - sSectionPipeData_a(iCurrentSecInd, 4) / sSectionPipeData_a(iRelatedSec, 4))
                    Else
                        nstest = Math.Abs(1 - sSectionPipeData_a(iRelatedSec, 4) / sSectionPipeData_a(iCurrentSecInd, 4))
                    End If
                    Select Case nstest
                        Case Is > 0.1#
                            bBalancedTees = False
                            errorcounter = errorcounter + 1
                            If errorcounter < 500 Then errorArray(errorcounter) = "WARNING: Section elevation imbalance at Node Point " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " is greater than 10%."
                    End Select
                Else
                    nstest = Math.Abs(sSectionPipeData_a(iCurrentSecInd, 4) - sSectionPipeData_a(iRelatedSec, 4))
                    Select Case nstest
                        Case Is > 0.10# * 3.28083
                            bBalancedTees = False
                            errorcounter = errorcounter + 1
                            If errorcounter < 500 Then errorArray(errorcounter) = "WARNING: Section elevation imbalance at Node Point " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " is greater than 10%."
                    End Select

                End If
            End If
nextSec:
            ' Reached both from the compare path and directly when no partner exists.
            Select Case sSectionPipeData_a(iCurrentSecInd, 16)

                Case Is > 1 'SIDE of THRU TEE'S are not permitted in a balanced network
                    bBalancedTees = False
                    errorcounter = errorcounter + 1
                    If errorcounter < 500 Then errorArray(errorcounter) = "WARNING: Side Thru Tee at Node Point " & Str(sSectionPipeData_a(iCurrentSecInd, 1)) & " is not permitted in balanced pipe network."

            End Select


nextnode:


        Next iCurrentSecInd

        Exit Sub

' Logs two lines, marks the run as failed and resumes, so the remaining sections are still
' checked.
UnbalancHaveHand:
        'This code cannot run a check on the system flow, because completion of the first interim
        'calculation is required  in order for each and every pipe section flow in the system
        'to be known.  However, ifccheck now runs in order to check individual nozzle flow
        'in the systems that have a flow greater than 0.

        'All other potential checks have been made on the system available to be run
        'on a preliminary basis with this code.

        errorcounter = errorcounter + 1
        If errorcounter < 500 Then
            errorArray(errorcounter) = "WARNING: " + ErrorToString() + " " + Str(Err.Number) + " in unbalanced system check."
            errorcounter = errorcounter + 1
            errorArray(errorcounter) = " Please provide copy of data input file to manufacturer for troubleshooting."
        End If
        bFAT = True
        Resume Next

        '''''''''''END UNBALANCED CHECK

    End Sub
	
	Public Sub RecalcSpecRate()
        Dim i As Short
        Dim kf As Single
        Dim kr As Single
        Dim ld As Single
        ' Rounded to two places before banding. Where ranges share an end the first band wins:
        ' 0.55 uses 0.95/1.12 and 1.3 uses 1.18/0.97.
        ld = Math.Round(sFillDensity, 2)

        Select Case ld 'Determine speciffic rate factor as a function lf fill density
            Case Is < 0.5#
                kf = 0.925
                kr = 1.1
                ' Extended pipe overrides only kf, and not in the 1.3 to 1.4 band.
                If bExtendedPipe Then
                    kf = 0.85
                End If
            Case 0.5# To 0.55
                kf = 0.95
                kr = 1.12
                If bExtendedPipe Then
                    kf = 0.85
                End If
            Case 0.55 To 0.95
                kf = 1.0#
                kr = 1.0#
                If bExtendedPipe Then
                    kf = 0.85
                End If
            Case 0.95 To 1.3
                kf = 1.18
                kr = 0.97
                If bExtendedPipe Then
                    kf = 1.05
                End If
            Case 1.3 To 1.4
                kf = 1.05
                kr = 1.0#
            Case Else
                kr = 1.0#
                kf = 1.0#
        End Select
        'Specific rate modified just for this study based on the Fill Nozzle operation
        'Agent Specification Specific Rate
        For i = 1000 To 21 Step -1
            ' Example: i = 100, kf = 1, kr = 1, density 2 gives 0.668449425 * (100)^0.5 = 6.684.
            sSpecificRate_a(i) = kr * (0.668449425 * ((0.5 * i * kf * sDensity_a(i)) ^ 0.5))
        Next i
        Exit Sub
    End Sub
	
    Public Sub ListErrors()
        On Error GoTo ErrorHand
        Exit Sub

ErrorHand:
        FileClose()
    End Sub
End Module

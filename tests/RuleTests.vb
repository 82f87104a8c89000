' The rules that the jobs rest on, called in Module1 itself. They share Module1's globals, so they
' stay in this one class, whose tests xunit runs one at a time.
Public Class RuleTests

    ' Sections given as start node, end node, tee code (column 16) and flow (column 13).
    Private Shared Sub Sections(ParamArray rows As Single()())
        ClearAllArrays()
        bFAT = False
        iTotNumberOfSections = CShort(rows.Length)
        For i = 1 To rows.Length
            For k = 0 To 3
                sSectionPipeData_a(i, {1, 2, 16, 13}(k)) = rows(i - 1)(k)
            Next
        Next
    End Sub

    <Fact>
    Public Sub RoundToTenthRoundsTiesUpward()
        For Each pair In {({0.25!, 0.3!}), ({-1.25!, -1.2!}), ({0.24!, 0.2!})}
            Dim number = pair(0)
            RoundToTenth(number)
            Assert.Equal(pair(1), number, 4)
        Next
    End Sub

    <Fact>
    Public Sub PipeSizeInputReadsSizeAndScheduleText()
        ClearAllArrays()
        iCurrentSecInd = 1
        strSecPipeName_a(1, 1) = "1 1/2"
        strSecPipeName_a(1, 2) = " 80W "
        PIPESIZEINPUT()
        Assert.Equal({7.0!, 2.0!}, {sSectionPipeData_a(1, 5), sSectionPipeData_a(1, 22)})
        Assert.True(bPipeSizeFixed(1))
        strSecPipeName_a(1, 1) = "0"
        strSecPipeName_a(1, 2) = "DFT"
        PIPESIZEINPUT()
        Assert.Equal({0.0!, 3.0!}, {sSectionPipeData_a(1, 5), sSectionPipeData_a(1, 22)})
        Assert.False(bPipeSizeFixed(1))
    End Sub

    <Fact>
    Public Sub FindPS1MapsFixedAndStandardSizesToOneRow()
        iIncrementPipeSizes = 14
        sSectionPipeData_a(1, 22) = 2
        Dim row As Integer
        For Each code In {105.0!, 5.0!}
            sSectionPipeData_a(1, 5) = code
            FindPS1(1, row)
            Assert.Equal(19, row)
        Next
    End Sub

    <Fact>
    Public Sub TeeSplitCheckWarnsOutsideTheLimits()
        Sections({1, 2, 0, 100}, {2, 301, 1, 25}, {2, 302, 1, 75})
        TEESPLITCHECK()
        Assert.True(bFAT)
        Assert.Contains(" This is below limit of  30%", errorArray)
        Sections({1, 2, 0, 100}, {2, 301, 2, 5}, {2, 302, 3, 95})
        TEESPLITCHECK()
        Assert.Contains(" This is below limit of 10%", errorArray)
        Sections({1, 2, 0, 100}, {2, 301, 2, 40}, {2, 302, 3, 60})
        TEESPLITCHECK()
        Assert.Contains(" This is above limit of 35%", errorArray)
        Sections({1, 2, 0, 100}, {2, 301, 2, 20}, {2, 302, 3, 80})
        TEESPLITCHECK()
        Assert.Equal(0, errorcounter)
    End Sub

    <Fact>
    Public Sub UnBalancedCheckFindsCountAndLengthImbalance()
        Sections({1, 2, 0, 10}, {2, 301, 1, 5}, {2, 302, 1, 5})
        bFixCode = True
        iIncrementPipeSizes = 14
        For i = 1 To 3
            sSectionPipeData_a(i, 3) = 10
            sSectionPipeData_a(i, 5) = 105
            sSectionPipeData_a(i, 22) = 3
        Next
        sPipeParameter_a(33, 1) = 1.049
        Dim counter As Integer = 0
        UnBalancedCheck(2, counter)
        Assert.True(bBalancedTees)
        UnBalancedCheck(6, counter)
        Assert.False(bBalancedTees)
        sSectionPipeData_a(3, 3) = 12
        UnBalancedCheck(2, counter)
        Assert.False(bBalancedTees)
        Assert.Contains("WARNING: Equivalent length imbalance at Node Point  2 is 16.7%.", errorArray)
    End Sub

    <Fact>
    Public Sub RecalcSpecRateFollowsFillDensityBands()
        sDensity_a(100) = 2
        For Each band In {({0.55!, 0, 0.95!, 1.12!}), ({1.3!, 0, 1.18!, 0.97!}), ({0.7!, 1, 0.85!, 1}), ({1.35!, 1, 1.05!, 1}), ({1.5!, 0, 1, 1})}
            sFillDensity = band(0)
            bExtendedPipe = band(1) = 1
            RecalcSpecRate()
            Assert.Equal(band(3) * 0.668449425 * Math.Sqrt(100 * band(2)), sSpecificRate_a(100), 3)
        Next
        bExtendedPipe = False
    End Sub

    <Fact>
    Public Sub AutoSortMovesALaterFeederAhead()
        Sections({1, 2, 0, 0}, {3, 4, 0, 0}, {2, 3, 0, 0})
        strSecPipeName_a(2, 1) = "1"
        strSecPipeName_a(3, 1) = "2"
        bFlagUnsavedData = True
        AUTOSORT()
        bFlagUnsavedData = False
        Assert.Equal({2.0!, 3.0!, 3.0!, 4.0!}, {sSectionPipeData_a(2, 1), sSectionPipeData_a(2, 2), sSectionPipeData_a(3, 1), sSectionPipeData_a(3, 2)})
        Assert.Equal({"2", "1"}, {strSecPipeName_a(2, 1), strSecPipeName_a(3, 1)})
    End Sub

End Class

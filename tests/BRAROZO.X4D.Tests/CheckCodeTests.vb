Imports BRAROZO.X4D.SPAP

''' <summary>The check digits behind the country-specific code constraint and the ABN search.</summary>
Public Class CheckCodeTests

    <Fact>
    Public Sub AustralianBusinessNumbersAreCheckedByTheirWeightedSum()
        ' Only the last of the eleven digits changes between the first two calls, and that alone
        ' must make the number fail. The third call drops a digit, so a wrong length is refused as
        ' well.
        Assert.True(CCheckCodes.CheckABNFormat("51824753556"))
        Assert.False(CCheckCodes.CheckABNFormat("51824753557"))
        Assert.False(CCheckCodes.CheckABNFormat("5182475355"))
    End Sub

    <Fact>
    Public Sub ASiretNumberCountsForFranceOnly()
        BehindTheCheck.App()
        ' The same fourteen digits pass under FR and fail under CH, so the country code decides
        ' which rule applies. The second call changes only the final digit.
        Assert.True(CCheckCodes.CheckCountrySpecificCode("73282932000074", "FR"))
        Assert.False(CCheckCodes.CheckCountrySpecificCode("73282932000075", "FR"))
        Assert.False(CCheckCodes.CheckCountrySpecificCode("73282932000074", "CH"))
    End Sub

    <Fact>
    Public Sub AKidWhoseModulus11RemainderIsZeroEndsInZero()
        BehindTheCheck.App()
        ' With weights 2 to 7 from the right, 123456 gives 12+15+16+15+12+7 = 77, which 11
        ' divides. This is the remainder-zero case, so the code must end in 0, and the same
        ' payload ending in 1 must fail.
        Assert.True(CCheckCodes.CheckCountrySpecificCode("1234560", "NO"))
        Assert.False(CCheckCodes.CheckCountrySpecificCode("1234561", "NO"))
    End Sub

    <Fact>
    Public Sub AFullCodeLineGivesItsReferenceInDigits()
        ' a scanned code line whose reference holds the lookalike letters l, O and I that the code line pattern accepts
        Dim Line = "0100003949753>l2OOOOOOOOOO2344789432I6899+ 010001628>"
        ' Two modRE modules, looked up by name in the package's assembly, must give the same
        ' answer. The method is private and shared, so it is reached by reflection and invoked
        ' with Nothing as its target.
        For Each M In {GetType(AccPayGlobals).Assembly.GetType("BRAROZO.X4D.SPAP.modRE"), GetType(AccPayGlobals).Assembly.GetType("BRAROZO.X4D.SPCore.modRE")}
            Dim Args = New Object() {Line, ""}
            Assert.True(CBool(M.GetMethod("ESR_FormatESRReferenz", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Args)))
            Assert.Equal("120000000000234478943216899", Args(1))
        Next
    End Sub

    <Fact>
    Public Sub AReferenceWithAOneReadAsUpperCaseIGivesItsReferenceInDigits()
        For Each M In {GetType(AccPayGlobals).Assembly.GetType("BRAROZO.X4D.SPAP.modRE"), GetType(AccPayGlobals).Assembly.GetType("BRAROZO.X4D.SPCore.modRE")}
            ' the reference alone, and after the 13-digit block of a code line
            For Each Ref In {"I2OOOOOOOOOO2344789432I6899", "0100003949753>I2OOOOOOOOOO2344789432I6899"}
                Dim Args = New Object() {Ref, ""}
                Assert.True(CBool(M.GetMethod("ESR_FormatESRReferenz", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Args)))
                Assert.Equal("120000000000234478943216899", Args(1))
            Next
        Next
    End Sub

End Class

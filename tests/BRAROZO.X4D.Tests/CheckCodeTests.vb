Imports BRAROZO.X4D.SPAP

''' <summary>The check digits behind the country-specific code constraint and the ABN search.</summary>
Public Class CheckCodeTests

    <Fact>
    Public Sub AustralianBusinessNumbersAreCheckedByTheirWeightedSum()
        Assert.True(CCheckCodes.CheckABNFormat("51824753556"))
        Assert.False(CCheckCodes.CheckABNFormat("51824753557"))
        Assert.False(CCheckCodes.CheckABNFormat("5182475355"))
    End Sub

    <Fact>
    Public Sub ASiretNumberCountsForFranceOnly()
        BehindTheCheck.App()
        Assert.True(CCheckCodes.CheckCountrySpecificCode("73282932000074", "FR"))
        Assert.False(CCheckCodes.CheckCountrySpecificCode("73282932000075", "FR"))
        Assert.False(CCheckCodes.CheckCountrySpecificCode("73282932000074", "CH"))
    End Sub

    <Fact>
    Public Sub AKidWhoseModulus11RemainderIsZeroEndsInZero()
        BehindTheCheck.App()
        Assert.True(CCheckCodes.CheckCountrySpecificCode("1234560", "NO"))
        Assert.False(CCheckCodes.CheckCountrySpecificCode("1234561", "NO"))
    End Sub

End Class

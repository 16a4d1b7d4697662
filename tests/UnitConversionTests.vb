''' <summary>
''' Checks UnitConversion.UnitConvert, which takes a value, a UConversion member and a number of
''' decimal places, on a sample of conversions. Results are compared exactly, so the rounding is
''' tested along with the factor or offset: 37 × 1.8 + 32 = 98.6, and 1 bar is 14.5 psi at two
''' places but 15 at none. An undefined member, 999, must give -1.
''' </summary>
Public Class UnitConversionTests
    <Fact>
    Public Sub ConvertsCelsiusToFahrenheit()
        Assert.Equal(98.6, UnitConversion.UnitConvert(37, UConversion.Celcius_To_Fahrenheit, 1))
    End Sub

    <Fact>
    Public Sub ShiftsAbsoluteScalesByTheirOffsets()
        Assert.Equal(212, UnitConversion.UnitConvert(373.15, UConversion.K_To_F, 2))
        Assert.Equal(491.67, UnitConversion.UnitConvert(0, UConversion.Celcius_To_Rankine, 2))
        Assert.Equal(-273.15, UnitConversion.UnitConvert(0, UConversion.Kelvin_To_Celcius, 2))
    End Sub

    <Fact>
    Public Sub RoundsToTheDecimalPlaces()
        Assert.Equal(14.5, UnitConversion.UnitConvert(1, UConversion.Bar_To_Psi, 2))
        Assert.Equal(15, UnitConversion.UnitConvert(1, UConversion.Bar_To_Psi, 0))
    End Sub

    <Fact>
    Public Sub ScalesLengthFlowAndAreaByTheirOwnFactors()
        Assert.Equal(30.48, UnitConversion.UnitConvert(1, UConversion.Ft_to_cm, 2))
        Assert.Equal(1632.93, UnitConversion.UnitConvert(1, UConversion.LBS_To_KGH, 2))
        Assert.Equal(10.76, UnitConversion.UnitConvert(10000, UConversion.CM2_to_FT2, 2))
    End Sub

    <Fact>
    Public Sub GivesMinusOneForAnUnlistedConversion()
        Assert.Equal(-1, UnitConversion.UnitConvert(100, CType(999, UConversion), 2))
    End Sub
End Class

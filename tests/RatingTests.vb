''' <summary>
''' The rating calls as a macro makes them, on the shipped databases.
''' </summary>
Public Class RatingTests
    Private ReadOnly Com As New PSSManagerCom

    Public Sub New()
        ' Each test starts on the shared read-only folder, even after a test has pointed an
        ' earlier instance elsewhere.
        Com.setWorkingDir(Databases.Folder)
    End Sub

    Private Function Rate(ByVal model As String, ByVal refrigerant As String, ByVal Tc As Double, ByVal Te As Double, Optional ByVal setting As String = "Default", Optional ByVal RGSH As Double = 65, Optional ByVal injection As String = "non-vi", Optional ByVal midPoint As Boolean = False) As String()
        ' The call fixes "k", voltage "460", 60, 0 and 10, and the result is one pipe-separated
        ' line whose fields the tests read by position.
        Return Com.GetData_KW("k", model, refrigerant, "460", 60, Tc, Te, 0, setting, RGSH, 10, injection, midPoint).Split("|"c)
    End Function

    <Fact>
    Public Sub RatesAStandardModel()
        Dim line() As String = Rate("ZS21KAE-TFD", "R-404A", 120, 20)
        ' A standard model gives 27 fields; the vapour injection model below gives 29.
        Assert.Equal(27, line.Length)
        Assert.Equal(21000, CDbl(line(8)))
        Assert.Equal(3000, CDbl(line(20)))
        Assert.Equal("--", line(16))
        Assert.InRange(CDbl(line(23)), 160, 260)
    End Sub

    <Fact>
    Public Sub RatesAVapourInjectionModelAtDewAndMidPoints()
        Dim dew() As String = Rate("ZF18KVE-TFD", "R-407C", 120, 20, injection:="vi")
        Assert.Equal(29, dew.Length)
        Assert.Equal("EVI", dew(16))
        ' Field 26 must lie between 1 and field 19 of the same line.
        Assert.InRange(CDbl(dew(26)), 1, CDbl(dew(19)))
        Dim mid() As String = Rate("ZF18KVE-TFD", "R-407C", 120, 20, injection:="vi", midPoint:=True)
        Assert.True(CDbl(mid(8)) > CDbl(dew(8)))
        Assert.True(CDbl(mid(20)) > CDbl(dew(20)))
        ' The two extra arguments, "Const subcool" and 0, turn field 23 into "NA".
        Assert.Equal("NA", Com.GetData_KW("k", "ZF18KVE-TFD", "R-407C", "460", 60, 120, 20, 0, "Default", 65, 10, "vi", False, "Const subcool", 0).Split("|"c)(23))
    End Sub

    <Fact>
    Public Sub RatesAHeatPumpModel()
        Dim line() As String = Rate("ZH38K4E-TFD", "R-410A", 120, 30, "Return gas")
        Assert.Equal(37000, CDbl(line(8)))
        Assert.Equal("NA", line(26))
    End Sub

    <Fact>
    Public Sub ChoosesTheApplicationRowByEvaporatingBandAndInjection()
        ' The same model gives 21000 at evaporating 20 and 11000 at -10; at 40, or with "vi" or
        ' "liq" injection, no application row is found.
        Assert.Equal(21000, CDbl(Rate("ZS21KAE-TFD", "R-404A", 120, 20)(8)))
        Assert.Equal(11000, CDbl(Rate("ZS21KAE-TFD", "R-404A", 110, -10)(8)))
        Assert.StartsWith("No Model Found", Rate("ZS21KAE-TFD", "R-404A", 120, 40)(0))
        Assert.StartsWith("No Model Found", Rate("ZS21KAE-TFD", "R-404A", 120, 20, injection:="vi")(0))
        Assert.StartsWith("No Model Found", Rate("ZS21KAE-TFD", "R-404A", 120, 20, injection:="liq")(0))
    End Sub

    <Fact>
    Public Sub FindsNoModelForAnotherNameRefrigerantOrVoltage()
        Assert.StartsWith("No Model Found", Rate("ZS99KAE-TFD", "R-404A", 120, 20)(0))
        Assert.StartsWith("No Model Found", Rate("ZS21KAE-TFD", "R-410A", 120, 20)(0))
        ' Everything matches the line above except voltage "230".
        Assert.StartsWith("No Model Found", Com.GetData_KW("k", "ZS21KAE-TFD", "R-404A", "230", 60, 120, 20, 0, "Default", 65, 10, "non-vi", False))
    End Sub

    <Fact>
    Public Sub RefusesPointsOutsideTheEnvelopeOrWithoutSuperheat()
        Assert.StartsWith("Your Conditions Are Outside Operating Envelope", Rate("ZS21KAE-TFD", "R-404A", 160, 20)(0))
        Assert.StartsWith("Your Conditions Are Outside Operating Envelope", Rate("ZH38K4E-TFD", "R-410A", 160, 30, "Return gas")(0))
        Assert.Equal("Compressor superheat too low", Rate("ZS21KAE-TFD", "R-404A", 120, 20, "Superheat", 0)(0))
        ' This heat pump message ends with a period and the two other superheat messages do not,
        ' so the exact text is asserted.
        Assert.Equal("Compressor superheat too low.", Rate("ZH38K4E-TFD", "R-410A", 120, 30, "Return gas", 30)(0))
        Assert.Equal("Compressor superheat too low", Rate("ZF18KVE-TFD", "R-407C", 120, 20, "Return gas", 20, "vi")(0))
    End Sub

    <Fact>
    Public Sub ReadsRGSHAsTheSettingSays()
        ' With "Default", the RGSH argument of 0 still gives the rated value; return gas 65
        ' matches it because 65 minus the evaporating 20 is 45, the superheat given on the next
        ' line, while return gas 45 does not.
        Dim rated As Double = CDbl(Rate("ZS21KAE-TFD", "R-404A", 120, 20, "Default", 0)(8))
        Assert.Equal(rated, CDbl(Rate("ZS21KAE-TFD", "R-404A", 120, 20, "Return gas", 65)(8)))
        Assert.Equal(rated, CDbl(Rate("ZS21KAE-TFD", "R-404A", 120, 20, "Superheat", 45)(8)))
        Assert.NotEqual(rated, CDbl(Rate("ZS21KAE-TFD", "R-404A", 120, 20, "Return gas", 45)(8)))
    End Sub

    <Fact>
    Public Sub RatesTheCO2Models()
        Dim transcritical() As String = Com.GetTCPerf("ZTI36KCE-TFD", "60", "460", "Default", 0, 20, 95, 10, 1300).Split("|"c)
        Assert.Equal(9, transcritical.Length)
        Assert.Equal(25, CDbl(transcritical(1)))
        Assert.InRange(CDbl(transcritical(0)), 30000, 50000)
        Assert.InRange(CDbl(transcritical(8)), 40, 90)
        Dim subcritical() As String = Com.GetSubCriticalPerf("ZO34K3E-TFD", "60", "460", "Superheat", 20, -22, 14, 10, 300).Split("|"c)
        Assert.Equal(-2, CDbl(subcritical(6)))
        Assert.InRange(CDbl(subcritical(8)), 40, 90)
        Assert.True(CDbl(subcritical(7)) > 14)
        ' A model that is not CO2 finds no transcritical row, and frequency "50" finds no
        ' subcritical row.
        Assert.StartsWith("No Model Found", Com.GetTCPerf("ZS21KAE-TFD", "60", "460", "Default", 0, 20, 95, 10, 1300))
        Assert.StartsWith("No Model Found", Com.GetSubCriticalPerf("ZO34K3E-TFD", "50", "460", "Default", 0, -22, 14, 10, 300))
    End Sub

    ''' <summary>
    ''' The rated return gas, here 40, is read when the row has no ambient.
    ''' </summary>
    <Fact>
    Public Sub ReadsTheRatedReturnGasOfARowWithoutAnAmbient()
        Dim results As New List(Of String)
        For Each change As String In {"", ", RT_Ambient = NULL"}
            Dim folder As String = MakeFolder()
            ' RT_ReturnGasTemp is set to 40 on every rating row, and on the second pass RT_Ambient
            ' is also cleared, in a fresh copy each time.
            clsDataAccessLayer.ExecuteNonQuery(Jet(folder, "P"), CommandType.Text, "UPDATE dbo_Rating SET RT_ReturnGasTemp = 40" & change)
            ' Only this instance points elsewhere; the constructor of the next test's instance
            ' resets the folder.
            Com.setWorkingDir(folder)
            results.Add(Rate("ZS21KAE-TFD", "R-404A", 120, 20, "Return gas")(8) & Com.GetTCPerf("ZTI36KCE-TFD", "60", "460", "Default", 0, 20, 95, 10, 1300) & Com.GetSubCriticalPerf("ZO34K3E-TFD", "60", "460", "Default", 0, -22, 14, 10, 300))
        Next
        ' Equal joined strings from the standard, transcritical and subcritical calls show that
        ' all three read the same return gas with or without an ambient.
        Assert.Equal(results(0), results(1))
    End Sub

    <Fact>
    Public Sub ComputesThePublicHelpersAfterARating()
        ' The rating runs first on the same Com, and the helper calls follow it.
        Rate("ZF18KVE-TFD", "R-407C", 120, 20, injection:="vi")
        Dim dew() As String = Com.CalcDewPtCondEvapTemp(120, 20, 0, False).Split("|"c)
        Assert.InRange(CDbl(dew(0)), 20.5, 24.5)
        Assert.Equal(125, CDbl(dew(1)))
        Dim parts() As Double = Com.CalculateCondenserHeatRejection_VI("407C", 20, 120, 65, 600, 0, 0, 10, 10, 100, 40000, 5000)
        ' The parts must add up to 40000 + 5000 × 3.413 = 57065, compared to 0 decimal places.
        Assert.Equal(40000 + 5000 * 3.413, parts.Sum(), 0)
        Assert.All(parts, Sub(part) Assert.True(part > 0))
        ' Each value is a share of 100000: 20000 is 20, 70000 is 70 and 10000 is 10.
        Assert.Equal({20.0, 70.0, 10.0}, Com.CalcHeatRejecPercentage(20000, 70000, 10000, 100000))
        Assert.InRange(Com.calcCO2DischargeTemp(20, 45, 6000, 571, 1300), 150, 300)
        Assert.InRange(Com.calcCO2SubcriticalDischargeTemp(-22, 14, 0, 60), 14, 200)
    End Sub
End Class

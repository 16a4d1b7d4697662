' STAND-IN: this is not the performance engine PerfdllNet.dll, which can't be had here. It keeps
' only the members that PSSManager calls and computes each answer from its inputs with a plain
' refrigerant model: a saturation line ln P = A - B / (T + 459.67) for the dew point, a fixed glide
' between bubble and dew, constant specific heats of liquid and vapour. Units are °F, psia, Btu/lb
' and Btu/lb·°R.

''' <summary>
''' Refrigerant properties, template selection and the compressor ratings.
''' </summary>
Public Class clsPerfdll

    ' A, B, glide, liquid cp, latent heat at -40 °F and vapour cp of each refrigerant that the data
    ' uses; the latent heat falls with temperature as the two specific heats differ.
    Private Shared ReadOnly Refrigerants As New Dictionary(Of String, Double()) From {
        {"404A", {13.137, 4262, 0, 0.36, 88, 0.14}},
        {"407C", {13.384, 4496, 10, 0.34, 103, 0.16}},
        {"410A", {13.427, 4266, 0, 0.4, 116, 0.18}},
        {"744", {13.49, 3571.6, 0, 0.6, 137, 0.2}}}

    Private Const Rankine As Double = 459.67
    Private Current As Double()
    Private DataPath As String

    Public UseNewSITEquation As Boolean
    ''' <summary>
    ''' The bubble-point temperature found by the last LiquidTemp call.
    ''' </summary>
    Public BPT As Double

    Public Sub SetPath(ByVal folder As String)
        DataPath = folder
    End Sub

    Public Function InitializeRefProps_Standard(ByVal refrigerant As String) As Boolean
        Dim known As Boolean = Refrigerants.ContainsKey(RefrigerantKey(refrigerant))
        If known Then Current = Refrigerants(RefrigerantKey(refrigerant))
        Return known
    End Function

    ''' <summary>
    ''' "R-404A", "R404A" and "404A" are one refrigerant.
    ''' </summary>
    Private Shared Function RefrigerantKey(ByVal refrigerant As String) As String
        Return refrigerant.ToUpper.Replace("-", "").TrimStart("R"c)
    End Function

    ''' <summary>
    ''' The constants of the named refrigerant, which becomes the current one; "" names the current.
    ''' </summary>
    Private Function Props(ByVal refrigerant As String) As Double()
        If refrigerant <> "" AndAlso Not InitializeRefProps_Standard(refrigerant) Then Throw New ArgumentException("Unknown refrigerant " & refrigerant)
        If Current Is Nothing Then Throw New InvalidOperationException("No refrigerant is set")
        Return Current
    End Function

#Region "Properties"

    Public Function P_Dew_(ByVal refrigerant As String, ByVal T As Double) As Double
        Dim c() As Double = Props(refrigerant)
        Return Math.Exp(c(0) - c(1) / (T + Rankine))
    End Function

    Public Function T_Dew_(ByVal refrigerant As String, ByVal P As Double) As Double
        Dim c() As Double = Props(refrigerant)
        Return c(1) / (c(0) - Math.Log(P)) - Rankine
    End Function

    Public Function P_Bubble_(ByVal refrigerant As String, ByVal T As Double) As Double
        Return P_Dew_(refrigerant, T + Props(refrigerant)(2))
    End Function

    ''' <summary>
    ''' Sets BPT to the bubble temperature at the dew pressure of Tc and returns BPT - subcooling.
    ''' </summary>
    Public Function LiquidTemp(ByVal Tc As Double, ByVal Te As Double, ByVal subcooling As Double, ByVal refrigerant As String) As Double
        BPT = Tc - Props(refrigerant)(2)
        Return BPT - subcooling
    End Function

    ''' <summary>
    ''' Saturated liquid, zero at -40 °F.
    ''' </summary>
    Public Function Enthalpy_L_(ByVal refrigerant As String, ByVal T As Double) As Double
        Return Props(refrigerant)(3) * (T + 40)
    End Function

    Private Function VapourEnthalpy(ByVal T As Double) As Double
        Return Current(4) + Current(5) * (T + 40)
    End Function

    ''' <summary>
    ''' The saturated state at P: 1 for liquid, 2 for vapour; dh receives the latent heat.
    ''' </summary>
    Public Sub ThermalQty(ByVal refrigerant As String, ByVal P As Double, ByVal phase As Integer, ByRef h As Double, ByRef dh As Double, ByRef s As Double)
        Dim c() As Double = Props(refrigerant)
        Dim Td As Double = T_Dew_("", P)
        Dim hf As Double = Enthalpy_L_("", Td - c(2))
        ' Ideal-gas vapour at the dew point, its gas constant from the saturation line.
        Dim sg As Double = c(5) * Math.Log((Td + Rankine) / Rankine) - c(4) / c(1) * Math.Log(P / 14.696)
        dh = VapourEnthalpy(Td) - hf
        If phase = 1 Then
            h = hf
            s = sg - dh / (Td - c(2) / 2 + Rankine)
        Else
            h = VapourEnthalpy(Td)
            s = sg
        End If
    End Sub

    ''' <summary>
    ''' Liquid below the bubble point, vapour above the dew point, linear in between.
    ''' </summary>
    Public Function E_tp(ByVal T As Double, ByVal P As Double, ByVal refrigerant As String) As Double
        Dim c() As Double = Props(refrigerant)
        Dim Td As Double = T_Dew_("", P)
        If T >= Td Then Return VapourEnthalpy(T)
        If T <= Td - c(2) Then Return Enthalpy_L_("", T)
        Dim hf As Double = Enthalpy_L_("", Td - c(2))
        Return hf + (VapourEnthalpy(Td) - hf) * (T - Td + c(2)) / c(2)
    End Function

    Public Function Enthalpy_V_(ByVal refrigerant As String, ByVal T As Double, ByVal P As Double) As Double
        Return E_tp(T, P, refrigerant)
    End Function

    ''' <summary>
    ''' The temperature at P with enthalpy h, the inverse of E_tp; factor receives the specific
    ''' heat there.
    ''' </summary>
    Public Function T_pe(ByVal P As Double, ByVal h As Double, ByVal refrigerant As String, Optional ByRef factor As Double = 0) As Double
        Dim c() As Double = Props(refrigerant)
        Dim hf, dh, s As Double
        ThermalQty("", P, 1, hf, dh, s)
        If h >= hf + dh Then
            factor = c(5)
            Return (h - c(4)) / c(5) - 40
        ElseIf h <= hf Then
            factor = c(3)
            Return h / c(3) - 40
        End If
        factor = If(c(2) > 0, dh / c(2), Double.PositiveInfinity)
        Return T_Dew_("", P) - c(2) + c(2) * (h - hf) / dh
    End Function

    ''' <summary>
    ''' The entropy at P with enthalpy h; in the two-phase region it is linear in h.
    ''' </summary>
    Private Function S_ph(ByVal P As Double, ByVal h As Double) As Double
        Dim hf, dh, sf, hg, sg As Double
        ThermalQty("", P, 1, hf, dh, sf)
        ThermalQty("", P, 2, hg, dh, sg)
        If h >= hg Then Return sg + Current(5) * Math.Log((T_pe(P, h, "") + Rankine) / (T_Dew_("", P) + Rankine))
        If h <= hf Then Return sf + Current(3) * Math.Log((T_pe(P, h, "") + Rankine) / (T_pe(P, hf, "") + Rankine))
        Return sf + (sg - sf) * (h - hf) / dh
    End Function

    Public Function S_tp(ByVal T As Double, ByVal P As Double, ByVal refrigerant As String) As Double
        Return S_ph(P, E_tp(T, P, refrigerant))
    End Function

    Public Function Entropy_V_(ByVal refrigerant As String, ByVal T As Double, ByVal P As Double) As Double
        Return S_tp(T, P, refrigerant)
    End Function

    ''' <summary>
    ''' The enthalpy at P where the entropy is s: the inverse of S_tp.
    ''' </summary>
    Public Function E_ps(ByVal P As Double, ByVal s As Double, ByVal refrigerant As String) As Double
        Props(refrigerant)
        Dim hf, dh, sf, hg, sg As Double
        ThermalQty("", P, 1, hf, dh, sf)
        ThermalQty("", P, 2, hg, dh, sg)
        If s >= sg Then Return VapourEnthalpy((T_Dew_("", P) + Rankine) * Math.Exp((s - sg) / Current(5)) - Rankine)
        If s >= sf Then Return hf + dh * (s - sf) / (sg - sf)
        Return Enthalpy_L_("", (T_pe(P, hf, "") + Rankine) * Math.Exp((s - sf) / Current(3)) - Rankine)
    End Function

#End Region

#Region "Templates"

    ''' <summary>
    ''' The voltage text in "V-phase-frequency" form, from the last character of the voltage code.
    ''' </summary>
    Public Function DetermineVoltageValue(ByVal code As String, ByVal frequency As Double, ByVal phase As Double, ByVal prodType As String) As String
        Dim voltage As String
        Select Case Right(code, 1).ToUpper
            Case "5"
                voltage = If(frequency = 50, "200/220", "208/230")
            Case "D"
                voltage = If(frequency = 50, "380/420", "460")
            Case "E"
                voltage = If(frequency = 50, "500", "575")
            Case Else
                voltage = "NA"
        End Select
        Return voltage & "-" & phase & "-" & frequency
    End Function

    ''' <summary>
    ''' "|template|refrigerant attribute|scroll attribute|voltage and code|" for the rating's own
    ''' template, or "|0|0|0|0|" when it has none.
    ''' </summary>
    Public Function SelectTemplateFromDB(ByVal application As String, ByVal prodType As String, ByVal refrigerant As String, ByVal model As String, ByVal booster As String, ByVal demCool As String, ByVal twoStgwSC As String, ByVal twoStg As String, ByVal apprVoltageCodes As String, ByVal phase As String, ByVal testedVolts As Double, ByVal frequency As Double, ByVal modelSuffix As String, ByVal rtTemplate As String) As String
        If rtTemplate.Trim = "" Then Return "|0|0|0|0|"
        Return "|" & rtTemplate.Trim & "|R-" & RefrigerantKey(refrigerant) & "|" & If(prodType.ToUpper = "Z", "Scroll", "Reciprocating") & "|" & DetermineVoltageValue(modelSuffix, frequency, phase, prodType) & " " & modelSuffix & "|"
    End Function

    ''' <summary>
    ''' As SelectTemplateFromDB, with a template made of application, product type and refrigerant.
    ''' </summary>
    Public Function SelectTemplate(ByVal application As String, ByVal prodType As String, ByVal refrigerant As String, ByVal model As String, ByVal booster As String, ByVal demCool As String, ByVal twoStgwSC As String, ByVal twoStg As String, ByVal apprVoltageCodes As String, ByVal phase As String, ByVal testedVolts As Double, ByVal frequency As Double, ByVal modelSuffix As String, ByVal rtTemplate As String) As String
        Return SelectTemplateFromDB(application, prodType, refrigerant, model, booster, demCool, twoStgwSC, twoStg, apprVoltageCodes, phase, testedVolts, frequency, modelSuffix, application & "_" & prodType & "_" & RefrigerantKey(refrigerant))
    End Function

#End Region

#Region "Ratings"

    ''' <summary>
    ''' X = c0 + c1·S + c2·D + c3·S² + c4·S·D + c5·D² + c6·S³ + c7·D·S² + c8·S·D² + c9·D³ from
    ''' "|c0|…|c9|"; an empty slot is 0.
    ''' </summary>
    Private Shared Function Poly(ByVal coefficients As String, ByVal S As Double, ByVal D As Double) As Double
        Dim c(9) As Double
        Dim items() As String = coefficients.Split("|"c)
        For i As Integer = 0 To 9
            If items(i + 1).Trim <> "" Then c(i) = CDbl(items(i + 1))
        Next
        Return c(0) + c(1) * S + c(2) * D + c(3) * S ^ 2 + c(4) * S * D + c(5) * D ^ 2 + c(6) * S ^ 3 + c(7) * D * S ^ 2 + c(8) * S * D ^ 2 + c(9) * D ^ 3
    End Function

    ''' <summary>
    ''' Whether (Te, Tc) lies in the polygon "|1;Te;Tc;type|2;…|"; a string without points gives
    ''' whenEmpty.
    ''' </summary>
    Private Shared Function InPolygon(ByVal polygon As String, ByVal Te As Double, ByVal Tc As Double, ByVal whenEmpty As Boolean) As Boolean
        Dim points As New List(Of Double())
        For Each item As String In polygon.Split("|"c)
            If item.Trim <> "" Then points.Add({CDbl(item.Split(";"c)(1)), CDbl(item.Split(";"c)(2))})
        Next
        If points.Count = 0 Then Return whenEmpty
        Dim inside As Boolean = False
        Dim j As Integer = points.Count - 1
        For i As Integer = 0 To points.Count - 1
            If (points(i)(1) > Tc) <> (points(j)(1) > Tc) AndAlso Te < points(i)(0) + (points(j)(0) - points(i)(0)) * (Tc - points(i)(1)) / (points(j)(1) - points(i)(1)) Then inside = Not inside
            j = i
        Next
        Return inside
    End Function

    ''' <summary>
    ''' The return gas of the rating's own test: the rated superheat over Te when ConstSuperHeat
    ''' starts with Y, else the rated return gas.
    ''' </summary>
    Private Shared Function RatedReturnGas(ByVal Te As Double, ByVal RG_File As Double, ByVal SH_File As Double, ByVal ConstSuperHeat As String) As Double
        Return If(ConstSuperHeat.Trim.ToUpper.StartsWith("Y"), Te + SH_File, RG_File)
    End Function

    ''' <summary>
    ''' The asked return gas: RGSH is the return gas in mode "RG" and the superheat in mode "SH";
    ''' mode "Y" keeps the rated one.
    ''' </summary>
    Private Shared Function ReturnGas(ByVal Te As Double, ByVal RGSH As Double, ByVal mode As String, ByVal RG_File As Double, ByVal SH_File As Double, ByVal ConstSuperHeat As String) As Double
        Select Case mode.ToUpper
            Case "RG"
                Return RGSH
            Case "SH"
                Return Te + RGSH
        End Select
        Return RatedReturnGas(Te, RG_File, SH_File, ConstSuperHeat)
    End Function

    ''' <summary>
    ''' The reason why the point can't be rated, or "".
    ''' </summary>
    Private Shared Function Refusal(ByVal Te As Double, ByVal Tc As Double, ByVal RG As Double, ByVal envelope As String) As String
        If RG <= Te Then Return "Compressor superheat too low"
        If Not InPolygon(envelope, Te, Tc, True) Then Return "Conditions outside the operating envelope"
        Return ""
    End Function

    ''' <summary>
    ''' Capacity, power, current, mass flow and suction enthalpy at Te, Tc, return gas RG and liquid
    ''' temperature liquid: the polynomials, with capacity and mass flow moved from the rated return
    ''' gas and subcooling by the vapour density ratio and the enthalpy-difference ratio.
    ''' </summary>
    Private Function Rate(ByVal Te As Double, ByVal Tc As Double, ByVal RG As Double, ByVal liquid As Double, ByVal SC_File As Double, ByVal RG_File As Double, ByVal SH_File As Double, ByVal ConstSuperHeat As String, ByVal capacity As String, ByVal power As String, ByVal current As String, ByVal massFlow As String) As Double()
        Dim Pe As Double = P_Dew_("", Te)
        Dim ratedRG As Double = RatedReturnGas(Te, RG_File, SH_File, ConstSuperHeat)
        Dim density As Double = (ratedRG + Rankine) / (RG + Rankine)
        Dim ratedLiquid As Double = LiquidTemp(Tc, Te, SC_File, "")
        Dim suction As Double = E_tp(RG, Pe, "")
        Dim enthalpyRatio As Double = (suction - Enthalpy_L_("", liquid)) / (E_tp(ratedRG, Pe, "") - Enthalpy_L_("", ratedLiquid))
        Return {Poly(capacity, Te, Tc) * density * enthalpyRatio, Poly(power, Te, Tc), Poly(current, Te, Tc), Poly(massFlow, Te, Tc) * density, suction}
    End Function

    ''' <summary>
    ''' The discharge temperature when the power heats the gas: enthalpy h of mass flow m plus
    ''' 3.412 Btu/h per W, at the dew pressure of Tc.
    ''' </summary>
    Private Function DischargeTemp(ByVal Tc As Double, ByVal h As Double, ByVal m As Double, ByVal power As Double) As Double
        Return T_pe(P_Dew_("", Tc), h + power * 3.412 / m, "")
    End Function

    Private Shared Function Line(ByVal ParamArray fields() As Object) As String
        Return String.Join("|", fields.Select(Function(f) If(TypeOf f Is Double, Math.Round(CDbl(f), 2).ToString, f.ToString)))
    End Function

    ''' <summary>
    ''' Standard rating: Te|Tc|capacity Btu/h|power W|current A|mass flow lb/h|capacity/power|
    ''' heat-rejection ratio|return gas|liquid temperature|message|discharge °F. A point that can't
    ''' be rated has fields 2 to 7 at 0 and the reason in the message.
    ''' </summary>
    Public Function PerfVals(ByVal Te As Double, ByVal Tc As Double, ByVal refrigerant As String, ByVal RGSH As Double, ByVal subcooling As Double, ByVal mode As String, ByVal IsR407C As Boolean, ByVal MidDew As String, ByVal UseVoltCode As String, ByVal frequency As Double, ByVal SC_File As Double, ByVal RG_File As Double, ByVal SH_File As Double, ByVal ConstSuperHeat As String, ByVal capacityCoeff As String, ByVal powerCoeff As String, ByVal currentCoeff As String, ByVal massFlowCoeff As String, ByVal testedVolts As Double, ByVal phase As Double, ByVal prodType As String, ByVal CFH As String, ByVal envelope As String, ByVal restriction As String, ByVal restrictionNotes As String, ByVal metric As Boolean, ByVal evapSuperheat As String, ByVal capacityUnit As String, ByVal massFlowUnit As String, ByVal roundingMethod As Integer, ByVal extra As String) As String
        Dim RG As Double = ReturnGas(Te, RGSH, mode, RG_File, SH_File, ConstSuperHeat)
        Dim reason As String = Refusal(Te, Tc, RG, envelope)
        If reason <> "" Then Return Line(Te, Tc, 0, 0, 0, 0, 0, 0, RG, 0, reason, 0)
        Dim liquid As Double = LiquidTemp(Tc, Te, subcooling, refrigerant)
        Dim r() As Double = Rate(Te, Tc, RG, liquid, SC_File, RG_File, SH_File, ConstSuperHeat, capacityCoeff, powerCoeff, currentCoeff, massFlowCoeff)
        Dim message As String = If(InPolygon(restriction, Te, Tc, False), restrictionNotes, "")
        Return Line(Te, Tc, r(0), r(1), r(2), r(3), r(0) / r(1), (r(0) + 3.413 * r(1)) / r(0), RG, liquid, message, DischargeTemp(Tc, r(4), r(3), r(1)))
    End Function

    ''' <summary>
    ''' Heat-pump rating, with the fields of PerfVals.
    ''' </summary>
    Public Function PerfValsG(ByVal Te As Double, ByVal Tc As Double, ByVal refrigerant As String, ByVal RGSH As Double, ByVal subcooling As Double, ByVal mode As String, ByVal IsR407C As Boolean, ByVal MidDew As String, ByVal UseVoltCode As String, ByVal frequency As Double, ByVal SC_File As Double, ByVal RG_File As Double, ByVal SH_File As Double, ByVal ConstSuperHeat As String, ByVal capacityCoeff As String, ByVal powerCoeff As String, ByVal currentCoeff As String, ByVal massFlowCoeff As String, ByVal testedVolts As Double, ByVal phase As Double, ByVal prodType As String, ByVal CFH As String, ByVal envelope As String, ByVal restriction As String, ByVal restrictionNotes As String, ByVal metric As Boolean, ByVal superheat As Double, ByVal capacityUnit As String, ByVal massFlowUnit As String, ByVal roundingMethod As Integer) As String
        Return PerfVals(Te, Tc, refrigerant, RGSH, subcooling, mode, IsR407C, MidDew, UseVoltCode, frequency, SC_File, RG_File, SH_File, ConstSuperHeat, capacityCoeff, powerCoeff, currentCoeff, massFlowCoeff, testedVolts, phase, prodType, CFH, envelope, restriction, restrictionNotes, metric, CStr(superheat), capacityUnit, massFlowUnit, roundingMethod, "")
    End Function

    ''' <summary>
    ''' Vapour-injection rating: Te|Tc|capacity|power|current|mass flow|capacity/power|economizer
    ''' temperature difference|return gas|liquid temperature|injection mass flow lb/h|economizer
    ''' subcooling|injection pressure psig|power without injection|condenser liquid temperature|
    ''' economizer superheat|economizer subcooling|message|discharge °F|saturated economizer
    ''' temperature. The vapour coefficients give that temperature; the economizer setting (Auto,
    ''' Const SC, Const Liq) decides the subcooling, with economizer the subcooling or liquid
    ''' temperature that it names.
    ''' </summary>
    Public Function PerfVals_Vapor1(ByVal Te As Double, ByVal Tc As Double, ByVal refrigerant As String, ByVal RGSH As Double, ByVal economizer As Double, ByVal mode As String, ByVal IsR407C As Boolean, ByVal MidDew As String, ByVal UseVoltCode As String, ByVal frequency As Double, ByVal SC_File As Double, ByVal RG_File As Double, ByVal SH_File As Double, ByVal ConstSuperHeat As String, ByVal capacityCoeff As String, ByVal powerCoeff As String, ByVal currentCoeff As String, ByVal massFlowCoeff As String, ByVal vapourCoeff As String, ByVal testedVolts As Double, ByVal phase As Double, ByVal prodType As String, ByVal CFH As String, ByVal envelope As String, ByVal restriction As String, ByVal condenserSubcooling As Double, ByVal economizerTD As Double, ByVal economizerSuperheat As Double, ByVal economizerSettings As String, ByVal injection As Boolean, ByVal econBaseRRNo As String, ByVal metric As Boolean, ByVal evapSuperheat As String, ByVal capacityUnit As String, ByVal massFlowUnit As String, ByVal roundingMethod As Integer, ByVal model As String) As String
        Dim RG As Double = ReturnGas(Te, RGSH, mode, RG_File, SH_File, ConstSuperHeat)
        Dim reason As String = Refusal(Te, Tc, RG, envelope)
        If reason <> "" Then Return Line(Te, Tc, 0, 0, 0, 0, 0, 0, RG, 0, 0, 0, 0, 0, 0, 0, 0, reason, 0, 0)
        Dim SIT As Double = Poly(vapourCoeff, Te, Tc)
        Dim Pinj As Double = P_Dew_(refrigerant, SIT)
        Dim condenserLiquid As Double = LiquidTemp(Tc, Te, condenserSubcooling, "")
        Dim subcooling As Double
        Select Case economizerSettings
            Case "Const SC"
                subcooling = economizer
            Case "Const Liq"
                subcooling = condenserLiquid - economizer
            Case Else
                subcooling = condenserLiquid - SIT - economizerTD
        End Select
        subcooling = Math.Max(subcooling, 0)
        Dim liquid As Double = condenserLiquid - subcooling
        Dim r() As Double = Rate(Te, Tc, RG, liquid, SC_File, RG_File, SH_File, ConstSuperHeat, capacityCoeff, powerCoeff, currentCoeff, massFlowCoeff)
        ' The injected flow takes up, from economizer saturation to its superheat, what the liquid gives off.
        Dim injectionEnthalpy As Double = E_tp(SIT + economizerSuperheat, Pinj, "")
        Dim injectionFlow As Double = r(3) * (Enthalpy_L_("", condenserLiquid) - Enthalpy_L_("", liquid)) / (injectionEnthalpy - Enthalpy_L_("", condenserLiquid))
        Dim mixed As Double = (r(3) * r(4) + injectionFlow * injectionEnthalpy) / (r(3) + injectionFlow)
        Dim message As String = If(InPolygon(restriction, Te, Tc, False), "Conditions inside a restricted area", "")
        Return Line(Te, Tc, r(0), r(1), r(2), r(3), r(0) / r(1), liquid - SIT, RG, liquid, injectionFlow, subcooling, Pinj - 14.696, r(1) * r(3) / (r(3) + injectionFlow),
                    condenserLiquid, economizerSuperheat, subcooling, message, DischargeTemp(Tc, mixed, r(3) + injectionFlow, r(1)), SIT)
    End Function

    ''' <summary>
    ''' CO2 rating from the power, current and mass-flow polynomials of Te and of the condensing
    ''' temperature (subcritical) or the dew temperature of the gas-cooler pressure (transcritical):
    ''' Te|that temperature|capacity|power|current|mass flow|capacity/power|isentropic efficiency
    ''' %|discharge pressure psia|message|superheat|return gas. Capacity is the mass flow times the
    ''' enthalpy rise from the gas-cooler or condenser outlet to the suction.
    ''' </summary>
    Public Function PerfVals_CO2(ByVal testedVolts As Double, ByVal frequency As Double, ByVal UseVoltCode As String, ByVal phase As Double, ByVal prodType As String, ByVal RG_File As Double, ByVal SH_File As Double, ByVal ConstSuperHeat As String, ByVal Te As Double, ByVal outlet As Double, ByVal superheat As Double, ByVal RG As Double, ByVal condensingPressure As Double, ByVal powerCoeff As String, ByVal currentCoeff As String, ByVal massFlowCoeff As String, ByVal evapSuperheat As Double, ByVal envelope As String, ByVal restriction As String, ByVal transcritical As Boolean, ByVal dischargePressure As Double, ByVal metric As Boolean, ByVal capacityUnit As String, ByVal massFlowUnit As String, ByVal extra As Boolean) As String
        Dim Pe As Double = P_Dew_("R744", Te)
        Dim Pd As Double = If(transcritical, dischargePressure, P_Dew_("", outlet))
        Dim D As Double = T_Dew_("", Pd)
        Dim reason As String = Refusal(Te, D, RG, envelope)
        If reason <> "" Then Return Line(Te, D, 0, 0, 0, 0, 0, 0, Pd, reason, RG - Te, RG)
        Dim m As Double = Poly(massFlowCoeff, Te, D) * (RatedReturnGas(Te, RG_File, SH_File, ConstSuperHeat) + Rankine) / (RG + Rankine)
        Dim power As Double = Poly(powerCoeff, Te, D)
        Dim suction As Double = E_tp(RG, Pe, "")
        Dim capacity As Double = m * (suction - Enthalpy_L_("", outlet))
        Dim efficiency As Double = 100 * m * (E_ps(Pd, S_tp(RG, Pe, ""), "") - suction) / (power * 3.412)
        Return Line(Te, D, capacity, power, Poly(currentCoeff, Te, D), m, capacity / power, efficiency, Pd, If(InPolygon(restriction, Te, D, False), "Conditions inside a restricted area", ""), RG - Te, RG)
    End Function

#End Region

End Class

' Estimates compressor discharge temperatures, splits condenser heat rejection into three parts
' and finds dew-point temperatures from mid-point temperatures, all through the property routines
' on objPerf. The dual-unit discharge method reads one rating row to choose a path, hands some
' hermetic models to the hermetic method, and returns text that is either a one-decimal number or
' a marker. The heat rejection method builds three flow-times-enthalpy-drop parts, turns them into
' percentages with CalcHeatRejecPercentage, and then shares the sum of capacity and scaled power
' among them. The dew-point method runs a halving search on the condensing side, then passes a
' liquid enthalpy to CalculateEvapDewPtTemp for the evaporating side. Several steps read
' objPerf.BPT right after a LiquidTemp call, so those two calls must stay in that order.
Partial Public Class PSSManagerCom

    ''' <summary>
    ''' Returns text: "NA" when the rating type is not handled or the result is not more than 10
    ''' above the condensing temperature, "N/A" on any exception, and otherwise a number with one
    ''' decimal. Temperatures are °F and flows lb/h unless isMetric is set.
    ''' </summary>
    Private Function CalcDischargeTemp_DualUnitSupport(ByVal strRefrigerant As String, ByVal dblEvapTemp As Double, _
                                                       ByVal dblCondTemp As Double, ByVal dblRG As Double, ByVal dblSubcooling As Double, ByVal dblRefrigerantMassFlowRate As Double, _
                                                       ByVal intCapacity As Double, ByVal intPower As Double, ByVal strRatingRefNo As String, Optional ByVal isMetric As Boolean = False, Optional ByVal IsEVI As Boolean = False, Optional ByVal dblSET As Double = 0, Optional ByVal dblCondenserExitSubcooling As Double = 0, Optional ByVal dblInjectionFlowRate As Double = 0, Optional ByVal dblInjectionPressure As Double = 0) As String
        Try
            Dim strProductType, strAmbient, strApplication, strSQL, strDischargeTempCalc As String
            Dim dblDischargeAdjustment, dblTempDelta, dblDischargeDelta, dblEps, dblTpeFactor, dblPowerTemp, dblPowerEnthalpy As Double
            Dim dblCoeff_M0, dblCoeff_M1, dblCoeff_M2, dblCoeff_M3, dblCoeff_M4, dblCoeff_M5, dblCoeff_M6, dblCoeff_M7, dblCoeff_M8, dblCoeff_M9 As Double
            Dim dblDSH, dblDTdew, dblCondPdew, dblEvapPdew, dblMi, dblMe, dblSe, dblPressureRatio, dblEVISatTemp As Double
            Dim dtbResult As New DataTable
            ' "NA" stays as the result on every path that returns before a value is computed.
            strDischargeTempCalc = "NA"
            ' Dashes are removed so that a name such as "R-404A" reaches objPerf as "R404A".
            strRefrigerant = strRefrigerant.Replace("-", "")
            strSQL = "SELECT RT_ProdType,RT_Ambient,RT_Application,RT_Model FROM dbo_rating where rt_RatingRefNo = '" & Replace(strRatingRefNo, "'", "''") & "' "
            ' If no rating row matches, Rows(0) throws and the Catch returns "N/A".
            dtbResult = clsDataAccessLayer.GetDatatable(ConnectionStringCPSEC, CommandType.Text, strSQL)
            strProductType = dtbResult.Rows(0).Item("RT_ProdType").ToString
            ' The ambient defaults to 95 when the column is null or empty. It is kept as text and
            ' read later with CDbl, so a non-numeric value ends in "N/A".
            strAmbient = IIf(IsDBNull(dtbResult.Rows(0).Item("rt_Ambient")), 95, IIf(dtbResult.Rows(0).Item("rt_Ambient").ToString = "", 95, dtbResult.Rows(0).Item("rt_Ambient").ToString))
            strApplication = dtbResult.Rows(0).Item("RT_Application").ToString
            'VCO - 3924
            If strProductType.ToLower = "h" And (dtbResult.Rows(0).Item("RT_Model").ToString.ToLower.StartsWith("cr") Or dtbResult.Rows(0).Item("RT_Model").ToString.ToLower.StartsWith("cs") Or dtbResult.Rows(0).Item("RT_Model").ToString.ToLower.StartsWith("cf") Or dtbResult.Rows(0).Item("RT_Model").ToString.ToLower.StartsWith("cp")) Then
                ' Type "h" with a model starting cr, cs, cf or cp, in any case, goes to the
                ' hermetic method. The inputs are passed unconverted because that method does its
                ' own metric conversion.
                strDischargeTempCalc = CalcDischargeTemp_Hermetic(strRefrigerant, dblEvapTemp, dblCondTemp, dblRG, dblRefrigerantMassFlowRate, intPower, isMetric)
                Return strDischargeTempCalc
            ElseIf strProductType.ToLower = "h" And Not (dtbResult.Rows(0).Item("RT_Model").ToString.ToLower.StartsWith("cr") Or dtbResult.Rows(0).Item("RT_Model").ToString.ToLower.StartsWith("cs") Or dtbResult.Rows(0).Item("RT_Model").ToString.ToLower.StartsWith("cf") Or dtbResult.Rows(0).Item("RT_Model").ToString.ToLower.StartsWith("cp")) Then
                ' Any other "h" model returns "NA" without a calculation.
                Return strDischargeTempCalc
            End If
            '' Coeff. for Dual Inverter Condensing Units
            '----- Capacity
            dblCoeff_M0 = 7.7626506
            dblCoeff_M1 = -0.0024886
            dblCoeff_M2 = 0.0004406
            dblCoeff_M3 = 0.0764987
            dblCoeff_M4 = 0.0027517
            dblCoeff_M5 = 0.0161853
            dblCoeff_M6 = -0.0097354
            dblCoeff_M7 = -0.463943
            dblCoeff_M8 = 0.3032435
            dblCoeff_M9 = -0.5724302
            dblDischargeAdjustment = 0
            dblTempDelta = 0
            dblDischargeDelta = 0
            dblEps = 0

            ' Only product types "z" and "d" go past this point.
            If strProductType.ToLower <> "z" AndAlso strProductType.ToLower <> "d" Then
                Return strDischargeTempCalc
            End If

            ' Everything below works in imperial units. Subcooling is a difference, so it goes
            ' through Kelvin_To_Fahrenheit and not the Celsius conversion.
            If isMetric Then
                dblEvapTemp = UnitConversion.UnitConvert(dblEvapTemp, UConversion.Celcius_To_Fahrenheit, 0)
                dblCondTemp = UnitConversion.UnitConvert(dblCondTemp, UConversion.Celcius_To_Fahrenheit, 0)
                dblRG = UnitConversion.UnitConvert(dblRG, UConversion.Celcius_To_Fahrenheit, 0)
                dblSET = UnitConversion.UnitConvert(dblSET, UConversion.Celcius_To_Fahrenheit, 0)
                dblInjectionPressure = UnitConversion.UnitConvert(dblInjectionPressure, UConversion.Bar_To_Psi, 0)
                dblRefrigerantMassFlowRate = UnitConversion.UnitConvert(dblRefrigerantMassFlowRate, UConversion.KGH_To_LBH, 0)
                dblInjectionFlowRate = UnitConversion.UnitConvert(dblInjectionFlowRate, UConversion.KGH_To_LBH, 0)
                dblCondenserExitSubcooling = UnitConversion.UnitConvert(dblCondenserExitSubcooling, UConversion.Kelvin_To_Fahrenheit, 0)
            End If

            'Entering Temp @ the Compressor (Evap Exit)
            dblEvapPdew = Format(objPerf.P_Dew_(strRefrigerant, dblEvapTemp), "0.000")
            ' dblPressureRatio below is the condensing dew pressure over the evaporating one.
            dblCondPdew = Format(objPerf.P_Dew_(strRefrigerant, dblCondTemp), "0.00")
            'Enthalpy @ Evap Dew & Enthalpy @ Cond Dew
            dblMi = Format(objPerf.E_tp(dblRG, dblEvapPdew, strRefrigerant), "0.00")
            ' EVI mixes the suction stream with an injection stream before the compression heat is
            ' applied.
            If IsEVI Then
                ' The injection state temperature is dblSET plus the condenser exit subcooling. It
                ' is paired with the injection pressure in E_tp.
                dblEVISatTemp = dblSET + dblCondenserExitSubcooling
                dblMe = Format(objPerf.E_tp(dblEVISatTemp, dblInjectionPressure, strRefrigerant), "0.00")
                ' Flow-weighted mix of power and both stream enthalpies. With power 1000, flows
                ' 300 and 100, Mi 110 and Me 40, the result is (3412 + 33000 + 4000) / 400 =
                ' 101.03.
                dblPowerEnthalpy = Format(((intPower * 3.412 + dblRefrigerantMassFlowRate * dblMi + dblInjectionFlowRate * dblMe) / (dblRefrigerantMassFlowRate + dblInjectionFlowRate)), "0.00")
                ' T_pe gives the temperature at the condensing dew pressure for that mixed
                ' enthalpy.
                dblPowerTemp = Format(objPerf.T_pe(dblCondPdew, dblPowerEnthalpy, strRefrigerant, 0), "0.00")
                'VCO - 2155 - calculating DSH through static head
                dblDSH = Format((CDbl(strAmbient) - dblRG) * ((dblRefrigerantMassFlowRate / 100) ^ (-0.8)), "0.0000")
                dblDTdew = Format((dblPowerTemp - CDbl(strAmbient)) * ((dblRefrigerantMassFlowRate + dblInjectionFlowRate) / 100) ^ (-0.8), "0.0000")

                ' The ratio is taken from the rounded pressures stored above.
                dblPressureRatio = Format((dblCondPdew / dblEvapPdew), "0.0000")
                'VCO - 3921
                dblDischargeAdjustment = dblCoeff_M0 + (dblCoeff_M1 * dblDSH ^ 2) + (dblCoeff_M2 * dblDTdew ^ 2) + (dblCoeff_M3 * dblPressureRatio ^ 2) + (dblCoeff_M4 * (dblDSH * dblDTdew)) + (dblCoeff_M5 * (dblDSH * dblPressureRatio)) + (dblCoeff_M6 * (dblDTdew * dblPressureRatio)) + (dblCoeff_M7 * dblDSH) + (dblCoeff_M8 * dblDTdew) + (dblCoeff_M9 * dblPressureRatio)
                'end vco - 2155
                strDischargeTempCalc = CInt(dblPowerTemp - dblDischargeAdjustment)
            Else
                ' Single-stream form: Mi plus power per unit flow times 3.412. With Mi 110, power
                ' 3000 and flow 400, the result is 110 + 7.5 × 3.412 = 135.59.
                dblPowerEnthalpy = Format(dblMi + ((intPower / dblRefrigerantMassFlowRate) * 3.412), "0.00")
                ' Entering Liq Enthal @ the Cond Inlet
                dblSe = Format(objPerf.S_tp(dblRG, dblEvapPdew, strRefrigerant), "0.00000")
                ' The temperature at the condensing dew pressure for the power enthalpy is the
                ' base from which the adjustment is subtracted below.
                dblPowerTemp = Format(objPerf.T_pe(dblCondPdew, dblPowerEnthalpy, strRefrigerant, dblTpeFactor), "0.00")

                ' Calc. Delta from Model in Datasheet
                If strProductType.ToLower = "d" Then
                    ' Type "d" fits the same second-order surface with its own coefficients.
                    dblCoeff_M0 = 12.2610259
                    dblCoeff_M1 = 0.3409135
                    dblCoeff_M2 = 0.0020147
                    dblCoeff_M3 = 0.1370218
                    dblCoeff_M4 = -0.0489965
                    dblCoeff_M5 = -0.0804921
                    dblCoeff_M6 = -0.0081664
                    dblCoeff_M7 = -4.1955993
                    dblCoeff_M8 = 0.8759201
                    dblCoeff_M9 = -1.0445701
                    ' Both DSH and DTdew use the suction flow here, because there is no injection
                    ' stream.
                    dblDSH = Format((CDbl(strAmbient) - dblRG) * ((dblRefrigerantMassFlowRate / 100) ^ (-0.8)), "0.0000")
                    dblDTdew = Format((dblPowerTemp - CDbl(strAmbient)) * ((dblRefrigerantMassFlowRate / 100) ^ (-0.8)), "0.0000")
                    dblPressureRatio = Format((dblCondPdew / dblEvapPdew), "0.0000")
                    ' Second-order surface in x = dblDSH, y = dblDTdew, z = dblPressureRatio: M0 +
                    ' M1x² + M2y² + M3z² + M4xy + M5xz + M6yz + M7x + M8y + M9z. The EVI path uses
                    ' the same form.
                    dblDischargeAdjustment = dblCoeff_M0 + (dblCoeff_M1 * dblDSH ^ 2) + (dblCoeff_M2 * dblDTdew ^ 2) + (dblCoeff_M3 * dblPressureRatio ^ 2) + (dblCoeff_M4 * (dblDSH * dblDTdew)) + (dblCoeff_M5 * (dblDSH * dblPressureRatio)) + (dblCoeff_M6 * (dblDTdew * dblPressureRatio)) + (dblCoeff_M7 * dblDSH) + (dblCoeff_M8 * dblDTdew) + (dblCoeff_M9 * dblPressureRatio)
                    ' CInt rounds to a whole number, with .5 going to the even neighbour, before
                    ' the value is stored as text.
                    strDischargeTempCalc = CInt(dblPowerTemp - dblDischargeAdjustment)
                Else
                    ' Type "z" uses a linear correction instead. Flow^-0.8 is divided by
                    ' dblTpeFactor and rounded to 3 decimals.
                    dblDischargeAdjustment = Format(dblRefrigerantMassFlowRate ^ (-0.8) / dblTpeFactor, "0.000")
                    dblTempDelta = Format(dblPowerTemp - CDbl(strAmbient), "0.0")
                    ' For example, a temperature delta of 100 and an adjustment of 0.05 give
                    ' 2.6564 × 100 × 0.05 + 1.428 = 14.71. A power temperature of 220 then gives
                    ' CInt(205.29) = 205.
                    dblDischargeDelta = 2.6564 * dblTempDelta * dblDischargeAdjustment + 1.428
                    strDischargeTempCalc = CInt(dblPowerTemp - dblDischargeDelta)
                End If
            End If
            ' For Capacity Table
            If strDischargeTempCalc <> "NA" Then
                ' The check runs in °F, before any metric conversion. With a condensing
                ' temperature of 100, a result of 110 becomes "NA" and 111 is kept.
                If CDbl(strDischargeTempCalc) <= dblCondTemp + 10 Then
                    strDischargeTempCalc = "NA"
                    Return strDischargeTempCalc
                End If
            End If

            '' for metric
            If isMetric Then
                ' The °F result is converted back to Celsius only after the margin check.
                strDischargeTempCalc = UnitConversion.UnitConvert(strDischargeTempCalc, UConversion.Fahrenheit_To_Celcius, 0)
            End If

            ' The final text has one decimal, for example "205.0".
            strDischargeTempCalc = FormatNumber(strDischargeTempCalc, 1)
            Return strDischargeTempCalc
        Catch ex As Exception
            ' "N/A" marks a failure and differs from the "NA" used for unsupported or rejected
            ' cases.
            Return "N/A"
        End Try
    End Function

    ''' <summary>
    ''' Always uses 95 as the ambient and has no margin check. Metric mass flow is expected in kg/h,
    ''' as in the dual-unit method.
    ''' </summary>
    Private Function CalcDischargeTemp_Hermetic(ByVal strRefrigerant As String, ByVal dblEvapTemp As Double, ByVal dblCondTemp As Double, ByVal dblRG As Double, ByVal dblRefrigerantMassFlowRate As Double, ByVal intPower As Double, Optional ByVal isMetric As Boolean = False) As String
        'VCO - 3924
        Try
            Dim strDischargeTempCalc As String
            Dim dblMi, dblPowerEnthalpy, dblPowerTemp, dblCondPress, dblEvapPress, dblTpeFactor As Double
            ' Here "NA" is overwritten on every path that does not throw.
            strDischargeTempCalc = "NA"
            ' The result is computed in °F and lb/h and converted back at the end.
            If isMetric Then
                dblEvapTemp = UnitConversion.UnitConvert(dblEvapTemp, UConversion.Celcius_To_Fahrenheit, 0)
                dblCondTemp = UnitConversion.UnitConvert(dblCondTemp, UConversion.Celcius_To_Fahrenheit, 0)
                dblRG = UnitConversion.UnitConvert(dblRG, UConversion.Celcius_To_Fahrenheit, 0)
                dblRefrigerantMassFlowRate = UnitConversion.UnitConvert(dblRefrigerantMassFlowRate, UConversion.KGH_To_LBH, 0)
            End If
            'Entering Temp @ the Compressor (Evap Exit)
            dblEvapPress = Format(objPerf.P_Dew_(strRefrigerant, dblEvapTemp), "0.000")
            dblMi = Format(objPerf.E_tp(dblRG, dblEvapPress, strRefrigerant), "0.00")
            ' The power enthalpy is built the same way as the dual-unit non-EVI path: suction
            ' enthalpy plus power per unit flow times 3.412.
            dblPowerEnthalpy = Format(dblMi + ((intPower / dblRefrigerantMassFlowRate) * 3.412), "0.00")
            dblCondPress = Format(objPerf.P_Dew_(strRefrigerant, dblCondTemp), "0.00")
            ' The result is this temperature less 3.1798 × (this temperature − 95) × flow^-0.8 /
            ' dblTpeFactor, less 2.3427.
            dblPowerTemp = Format(objPerf.T_pe(dblCondPress, dblPowerEnthalpy, strRefrigerant, dblTpeFactor), "0.00")

            'VCO - 2155 - changing discharge temp formula
            'VCO - 3924
            strDischargeTempCalc = dblPowerTemp - 3.1798 * (dblPowerTemp - 95) * (dblRefrigerantMassFlowRate ^ (-0.8)) / dblTpeFactor - 2.3427
            If isMetric Then
                strDischargeTempCalc = UnitConversion.UnitConvert(strDischargeTempCalc, UConversion.Fahrenheit_To_Celcius, 0)
            End If
            strDischargeTempCalc = FormatNumber(strDischargeTempCalc, 1)
            Return strDischargeTempCalc

        Catch ex As Exception
            ' Any exception, for example from a property call, returns "N/A".
            Return "N/A"
        End Try
    End Function


    ''' <summary>
    ''' Returns three heat values that sum to capacity plus scaled power, or Nothing on any
    ''' exception. RefrigernatSplitVal is the refrigerant name without its "R" prefix; the code adds
    ''' "R" or "R-" itself.
    ''' </summary>
    Public Function CalculateCondenserHeatRejection_VI(ByVal RefrigernatSplitVal As String, ByVal Te As Double, ByVal Tc As Double, ByVal RG As Double, _
                                                        ByVal EvapExitRefrigMassFlow As Double, ByVal InjectionSideRefrigMassFlow As Double, ByVal MechorEconomizerSubcooling As Double, ByVal dblSubcooling As Double, _
                                                        ByVal dblCondSubcool As Double, ByVal liquidtemp As Double, _
                                                        ByVal CompCapacity As Double, ByVal CompPower As Double) As Double()
        Dim Enthalpy, Denthalpy, Entropy As Double
        Try
            Dim RefrigMassBtuperHr As Double
            Dim SPVol, BPTemp, LiquidTemperature, PdewEvap, PdewCond, EntryEnthalpy, SuctionEntropy, EnthalpyAftSubcool, EnthalpyAftMechSubcool, EnthalpyLiquidTemp As Double
            Dim CompPowerCDV As Double
            Dim StaticHeat(2), dblHeatRejectionVal(2), StaticPercentage(2), dblHeatRejectionPercentage(2) As Double
            Dim dblSubcoolingEnthalpy, dblEconEnthalpy, dblAuxEnthalpy As Double
            ' The total flow through the condenser is the evaporator exit flow plus the injection
            ' flow.
            RefrigMassBtuperHr = EvapExitRefrigMassFlow + InjectionSideRefrigMassFlow
            SPVol = -0.01704 * Tc + 0.0000561 * (Tc ^ 2) + 1.314
            LiquidTemperature = objPerf.LiquidTemp(Tc, Te, dblSubcooling, "R-" & RefrigernatSplitVal)
            PdewEvap = System.Math.Round(objPerf.P_Dew_("", Te), 3)
            PdewCond = System.Math.Round(objPerf.P_Dew_("", Tc), 3)
            ' BPTemp is read from objPerf.BPT right after the LiquidTemp call, the same pairing
            ' CalcDewPtCondEvapTemp relies on.
            BPTemp = System.Math.Round(objPerf.BPT, 2)
            ' E_ps pairs the suction entropy with PdewCond to give EntryEnthalpy, the start of the
            ' desuperheat part.
            SuctionEntropy = System.Math.Round(objPerf.S_tp(RG, PdewEvap, "R" & RefrigernatSplitVal), 5)
            EntryEnthalpy = System.Math.Round(objPerf.E_ps(PdewCond, SuctionEntropy, "R" & RefrigernatSplitVal), 2)
            Dim SubcoolingTemp As Double
            SubcoolingTemp = objPerf.T_Dew_("", PdewCond)
            'call from cmprecips
            objPerf.ThermalQty("R" & RefrigernatSplitVal, PdewCond, 2, Enthalpy, Denthalpy, Entropy)
            EnthalpyAftSubcool = Format(Enthalpy, "0.00")
            EnthalpyLiquidTemp = System.Math.Round(objPerf.E_tp(RG, PdewEvap, "R" & RefrigernatSplitVal), 2)
            SubcoolingTemp = objPerf.T_Dew_("", PdewCond)

            'VCO - 3921 - to calculate subcooling  pressure from BPT
            Enthalpy = objPerf.Enthalpy_L_("", BPTemp)
            EnthalpyAftMechSubcool = Format(Enthalpy, "0.000")
            'end
            Dim SubCoolTemp As Double
            ' InputData.EVIFlag chooses which subcooling sets the liquid temperature. For example,
            ' a BPTemp of 105 with subcooling 10 gives 95.
            If InputData.EVIFlag = False Then
                SubCoolTemp = BPTemp - dblSubcooling
            Else
                SubCoolTemp = BPTemp - dblCondSubcool
            End If

            ' P_Bubble_ returns a pressure even though it is stored in SubcoolingTemp. ThermalQty
            ' mode 1 at that pressure gives the subcooled liquid enthalpy.
            SubcoolingTemp = objPerf.P_Bubble_("", SubCoolTemp)
            ' get the enthalpy of the subcooling for userinput heat rejection value

            objPerf.ThermalQty("R" & RefrigernatSplitVal, SubcoolingTemp, 1, Enthalpy, Denthalpy, Entropy)
            dblSubcoolingEnthalpy = Format(Enthalpy, "0.000")

            If InputData.EVIFlag = False Then

                'for economizer

                SubCoolTemp = SubCoolTemp - MechorEconomizerSubcooling
                SubcoolingTemp = objPerf.P_Bubble_("", SubCoolTemp)
                objPerf.ThermalQty("R" & RefrigernatSplitVal, SubcoolingTemp, 1, Enthalpy, Denthalpy, Entropy)
                dblEconEnthalpy = Format(Enthalpy, "0.000")
            Else
                ' for aux subcooling


                SubcoolingTemp = objPerf.P_Bubble_("", liquidtemp)
                objPerf.ThermalQty("R" & RefrigernatSplitVal, SubcoolingTemp, 1, Enthalpy, Denthalpy, Entropy)
                dblAuxEnthalpy = Format(Enthalpy, "0.000")

            End If

            ' Each part is flow times an enthalpy drop. The drops run from entry to the value at
            ' PdewCond, then to liquid at BPTemp, then to the subcooled liquid.
            StaticHeat(0) = Format((RefrigMassBtuperHr * (EntryEnthalpy - EnthalpyAftSubcool)), "0")
            StaticHeat(1) = Format((RefrigMassBtuperHr * (EnthalpyAftSubcool - EnthalpyAftMechSubcool)), "0")
            StaticHeat(2) = Format((RefrigMassBtuperHr * (EnthalpyAftMechSubcool - dblSubcoolingEnthalpy)), "0")

            ' Percentages come from the three enthalpy-based parts over their own sum.
            StaticPercentage = CalcHeatRejecPercentage(StaticHeat(0), StaticHeat(1), StaticHeat(2), StaticHeat(0) + StaticHeat(1) + StaticHeat(2))

            'VCO - 2155
            CompPowerCDV = Format(((CompCapacity + (CompPower * 3.413))), "0")
            'end
            StaticHeat(0) = Format((StaticPercentage(0) / 100) * CompPowerCDV, "0")
            StaticHeat(1) = Format((StaticPercentage(1) / 100) * CompPowerCDV, "0")
            ' The third part is the remainder, so the three parts always add up to CompPowerCDV
            ' despite rounding. For example, a total of 50000 at 20.0% and 75.0% gives 10000,
            ' 37500 and 2500.
            StaticHeat(2) = Format((CompPowerCDV - StaticHeat(0) - StaticHeat(1)), "0")
            ' A remainder below zero is clamped to 0. The three values then add up to more than
            ' the total.
            If StaticHeat(2) < 0 Then
                StaticHeat(2) = 0
            End If
            ' The array returned is StaticHeat itself.
            dblHeatRejectionVal = StaticHeat

            Return dblHeatRejectionVal
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each input times 100 over TotalVal, rounded to 0.1. For example, 3000, 15000 and 2000 over
    ''' 20000 give 15.0, 75.0 and 10.0. The rounded shares need not add up to 100.
    ''' </summary>
    Public Function CalcHeatRejecPercentage(ByVal Dsuper As Double, ByVal TwoPhase As Double, ByVal Subc As Double, ByVal TotalVal As Double) As Double()
        Try
            Dim D_SuperHt, D_TwoPhase, D_Subc As Double
            D_Subc = 0
            D_SuperHt = 0
            D_TwoPhase = 0
            Dim HeatRejec(2) As Double
            D_SuperHt = Format(Dsuper * 100 / TotalVal, "0.0")
            D_TwoPhase = Format((TwoPhase * 100) / TotalVal, "0.0")
            D_Subc = Format((Subc * 100) / TotalVal, "0.0")
            HeatRejec(0) = D_SuperHt
            HeatRejec(1) = D_TwoPhase
            HeatRejec(2) = D_Subc
            Return HeatRejec
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns "evaporating dew|condensing dew", each rounded to one decimal, or "0|0" if anything
    ''' throws.
    ''' </summary>
    Public Function CalcDewPtCondEvapTemp(ByVal midPtCondTemp As Double, ByVal midPtEvapTemp As Double, ByVal subcoolingTemp As Double, ByVal blnIsLiq As Boolean) As String
        Dim DPointTemp As String
        Dim BubbleTemp, LiquidTemp, Correction, TempGap, CondDewTemp, LiquidEnthalpy, MeanTemp, EvapDewTemp As Double
        ' The search only lowers the guess, so it starts 5 above the mid-point.
        CondDewTemp = midPtCondTemp + 5
        Try
            TempGap = 1
            Do Until TempGap <= 0.005
                ' LiquidTemp is called for its effect on objPerf.BPT, and its return value is
                ' ignored.
                objPerf.LiquidTemp(CondDewTemp, midPtEvapTemp, 0, "")
                BubbleTemp = objPerf.BPT
                MeanTemp = (CondDewTemp + BubbleTemp) / 2
                ' The mean of the dew guess and the bubble point is compared with the mid-point.
                ' For example, at a mid-point of 100, a guess of 105 and a bubble point of 97 give
                ' a mean of 101, a gap of 1, and a next guess of 104.5.
                TempGap = MeanTemp - midPtCondTemp
                ' A negative gap also ends the loop. If the first mean is already below the
                ' mid-point, the starting guess is kept.
                If TempGap <= 0.005 Then
                    Exit Do
                Else
                    Correction = TempGap / 2
                    CondDewTemp = CondDewTemp - Correction
                End If
            Loop
            ' When blnIsLiq is set, subcoolingTemp is taken as the liquid temperature itself;
            ' otherwise it is subtracted from the bubble point.
            If blnIsLiq Then
                LiquidTemp = subcoolingTemp
            Else
                LiquidTemp = BubbleTemp - subcoolingTemp
            End If
            LiquidEnthalpy = objPerf.Enthalpy_L_("", LiquidTemp)
            ' The liquid enthalpy serves as the evaporator inlet enthalpy in the second search.
            EvapDewTemp = CalculateEvapDewPtTemp(midPtEvapTemp, LiquidEnthalpy)

            DPointTemp = Math.Round(EvapDewTemp, 1) & "|" & Math.Round(CondDewTemp, 1)

        Catch ex As Exception
            DPointTemp = "0|0"
        End Try
        Return DPointTemp
    End Function

    Private Function CalculateEvapDewPtTemp(ByVal midPtEvapTemp As Double, ByVal enthalpy As Double) As Double
        Dim MeanTemp, DewPressure, InletTemp, Correction, EvapDewTemp, TempGap As Double
        ' Same search as for condensing, starting 5 above the mid-point and stopping at any gap of
        ' 0.005 or less. An exception goes to the caller, which then returns 0|0.
        EvapDewTemp = midPtEvapTemp + 5
        Try
            TempGap = 1
            Do Until TempGap <= 0.005
                DewPressure = objPerf.P_Dew_("", EvapDewTemp)
                ' The inlet temperature is the temperature at the trial dew pressure that has the
                ' liquid enthalpy. Its mean with the trial dew temperature is compared with the
                ' mid-point.
                InletTemp = objPerf.T_pe(DewPressure, enthalpy, "", 0)
                MeanTemp = (InletTemp + EvapDewTemp) / 2
                TempGap = MeanTemp - midPtEvapTemp
                If TempGap <= 0.005 Then
                    Exit Do
                Else
                    Correction = TempGap / 2
                    EvapDewTemp = EvapDewTemp - Correction
                End If
            Loop

            Return EvapDewTemp
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Works for R744 with a given gas cooler pressure. Returns -999 on any exception.
    ''' </summary>
    Public Function calcCO2DischargeTemp(ByVal EvapTemp As Double, ByVal dblRG As Double, _
                                    ByVal dblPower As Double, ByVal dblMassFlow As Double, _
                                    ByVal dblOPtGasCoolerPress As Double) As Double
        Try
            Dim dblPSat, dblHg, dblPowerTemp, dblDschargeTemp As Double
            dblPSat = objPerf.P_Dew_("R744", EvapTemp)
            ' The suction gas enthalpy is taken at the return gas temperature and the evaporating
            ' dew pressure.
            dblHg = objPerf.Enthalpy_V_("R744", dblRG, dblPSat)
            Dim dblEfficiency As Double = 0.95
            ' Power divided by flow × 0.2931 is added to the suction enthalpy, and T_pe at the gas
            ' cooler pressure turns that sum into a temperature.
            dblPowerTemp = objPerf.T_pe(dblOPtGasCoolerPress, ((dblPower) / (dblMassFlow * 0.2931) + dblHg), "R744", 0)
            ' The 0.95 factor scales the temperature value directly.
            dblDschargeTemp = dblEfficiency * dblPowerTemp
            ' FormatNumber rounds to one decimal, and the text is converted back into the Double
            ' result.
            calcCO2DischargeTemp = FormatNumber(dblDschargeTemp, 1)
        Catch ex As Exception
            calcCO2DischargeTemp = "-999"
        End Try
    End Function

    ''' <summary>
    ''' Subcritical R744 result from isentropic compression corrected by IsenEfficiency, which is
    ''' given as a percentage. Returns -999 on any exception.
    ''' </summary>
    Public Function calcCO2SubcriticalDischargeTemp(ByVal EvapTemp As Double, _
                                                    ByVal CondTemp As Double, _
                                                    ByVal dblRG As Double, ByVal IsenEfficiency As Double) As Double
        Try
            Dim dblPdew_Cond, dblDischargeTemp, dblHgas, dblsgas, dblHIsen, dblWcDataSht, dblWaDash, dblHDischarge As Double
            Dim dblPdew_Evap As Double

            dblPdew_Cond = objPerf.P_Dew_("R744", CondTemp)
            dblPdew_Evap = objPerf.P_Dew_("R744", EvapTemp)
            dblHgas = objPerf.Enthalpy_V_("R744", dblRG, dblPdew_Evap)
            dblsgas = objPerf.Entropy_V_("R744", dblRG, dblPdew_Evap)
            ' The isentropic enthalpy is found at the condensing dew pressure using the suction
            ' entropy.
            dblHIsen = objPerf.E_ps(dblPdew_Cond, dblsgas, "R744")
            dblWcDataSht = dblHIsen - dblHgas

            ' The isentropic work is divided by the efficiency fraction. For example, a work of 30
            ' at 75 gives 40.
            dblWaDash = dblWcDataSht / (IsenEfficiency / 100)

            dblHDischarge = dblHgas + dblWaDash

            ' The discharge temperature is found from the condensing dew pressure and the actual
            ' discharge enthalpy.
            dblDischargeTemp = objPerf.T_pe(dblPdew_Cond, dblHDischarge, "R744", 0)
            calcCO2SubcriticalDischargeTemp = FormatNumber(dblDischargeTemp, 1)
        Catch ex As Exception
            calcCO2SubcriticalDischargeTemp = "-999"
        End Try
    End Function

End Class

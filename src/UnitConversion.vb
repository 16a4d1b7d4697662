' Converts a number between engineering units (temperature, pressure, mass flow, heat, length,
' volume and others), choosing the formula from a UConversion value and rounding the result. One
' shared function does all the work. A Select Case picks a multiply, divide or offset formula.
' FormatNumber then rounds the result to the requested decimals as a string, and CDbl turns it
' back into a Double. Nothing is stored between calls, so calls need no particular order.
Option Strict Off
Option Explicit On
''' <summary>
''' Holds only the shared conversion function and has no instance fields.
''' </summary>
Public Class UnitConversion
    ''' <summary>
    ''' DecimalPlaces sets how many decimals the result keeps after FormatNumber rounds it; a value
    ''' of -1 makes FormatNumber use the regional default digit count. Paired conversions share one
    ''' constant, dividing one way and multiplying the other, so a round trip gives back the input
    ''' apart from rounding.
    ''' </summary>
    Public Shared Function UnitConvert(ByVal dblInput As Double, ByVal ConversionMethod As UConversion, ByVal DecimalPlaces As Integer) As Double
        Dim dblOutput As Double

        dblInput = Val(dblInput) 'Strip non-numeric characters

        ' Each branch follows the same pattern: compute a raw Double, format it to DecimalPlaces,
        ' then parse it back. Because FormatNumber writes and CDbl reads using the current
        ' culture's number format, the rounding round trip depends on that format.
        Select Case ConversionMethod
            Case UConversion.Celcius_To_Fahrenheit
                ' Example: 37 gives 1.8 * 37 + 32 = 98.6; with DecimalPlaces 1 FormatNumber yields
                ' "98.6", which CDbl returns as 98.6.
                dblOutput = CDbl(FormatNumber(1.8 * dblInput + 32, DecimalPlaces))
            Case UConversion.Fahrenheit_To_Celcius
                dblOutput = CDbl(FormatNumber((dblInput - 32) / 1.8, DecimalPlaces))
            Case UConversion.K_To_F
                ' Subtracts 273.15 to reach the Celsius scale first, then applies the
                ' Celsius-to-Fahrenheit line: 300 gives 1.8 * 26.85 + 32 = 80.33.
                dblOutput = CDbl(FormatNumber(1.8 * (dblInput - 273.15) + 32, DecimalPlaces))
            Case UConversion.F_To_K
                dblOutput = CDbl(FormatNumber((dblInput - 32) / 1.8 + 273.15, DecimalPlaces))
            Case UConversion.Fahrenheit_To_Kelvin
                dblOutput = CDbl(FormatNumber(dblInput / 1.8, DecimalPlaces))
            Case UConversion.Kelvin_To_Fahrenheit
                dblOutput = CDbl(FormatNumber(1.8 * dblInput, DecimalPlaces))
            Case UConversion.Celcius_To_Kelvin
                ' Pure offset between the two scales: 300 as the input of the reverse case below
                ' gives 26.85.
                dblOutput = CDbl(FormatNumber(dblInput + 273.15, DecimalPlaces))
            Case UConversion.Kelvin_To_Celcius
                dblOutput = CDbl(FormatNumber(dblInput - 273.15, DecimalPlaces))
            Case UConversion.Celcius_To_Rankine
                ' Offsets to the Kelvin scale and then scales by 1.8, so 0 gives 273.15 * 1.8 =
                ' 491.67.
                dblOutput = CDbl(FormatNumber((dblInput + 273.15) * 1.8, DecimalPlaces))
            Case UConversion.Rankine_To_Celcius
                dblOutput = CDbl(FormatNumber(dblInput / 1.8 - 273.15, DecimalPlaces))
            Case UConversion.Kelvin_To_Rankine
                dblOutput = CDbl(FormatNumber(dblInput * 1.8, DecimalPlaces))
            Case UConversion.Rankine_To_Kelvin
                dblOutput = CDbl(FormatNumber(dblInput / 1.8, DecimalPlaces))
            Case UConversion.M3Kg_To_Ft3lb 'SV (Vapor) to Specific Volume
                ' The factor 0.06242795 is shared with the reverse case below; dividing by it
                ' turns 1 into about 16.018.
                dblOutput = CDbl(FormatNumber(dblInput / 0.06242795, DecimalPlaces))
            Case UConversion.Ft3LB_To_M3Kg 'Specific Volume to SV (Vapor)
                dblOutput = CDbl(FormatNumber(dblInput * 0.06242795, DecimalPlaces))
            Case UConversion.KgM3_To_Lbft3
                dblOutput = CDbl(FormatNumber(dblInput / 16.01847, DecimalPlaces))
            Case UConversion.Bar_To_Psi
                ' Dividing by the psi-to-bar factor gives 1 / 0.0689474, about 14.5038, so
                ' DecimalPlaces 2 returns 14.5.
                dblOutput = CDbl(FormatNumber(dblInput / 0.0689474, DecimalPlaces))
            Case UConversion.Psi_To_Bar
                dblOutput = CDbl(FormatNumber(dblInput * 0.0689474, DecimalPlaces))
            Case UConversion.KJKG_To_BTULB
                dblOutput = CDbl(FormatNumber(dblInput / 2.32444444, DecimalPlaces))
            Case UConversion.BTULB_To_KJKG
                dblOutput = CDbl(FormatNumber(dblInput * 2.32444444, DecimalPlaces))
            Case UConversion.KJKGK_To_BTULBR
                dblOutput = CDbl(FormatNumber(dblInput / 4.184, DecimalPlaces))
            Case UConversion.BTULBR_To_KJKGK
                dblOutput = CDbl(FormatNumber(dblInput * 4.184, DecimalPlaces))
            Case UConversion.MS_To_FTSEC
                dblOutput = CDbl(FormatNumber(dblInput / 0.3048, DecimalPlaces))
            Case UConversion.FTSEC_To_MS
                dblOutput = CDbl(FormatNumber(dblInput * 0.3048, DecimalPlaces))
            Case UConversion.Watt_To_KiloWatt
                dblOutput = CDbl(FormatNumber(dblInput / 1000, DecimalPlaces))
            Case UConversion.KiloWatt_To_Watt
                dblOutput = CDbl(FormatNumber(dblInput * 1000, DecimalPlaces))
            Case UConversion.KiloWatt_To_BTUH
                ' The kW factor 0.00029307112 is 1000 times smaller than the W factor used two
                ' cases down, matching the 1000 between watts and kilowatts.
                dblOutput = CDbl(FormatNumber(dblInput / 0.00029307112, DecimalPlaces))
            Case UConversion.BTUH_To_KW
                dblOutput = CDbl(FormatNumber(dblInput * 0.00029307112, DecimalPlaces))
            Case UConversion.W_To_BTUH
                dblOutput = CDbl(FormatNumber(dblInput / 0.29307112, DecimalPlaces))
            Case UConversion.BTUH_To_W
                dblOutput = CDbl(FormatNumber(dblInput * 0.29307112, DecimalPlaces))
            Case UConversion.BTUH_To_kCalh
                ' Multiplying keeps 1000 as about 251.996, so DecimalPlaces 1 returns 252.
                dblOutput = CDbl(FormatNumber(dblInput * 0.251995697896749, DecimalPlaces))
            Case UConversion.kCalh_To_BTUH
                dblOutput = CDbl(FormatNumber(dblInput / 0.251995697896749, DecimalPlaces))
            Case UConversion.M3S_To_CFTH
                dblOutput = CDbl(FormatNumber(dblInput / 0.00787, DecimalPlaces))
            Case UConversion.CFTH_To_M3S
                dblOutput = CDbl(FormatNumber(dblInput * 0.00787, DecimalPlaces))
            Case UConversion.EER_To_COP
                ' Uses the same factor as BTUH_To_W: an input of 10 gives 2.9307112, which
                ' DecimalPlaces 2 rounds to 2.93.
                dblOutput = CDbl(FormatNumber(dblInput * 0.29307112, DecimalPlaces))
            Case UConversion.COP_To_EER
                dblOutput = CDbl(FormatNumber(dblInput / 0.29307112, DecimalPlaces))
            Case UConversion.LBS_To_KGS
                dblOutput = CDbl(FormatNumber(dblInput * 0.45359237, DecimalPlaces))
            Case UConversion.LBS_To_KGH
                ' Converts the mass with 0.45359237 and the time base with 3600 in one product: 1
                ' gives about 1632.93.
                dblOutput = CDbl(FormatNumber(dblInput * 0.45359237 * 3600, DecimalPlaces))
            Case UConversion.KGH_To_LBH
                dblOutput = CDbl(FormatNumber(dblInput * 2.20462, DecimalPlaces))
            Case UConversion.KGS_To_LBS
                dblOutput = CDbl(FormatNumber(dblInput / 0.45359237, DecimalPlaces))
            Case UConversion.LBH_To_KGS
                ' The factor 0.000125997 is 0.45359237 / 3600 to six significant figures; the gram
                ' version below uses 1000 times it.
                dblOutput = CDbl(FormatNumber(dblInput * 0.000125997, DecimalPlaces))
            Case UConversion.LBH_To_GS
                ' Example: 100 gives 12.5997, which DecimalPlaces 2 rounds to 12.6.
                dblOutput = CDbl(FormatNumber(dblInput * 0.125997, DecimalPlaces))
            Case UConversion.GS_TO_LBH
                dblOutput = CDbl(FormatNumber(dblInput / 0.125997, DecimalPlaces))
            Case UConversion.KGS_To_LBH
                dblOutput = CDbl(FormatNumber(dblInput / 0.000125997, DecimalPlaces))
            Case UConversion.PSI_To_PA
                dblOutput = CDbl(FormatNumber(dblInput * 6894.7572932, DecimalPlaces))
            Case UConversion.PA_To_PSI
                dblOutput = CDbl(FormatNumber(dblInput / 6894.7572932, DecimalPlaces))
            Case UConversion.PSI_To_MPA
                dblOutput = CDbl(FormatNumber(dblInput * 0.0068947572932, DecimalPlaces))
            Case UConversion.MPA_To_PSI
                dblOutput = CDbl(FormatNumber(dblInput / 0.0068947572932, DecimalPlaces))
            Case UConversion.GPM_To_M3H
                dblOutput = CDbl(FormatNumber(dblInput * 0.22712470704, DecimalPlaces))
            Case UConversion.Mils_To_mm
                ' 2.54 / 100 equals 0.0254, so 10 gives 0.254.
                dblOutput = CDbl(FormatNumber(dblInput * 2.54 / 100, DecimalPlaces))
            Case UConversion.mm_To_Mils
                dblOutput = CDbl(FormatNumber(dblInput * 100 / 2.54, DecimalPlaces))
            Case UConversion.in_to_mm
                dblOutput = CDbl(FormatNumber(dblInput * 25.4, DecimalPlaces))
            Case UConversion.mm_To_in
                dblOutput = CDbl(FormatNumber(dblInput / 25.4, DecimalPlaces))
            Case UConversion.oz_to_liter
                ' Divides where the reverse case multiplies by the same 33.81402, so 33.81402
                ' gives exactly 1 before rounding.
                dblOutput = CDbl(FormatNumber(dblInput / 33.81402, DecimalPlaces))
            Case UConversion.liter_to_oz
                dblOutput = CDbl(FormatNumber(dblInput * 33.81402, DecimalPlaces))
            Case UConversion.cuft_to_cumt
                dblOutput = CDbl(FormatNumber(dblInput * 0.0283168466, DecimalPlaces))
            Case UConversion.cuin_to_cucm
                dblOutput = CDbl(FormatNumber(dblInput * 16.387064, DecimalPlaces))
            Case UConversion.Ft_to_M
                dblOutput = CDbl(FormatNumber(dblInput * 0.3048, DecimalPlaces))
            Case UConversion.Ft2_to_M2
                dblOutput = CDbl(FormatNumber(dblInput * 0.092903, DecimalPlaces))
            Case UConversion.M_to_Ft
                dblOutput = CDbl(FormatNumber(dblInput * 3.2808, DecimalPlaces))
            Case UConversion.Ft_to_cm
                dblOutput = CDbl(FormatNumber(dblInput * 30.48, DecimalPlaces))
            Case UConversion.U_to_SImode
                dblOutput = CDbl(FormatNumber(dblInput * 5.678263, DecimalPlaces))
            Case UConversion.modeSI_to_U
                dblOutput = CDbl(FormatNumber(dblInput * 0.1761, DecimalPlaces))
            Case UConversion.R_to_SImode
                ' Returns the reciprocal of the input with no unit factor: 4 gives 0.25.
                dblOutput = CDbl(FormatNumber(1 / dblInput, DecimalPlaces))
            Case UConversion.cm_To_inches
                dblOutput = CDbl(FormatNumber(dblInput / 2.54, DecimalPlaces))
            Case UConversion.WMK_To_BTUHFtF
                ' The factors from here to the end of the Select are applied one way only; no case
                ' in this function reverses them.
                dblOutput = CDbl(FormatNumber(dblInput * 0.000578175982433611, DecimalPlaces))
            Case UConversion.UPAS_To_LBMFTS
                dblOutput = CDbl(FormatNumber(dblInput * 0.6719689751395086, DecimalPlaces))
            Case UConversion.N_To_LBFFT
                dblOutput = CDbl(FormatNumber(dblInput * 0.0685217658567916, DecimalPlaces))
            Case UConversion.D_To_LBMFT3
                dblOutput = CDbl(FormatNumber(dblInput * 6.093206088009082, DecimalPlaces))
            Case UConversion.JMOLK_To_BTULBMR '# Joule/Kg-K
                dblOutput = CDbl(FormatNumber(dblInput * 0.0024487339600144597, DecimalPlaces))
            Case UConversion.CM2_to_FT2
                dblOutput = CDbl(FormatNumber(dblInput * 0.0010763910416709722, DecimalPlaces))
            ' Reached for any UConversion value without a case above. A dialog is shown, and -1
            ' comes back in place of a converted value.
            Case Else
                MsgBox("This is not listed in the conversion subroutine Cnvrt.")
                dblOutput = -1
        End Select

        ' Every branch assigns dblOutput, so the value returned is either the rounded conversion
        ' or the -1 from the Case Else branch.
        Return dblOutput

    End Function
End Class

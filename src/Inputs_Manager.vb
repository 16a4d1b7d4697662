''' <summary>
''' Declares a numbered list of unit conversions and a plain holder class made only of public
''' string, integer, double and boolean fields, with no methods or constructor of its own. Nothing
''' in this file sets a field, so a caller must assign each value it relies on.
''' </summary>
Public Enum UConversion
    ''' <summary>
    ''' Only the first member has an explicit value, so each later member is one more than the one
    ''' above it. Fahrenheit_To_Celcius is 1, Bar_To_Psi is 15 and CM2_to_FT2 is 69. Inserting or
    ''' reordering a member shifts every number after it, which changes any stored or compared
    ''' integer value. K_To_F (4) and Kelvin_To_Fahrenheit (2) are separate members with different
    ''' values.
    ''' </summary>
    Celcius_To_Fahrenheit = 0
    Fahrenheit_To_Celcius
    Kelvin_To_Fahrenheit
    Fahrenheit_To_Kelvin
    K_To_F
    F_To_K
    Celcius_To_Kelvin
    Kelvin_To_Celcius
    Rankine_To_Celcius
    Celcius_To_Rankine
    Kelvin_To_Rankine
    Rankine_To_Kelvin
    M3Kg_To_Ft3lb
    Ft3LB_To_M3Kg
    KgM3_To_Lbft3
    Bar_To_Psi
    Psi_To_Bar
    KJKG_To_BTULB
    BTULB_To_KJKG
    KJKGK_To_BTULBR
    BTULBR_To_KJKGK
    MS_To_FTSEC
    FTSEC_To_MS
    Watt_To_KiloWatt
    KiloWatt_To_Watt
    KiloWatt_To_BTUH
    BTUH_To_KW
    W_To_BTUH
    BTUH_To_W
    BTUH_To_kCalh
    kCalh_To_BTUH
    M3S_To_CFTH
    CFTH_To_M3S
    EER_To_COP
    COP_To_EER
    LBS_To_KGS
    LBS_To_KGH
    KGS_To_LBS
    LBH_To_KGS
    LBH_To_GS
    KGS_To_LBH
    GS_TO_LBH
    KGH_To_LBH
    PSI_To_PA
    PSI_To_MPA
    MPA_To_PSI
    PA_To_PSI
    GPM_To_M3H
    Mils_To_mm
    mm_To_Mils
    in_to_mm
    mm_To_in
    oz_to_liter
    liter_to_oz
    cuin_to_cucm
    cuft_to_cumt
    Ft_to_M
    Ft2_to_M2
    M_to_Ft
    Ft_to_cm
    U_to_SImode
    modeSI_to_U
    R_to_SImode
    cm_To_inches
    WMK_To_BTUHFtF
    UPAS_To_LBMFTS
    N_To_LBFFT
    D_To_LBMFT3
    JMOLK_To_BTULBMR
    CM2_to_FT2
End Enum

''' <summary>
''' Every field is public and unset at creation. Strings start as Nothing rather than an empty
''' string, numbers start at 0 and booleans at False. Code reading a field before it is assigned
''' sees those defaults.
''' </summary>
Public Class Inputs_Manager

#Region "Variable declarations"

#Region "String"
    Public RatingRefNo As String
    Public Model As String
    Public PubCode As String
    Public PubCodeFile As String
    Public PubPerfNo As String
    Public ProdType As String
    Public ProdTypeDesc As String
    Public Application As String
    Public ApplicationCodeDesc As String
    Public ApprVoltageCodes As String
    Public Refrigerant As String
    Public Refri As String
    Public ConstSuperHeat As String
    Public CompSuperheat As String
    Public EvapSuperHeat As String
    Public ConstRG As String
    Public DemCool As String
    Public Booster As String
    Public TwoStg As String
    Public TwoStgwSC As String
    Public MidDew As String
    Public CapacityCoeff As String
    Public PowerCoeff As String
    Public CurrentCoeff As String
    Public MFCoeff As String
    Public VapCoeff As String
    Public EnvString As String
    Public RestrictEnvString As String
    Public CFH As String
    Public EconBaseRRNo As String
    Public UseVoltCode As String
    Public ReportAtrributeScroll As String
    Public ReportAttributeVoltCode As String
    Public ReportAttributeRefirgerant As String
    Public Template As String
    Public ReportHeaderReturnGas As String
    Public ReportHeaderSubcooling As String
    Public ReportHeaderAmbient As String
    Public ReportFooterCode As String
    Public ReportFooterRatingRefNo As String
    Public ReportFooterNoteLine1 As String
    Public ReportFooterNoteLine2 As String
    Public EnvRestrictNotes As String
    Public EconomizerSettings As String
    Public NominalVoltage As String
    Public RTTemplate As String


#End Region

#Region "Integer"
    Public RoundingMethod As Integer

#End Region

#Region "Double"
    Public TestedVolts As Double
    Public Frequency As Double
    Public Phase As Double
    Public Subcool As Double
    Public SC_File As Double
    Public SuperHeat As Double
    Public SH_File As Double
    Public ReturnGasTemp As Double
    Public RG_File As Double
    Public MinCond As Double
    Public MaxCond As Double
    Public MinEvap As Double
    Public MaxEvap As Double
    Public Ambient As Double
    Public Accuracy As Double
    Public CondenserSubcool As Double
    Public EconomizerTD As Double
    Public EconomizerSuperheat As Double
    Public Te As Double
    Public Tc As Double

#End Region

#Region "BOOLEAN"
    Public EVIFlag As Boolean
    Public EnvRestrictFlag As Boolean
    Public UseNewSITEquation As Boolean
#End Region

#End Region

End Class

' Holds unit-of-measure tables and uses them to convert values between a chosen unit system and
' the internal SI values, and to supply the matching unit labels. sb_InitUnits fills the private
' tables: each quantity has a row from 1 to 48 and each unit system a column from 0 to 4, holding
' label text and a scale factor, while temperature uses per-column offset and scale terms instead.
' sb_ConvertUnits and fn_sGetUnitsText both remap unit codes 4 to 7 onto table columns before
' reading, so neither gives meaningful results until sb_InitUnits has run. Converted results that
' land within a small tolerance of a whole number are snapped to it.
Option Strict Off
Option Explicit On

Module Units
	''' <summary>
	''' Also serves as the tolerance for snapping converted Single results to whole numbers:
	''' relative for most quantities, absolute for temperature.
	''' </summary>
	Const G_EPS As Double = 0.00001 'value used to force Double variables to zero

	Public giUnits As Short

  ''' <summary>
  ''' Quantity names by row; index 0 is never filled. ReadOnly fixes only the array reference, so
  ''' sb_InitUnits can still assign elements.
  ''' </summary>
  Private ReadOnly msUnitName(48) As String
  ''' <summary>
  ''' Label text by (unit column, quantity row), padded with trailing spaces. Column 4 text is never
  ''' filled by sb_InitUnits.
  ''' </summary>
  Private ReadOnly msUnitText(4, 48) As String
  ''' <summary>
  ''' Internal value per one external unit, by (unit column, quantity row): mode 0 multiplies by it
  ''' and the reverse mode divides. Column 0 is never read because unit 0 skips conversion.
  ''' </summary>
  Private ReadOnly mfUnitConversion(4, 48) As Single
  ''' <summary>
  ''' Temperature offset per unit column, subtracted from the external value before scaling. Index 0
  ''' is never filled or read.
  ''' </summary>
  Private ReadOnly mfAterms(4) As Single
  ''' <summary>
  ''' Temperature scale per unit column, applied after the offset and before adding 273.15 to reach
  ''' kelvin.
  ''' </summary>
  Private ReadOnly mfBterms(4) As Single
	Public gsSquaredSymbol As String
	Public gsDegreesSymbol As String
	Public gsCubedSymbol As String

  Sub Setup_Units()
  End Sub

  ''' <summary>
  ''' Returns the trimmed label for a quantity row in the given unit code, remapping codes 4 to 7 to
  ''' a fixed label or to another column. Any code outside 0 to 7 that is below 0 or above 4 indexes
  ''' the table directly and raises IndexOutOfRangeException.
  ''' </summary>
  Function fn_sGetUnitsText(ByRef iInputUnits As Short, ByRef iPositionInTable As Short) As String

    Dim iActualUnits As Short, sRetVal As String

    ' A copy is remapped so the caller's ByRef argument is never changed.
    iActualUnits = iInputUnits

    sRetVal = ""

    'these two original unit values  have no equivalent
    '  in abs, so substitute either accordingly
    Select Case iActualUnits
      ' Codes 4 and 6 report temperature as "K" and otherwise read columns 1 and 3 respectively,
      ' e.g. 6 becomes 3.
      Case Is = 4, 6
        If iPositionInTable = UnitSystem.eUnitMeasure.eumTemperature Then
          sRetVal = "K" 'absolute always has temp in K
        Else
          iActualUnits = iActualUnits - 3 'uses Gage units
        End If
      ' Code 5 also reports "K" for temperature, but maps to column 3 for every other row.
      Case Is = 5
        If iPositionInTable = UnitSystem.eUnitMeasure.eumTemperature Then
          sRetVal = "K" 'absolute always has temp in K
        Else
          iActualUnits = iActualUnits - 2 'uses Gage units
        End If
      ' Code 7 fixes the labels for absolute pressure and temperature and reads the column 0 base
      ' label for all other rows.
      Case Is = 7
        If iPositionInTable = UnitSystem.eUnitMeasure.eumAbsolutePressure Then sRetVal = "kPa"
        If iPositionInTable = UnitSystem.eUnitMeasure.eumTemperature Then sRetVal = "C"
        iActualUnits = 0 'only used SI text and alias values
    End Select

    ' A fixed label set above takes priority; Trim strips the padding stored in the table.
    If Len(sRetVal) = 0 Then sRetVal = Trim(msUnitText(iActualUnits, iPositionInTable))

    Return sRetVal

  End Function

  ''' <summary>
  ''' Converts fValueIn into fValueOut: mode 0 goes from the external unit code to internal SI, and
  ''' any other mode goes back. The label and quantity name are also returned through the ByRef
  ''' outputs.
  ''' </summary>
  Sub sb_ConvertUnits(ByRef iConvertMode As Short, ByRef iUnitsIn As Short, ByRef iPositionInTable As Short, ByRef fValueIn As Single, ByRef fValueOut As Single, ByRef sUnitTextOut As String, ByRef sUnitNameOut As String)

    Dim iActualUnits As Short, bUseAIMMF_K As Boolean

    ' Code 0 is already internal, so the value is copied unchanged and sUnitTextOut and
    ' sUnitNameOut keep whatever the caller passed in.
    If iUnitsIn = 0 Then
      fValueOut = fValueIn
    Else

      'these two original unit values  have no equivalent
      '  in abs, so substitute either accordingly
      If iUnitsIn = 4 Or iUnitsIn = 6 Then
        iActualUnits = iUnitsIn - 3 'uses Gage units
        If iPositionInTable = UnitSystem.eUnitMeasure.eumTemperature Then
          bUseAIMMF_K = True
        End If
      ElseIf iUnitsIn = 5 Then
        ' Unit 5 maps to column 3, as in fn_sGetUnitsText, and keeps temperature in kelvin.
        iActualUnits = iUnitsIn - 2 'uses Gage units
        If iPositionInTable = UnitSystem.eUnitMeasure.eumTemperature Then
          bUseAIMMF_K = True
        End If
      ElseIf iUnitsIn = 7 Then
        ' Code 7 reads column 4, whose factors are set only on some rows, e.g. 1000 for the
        ' pressure rows, so 101.325 kPa becomes 101325 Pa.
        iActualUnits = iUnitsIn - 3 'uses Gage units
        If iPositionInTable = UnitSystem.eUnitMeasure.eumTemperature Then
          bUseAIMMF_K = True
        End If
      Else
        ' Codes 1 to 3 index their own column. Any other code below 0 or above 4 makes the array
        ' reads below raise IndexOutOfRangeException.
        iActualUnits = iUnitsIn
        bUseAIMMF_K = False
      End If

      If iConvertMode = 0 Then
        'Going to internal units
        If iPositionInTable <> UnitSystem.eUnitMeasure.eumTemperature Then
          ' Example: 3600 kg/h on the flow rate row gives 3600 × 0.000277778 = 1.0000008 kg/s,
          ' which the check below snaps to 1.
          fValueOut = mfUnitConversion(iActualUnits, iPositionInTable) * fValueIn
          ' Results at or above 1,000,000 are left unrounded. The comparison is signed, so
          ' negative results of any size still reach the snapping test.
          If fValueOut < 1000000.0# Then
            ' Skipping zero keeps the relative-error division below from dividing by zero.
            If fValueOut <> 0 Then
              'gak, this rounding should have been only in the in-ex
              'section (ie only done when converting away from internal SI units)
              If Math.Abs((fValueOut - CInt(fValueOut)) / fValueOut) < G_EPS Then
                If Math.Abs(fValueOut) > 1# Then
                  fValueOut = CInt(fValueOut)
                End If
              End If
            End If
          End If
        Else
          ' Codes 4 to 7 treat temperature as kelvin already and copy it through.
          If bUseAIMMF_K = True Then
            fValueOut = fValueIn
          Else
            ' Example for column 2: 212 °F gives (212 − 32) × 0.555555 + 273.15, which is about
            ' 373.15 K.
            fValueOut = (fValueIn - mfAterms(iActualUnits)) * mfBterms(iActualUnits) + 273.15
          End If

          ' Clears floating-point residue around zero kelvin before the integer test.
          If Math.Abs(fValueOut) < G_EPS Then
            fValueOut = 0
          End If
          If fValueOut < 1000000 Then
            ' Temperatures use an absolute difference, so 273.15 is left alone but a value within
            ' 0.00001 of a whole number is snapped.
            If Math.Abs(fValueOut - CInt(fValueOut)) < G_EPS Then
              If Math.Abs(fValueOut) > 1 Then
                fValueOut = CInt(fValueOut)
              End If
            End If
          End If
        End If

      Else
        'Going from internal units to external units
        If iPositionInTable <> UnitSystem.eUnitMeasure.eumTemperature Then
          ' The reverse of mode 0. Example: 0.3048 m on the length row in column 2 gives 0.3048 /
          ' 0.0254, which is close to 12 in Single arithmetic and is snapped to exactly 12 below.
          fValueOut = fValueIn / mfUnitConversion(iActualUnits, iPositionInTable)
          If fValueOut < 1000000.0# Then
            If fValueOut <> 0 Then
              'gak, this rounding should have been only in the in-ex
              'section (ie only done when converting away from internal SI units)
              If Math.Abs((fValueOut - CInt(fValueOut)) / fValueOut) < G_EPS Then
                If Math.Abs(fValueOut) > 1# Then
                  fValueOut = CInt(fValueOut)
                End If
              End If
            End If
          End If
        Else
          If bUseAIMMF_K = True Then
            fValueOut = fValueIn
          Else
            ' Inverts the mode 0 formula. Example: 373.15 K in column 2 gives 100 / 0.555555 + 32,
            ' about 212.0002. That differs from 212 by more than G_EPS, so it is not snapped.
            fValueOut = (fValueIn - 273.15) / mfBterms(iActualUnits) + mfAterms(iActualUnits)
          End If

          If Math.Abs(fValueOut) < G_EPS Then
            fValueOut = 0
          End If
          If fValueOut < 1000000 Then
            If Math.Abs(fValueOut - CInt(fValueOut)) < G_EPS Then
              If Math.Abs(fValueOut) > 1 Then
                fValueOut = CInt(fValueOut)
              End If
            End If
          End If
        End If

      End If

      'Get the unit text
      sUnitTextOut = msUnitText(iActualUnits, iPositionInTable)
      ' Unlike fn_sGetUnitsText, the label is returned with its padding and without the special
      ' labels for codes 4 to 7. The name depends only on the row.
      sUnitNameOut = msUnitName(iPositionInTable)

    End If

  End Sub

  ''' <summary>
  ''' Fills every table row. It must run before sb_ConvertUnits or fn_sGetUnitsText, because until
  ''' then the factors are zero and the labels empty.
  ''' </summary>
  Sub sb_InitUnits()

    ' The symbol strings are assigned first because the label concatenations below read them, e.g.
    ' "m" & gsSquaredSymbol gives "m2".
    gsDegreesSymbol = ""
    gsSquaredSymbol = "2"
    gsCubedSymbol = "3"

    ' Each row block sets a name, four labels and the factors per column. Example: 10 ft² times
    ' the column 2 factor 0.092903 gives 0.92903 m² internally.
    msUnitName(1) = "Area        "
    msUnitText(0, 1) = "m" & gsSquaredSymbol & "          " '- SI
    msUnitText(1, 1) = "m" & gsSquaredSymbol & "          " '- Int
    msUnitText(2, 1) = "ft" & gsSquaredSymbol & "         " '- Eng
    msUnitText(3, 1) = "m" & gsSquaredSymbol & "          " '- SI
    mfUnitConversion(2, 1) = 0.092903
    mfUnitConversion(3, 1) = 1.0
    mfUnitConversion(1, 1) = 1.0 'for internal
    mfUnitConversion(4, 1) = 1.0 'for internal

    msUnitName(2) = "Clearance   "
    msUnitText(0, 2) = "m           " '- SI
    msUnitText(1, 2) = "mm          " '- Int
    msUnitText(2, 2) = "in          " '- Eng
    msUnitText(3, 2) = "mm          " '- SI
    mfUnitConversion(2, 2) = 0.0254
    mfUnitConversion(1, 2) = 0.001
    mfUnitConversion(3, 2) = 0.001
    mfUnitConversion(4, 2) = 0.001

    msUnitName(3) = "Density     "
    msUnitText(0, 3) = "kg/m" & gsCubedSymbol & "     " '- SI
    msUnitText(1, 3) = "kg/m" & gsCubedSymbol & "     " '- Int
    msUnitText(2, 3) = "lb/ft" & gsCubedSymbol & "    " '- Eng
    msUnitText(3, 3) = "kg/m" & gsCubedSymbol & "     " '- SI
    mfUnitConversion(2, 3) = 16.0185
    mfUnitConversion(3, 3) = 1.0#
    mfUnitConversion(1, 3) = 1.0#  'for internal
    mfUnitConversion(4, 3) = 1.0#  'for internal

    msUnitName(4) = "Diameter    "
    msUnitText(0, 4) = "m           " '- SI
    msUnitText(1, 4) = "mm          " '- Int
    msUnitText(2, 4) = "in          " '- Eng
    msUnitText(3, 4) = "mm          " '- SI
    mfUnitConversion(2, 4) = 0.0254
    mfUnitConversion(1, 4) = 0.001
    mfUnitConversion(3, 4) = 0.001
    mfUnitConversion(4, 4) = 1.0#

    msUnitName(5) = "Fouling     "
    msUnitText(0, 5) = "m" & gsSquaredSymbol & " K/W      " '- SI
    msUnitText(1, 5) = "m" & gsSquaredSymbol & " K/W      " '- Int
    msUnitText(2, 5) = "h ft" & gsSquaredSymbol & " " & gsDegreesSymbol & "F/Btu" '- Eng
    msUnitText(3, 5) = "h m" & gsSquaredSymbol & " " & gsDegreesSymbol & "C/kcal" '- SI
    mfUnitConversion(2, 5) = 0.17611
    mfUnitConversion(3, 5) = 0.8598
    mfUnitConversion(1, 5) = 1.0#  'for internal

    ' The gauge rows scale exactly like the absolute pressure row with no atmospheric offset, so 1
    ' bar(g) becomes 100000 Pa.
    msUnitName(6) = "Design Press."
    msUnitText(0, 6) = "Pa" & "      "
    msUnitText(1, 6) = "bar(g)" & "  "
    msUnitText(2, 6) = "psig" & "        "
    msUnitText(3, 6) = "kgf/cm" & gsSquaredSymbol & "(g)"
    mfUnitConversion(2, 6) = 6894.76
    mfUnitConversion(1, 6) = 100000.0#
    mfUnitConversion(3, 6) = 98066.5

    msUnitName(7) = "Heat Coeff. "
    msUnitText(0, 7) = "W/m" & gsSquaredSymbol & " K      " '- SI
    msUnitText(1, 7) = "W/m" & gsSquaredSymbol & " K      " '- Int
    msUnitText(2, 7) = "Btu/h ft" & gsSquaredSymbol & " " & gsDegreesSymbol & "F" '- Eng
    msUnitText(3, 7) = "kcal/h m" & gsSquaredSymbol & " " & gsDegreesSymbol & "C" '- SI
    mfUnitConversion(2, 7) = 5.67826
    mfUnitConversion(3, 7) = 1.163
    mfUnitConversion(1, 7) = 1.0#  'for internal

    msUnitName(8) = "Heat Load   "
    msUnitText(0, 8) = "W           " '- SI
    msUnitText(1, 8) = "kW          " '- Int
    msUnitText(2, 8) = "Btu/h       " '- Eng
    msUnitText(3, 8) = "kcal/h      " '- SI
    ' The column 2 factor is watts per Btu/h, so 10000 Btu/h becomes about 2930.7 W.
    mfUnitConversion(2, 8) = 0.29307
    mfUnitConversion(3, 8) = 1.16301
    mfUnitConversion(1, 8) = 1000.0#
    mfUnitConversion(4, 8) = 1000.0#

    msUnitName(9) = "Latent Heat "
    msUnitText(0, 9) = "J/kg        " '- SI
    msUnitText(1, 9) = "kJ/kg       " '- Int
    msUnitText(2, 9) = "Btu/lb      " '- Eng
    msUnitText(3, 9) = "kcal/kg     " '- SI
    mfUnitConversion(2, 9) = 2326.0#
    mfUnitConversion(3, 9) = 4186.8
    mfUnitConversion(1, 9) = 1000.0#
    mfUnitConversion(4, 9) = 1000.0#

    msUnitName(10) = "Length      "
    msUnitText(0, 10) = "m           " '- SI
    msUnitText(1, 10) = "mm          " '- Int
    msUnitText(2, 10) = "in          " '- Eng
    msUnitText(3, 10) = "mm          " '- SI
    mfUnitConversion(2, 10) = 0.0254
    mfUnitConversion(1, 10) = 0.001
    mfUnitConversion(3, 10) = 0.001

    msUnitName(11) = "Flow Rate   "
    msUnitText(0, 11) = "kg/s        " '- SI
    msUnitText(1, 11) = "kg/h        " '- Int
    msUnitText(2, 11) = "lb/h        " '- Eng
    msUnitText(3, 11) = "kg/h        " '- SI
    mfUnitConversion(2, 11) = 0.000125998
    ' This factor is 1/3600, turning kg/h into kg/s, and it depends on the snapping in
    ' sb_ConvertUnits to give whole results such as 1 kg/s.
    mfUnitConversion(3, 11) = 0.000277778
    mfUnitConversion(1, 11) = 0.000277778

    msUnitName(12) = "Pressure    "
    msUnitText(0, 12) = "Pa          " '- SI
    msUnitText(1, 12) = "bar(abs)    " '- Int
    msUnitText(2, 12) = "psia        " '- Eng
    msUnitText(3, 12) = "kgf/cm" & gsSquaredSymbol & "(abs)" '- SI
    mfUnitConversion(2, 12) = 6894.76
    mfUnitConversion(1, 12) = 100000.0#
    mfUnitConversion(3, 12) = 98066.5
    ' This column 4 factor of 1000 makes code 7 treat pressure as kPa, in line with the "kPa"
    ' label in fn_sGetUnitsText.
    mfUnitConversion(4, 12) = 1000.0# 'for internal

    msUnitName(13) = "Press. Drop "
    msUnitText(0, 13) = "Pa          " '- SI
    msUnitText(1, 13) = "bar         " '- Int
    msUnitText(2, 13) = "psi         " '- Eng
    msUnitText(3, 13) = "kgf/cm" & gsSquaredSymbol & "     " '- SI
    mfUnitConversion(2, 13) = 6894.76
    mfUnitConversion(1, 13) = 100000.0#
    mfUnitConversion(3, 13) = 98066.5
    mfUnitConversion(4, 13) = 1000.0# 'for internal

    msUnitName(14) = "Quality     "
    msUnitText(0, 14) = " 0 to 1     " '- SI
    msUnitText(1, 14) = " 0 to 1     " '- Int
    msUnitText(2, 14) = " 0 to 1     " '- Eng
    msUnitText(3, 14) = " 0 to 1     " '- SI
    mfUnitConversion(2, 14) = 1.0#
    mfUnitConversion(3, 14) = 1.0#
    mfUnitConversion(1, 14) = 1.0#  'for internal
    mfUnitConversion(4, 14) = 1.0#  'for internal

    msUnitName(15) = "Spec. Heat  "
    msUnitText(0, 15) = "J/kg K      " '- SI
    msUnitText(1, 15) = "kJ/kg K     " '- Int
    msUnitText(2, 15) = "Btu/lb " & gsDegreesSymbol & "F   " '- Eng
    msUnitText(3, 15) = "kcal/kg " & gsDegreesSymbol & "C  " '- SI
    mfUnitConversion(2, 15) = 4186.8
    mfUnitConversion(3, 15) = 4186.8
    mfUnitConversion(1, 15) = 1000.0#
    mfUnitConversion(4, 15) = 1000.0#

    msUnitName(16) = "Temperature "
    msUnitText(0, 16) = "K          " '- SI
    msUnitText(1, 16) = gsDegreesSymbol & "C          " '- Int
    msUnitText(2, 16) = gsDegreesSymbol & "F          " '- Eng
    msUnitText(3, 16) = gsDegreesSymbol & "C          " '- SI
    ' The temperature row is converted through these offset and scale terms, not through a factor.
    ' Column 2 subtracts 32 and scales by about 5/9, while columns 1, 3 and 4 use offset 0 and
    ' scale 1, i.e. °C plus 273.15.
    mfAterms(2) = 32.0#
    mfAterms(1) = 0.0#
    mfAterms(4) = 0.0#
    mfAterms(3) = 0.0#
    mfBterms(2) = 0.555555
    mfBterms(1) = 1.0#
    mfBterms(4) = 1.0#
    mfBterms(3) = 1.0#
    ' The temperature branch of sb_ConvertUnits reads mfAterms and mfBterms, so these factors are
    ' only placeholders of 1.
    mfUnitConversion(2, 16) = 1.0# 'not used
    mfUnitConversion(3, 16) = 1.0# 'not used
    mfUnitConversion(1, 16) = 1.0# 'for internal
    mfUnitConversion(4, 16) = 1.0# 'for internal

    msUnitName(17) = "Therm. Cond."
    msUnitText(0, 17) = "W/m K       " '- SI
    msUnitText(1, 17) = "W/m K       " '- Int
    msUnitText(2, 17) = "Btu/h ft " & gsDegreesSymbol & "F " '- Eng
    msUnitText(3, 17) = "kcal/h m " & gsDegreesSymbol & "C " '- SI
    mfUnitConversion(2, 17) = 1.73073
    mfUnitConversion(3, 17) = 1.163
    mfUnitConversion(1, 17) = 1.0# 'for internal
    mfUnitConversion(4, 17) = 1.0# 'for internal

    msUnitName(18) = "Thickness   "
    msUnitText(0, 18) = "mm          " '- SI
    msUnitText(1, 18) = "mm          " '- Int
    msUnitText(2, 18) = "in          " '- Eng
    msUnitText(3, 18) = "mm          " '- SI
    mfUnitConversion(2, 18) = 0.0254
    mfUnitConversion(1, 18) = 0.001 'for internal
    mfUnitConversion(3, 18) = 0.001 'for internal

    msUnitName(19) = "Vapour Pres."
    msUnitText(0, 19) = "Pa          " '- SI
    msUnitText(1, 19) = "bar(abs)    " '- Int
    msUnitText(2, 19) = "psia        " '- Eng
    msUnitText(3, 19) = "kgf/cm" & gsSquaredSymbol & "(abs)" '- SI
    mfUnitConversion(2, 19) = 6894.76
    mfUnitConversion(3, 19) = 98066.5
    mfUnitConversion(1, 19) = 100000.0# 'for internal

    msUnitName(20) = "Velocity    "
    msUnitText(0, 20) = "m/s         " '- SI
    msUnitText(1, 20) = "m/s         " '- Int
    msUnitText(2, 20) = "ft/s        " '- Eng
    msUnitText(3, 20) = "m/s         " '- SI
    mfUnitConversion(2, 20) = 0.3048
    mfUnitConversion(1, 20) = 1.0# 'for internal
    mfUnitConversion(3, 20) = 1.0# 'for internal

    msUnitName(21) = "Viscosity   "
    msUnitText(0, 21) = "centipoise  " '- SI
    msUnitText(1, 21) = "centipoise  " '- Int
    msUnitText(2, 21) = "centipoise  " '- Eng
    msUnitText(3, 21) = "centipoise  " '- SI
    mfUnitConversion(2, 21) = 0.001
    mfUnitConversion(1, 21) = 0.001
    mfUnitConversion(3, 21) = 0.001
    mfUnitConversion(4, 21) = 0.001

    msUnitName(22) = "Youngs  Mod."
    msUnitText(0, 22) = "N/m" & gsSquaredSymbol & "      " '- SI
    msUnitText(1, 22) = "M N/m" & gsSquaredSymbol & "      " '- Int
    msUnitText(2, 22) = "M psi       " '- Eng
    msUnitText(3, 22) = "M kgf/cm" & gsSquaredSymbol & "   " '- SI
    ' This is 6894.76 Pa per psi times one million, because the label is mega-psi. Results such as
    ' 30 M psi, about 2.07e11 Pa, exceed the 1,000,000 cap and are never snapped.
    mfUnitConversion(2, 22) = 6894760000.0#
    mfUnitConversion(1, 22) = 1000000.0#
    mfUnitConversion(3, 22) = 98066500000.0#

    msUnitName(23) = "Percent     "
    msUnitText(0, 23) = "%           " '- SI
    msUnitText(1, 23) = "%           " '- Int
    msUnitText(2, 23) = "%           " '- Eng
    msUnitText(3, 23) = "%           " '- SI
    mfUnitConversion(2, 23) = 1.0#
    mfUnitConversion(1, 23) = 1.0#
    mfUnitConversion(3, 23) = 1.0#

    msUnitName(24) = "Surf. Tens. "
    msUnitText(0, 24) = "dyn/cm      " '- SI
    msUnitText(1, 24) = "dyn/cm      " '- Int
    msUnitText(2, 24) = "dyn/cm      " '- Eng
    msUnitText(3, 24) = "dyn/cm      " '- SI
    mfUnitConversion(2, 24) = 0.001
    mfUnitConversion(1, 24) = 0.001
    mfUnitConversion(3, 24) = 0.001
    mfUnitConversion(4, 24) = 0.001

    ' This blank row has all factors at 1, so values on it pass through unchanged in every unit
    ' column.
    msUnitName(25) = "            "
    msUnitText(0, 25) = "            " '- SI
    msUnitText(1, 25) = "            " '- Int
    msUnitText(2, 25) = "            " '- Eng
    msUnitText(3, 25) = "            " '- SI
    mfUnitConversion(2, 25) = 1.0# 'not used
    mfUnitConversion(3, 25) = 1.0# 'not used
    mfUnitConversion(1, 25) = 1.0# 'not used
    mfUnitConversion(4, 25) = 1.0# 'not used

    msUnitName(26) = "Weight      "
    msUnitText(0, 26) = "kg          " '- SI
    msUnitText(1, 26) = "kg          " '- Int
    msUnitText(2, 26) = "lb          " '- Eng
    msUnitText(3, 26) = "kg          " '- SI
    mfUnitConversion(2, 26) = 0.4535923
    mfUnitConversion(3, 26) = 1.0#
    mfUnitConversion(1, 26) = 1.0#  'for internal

    msUnitName(27) = "Fin frequency"
    msUnitText(0, 27) = "/m          " '- SI
    msUnitText(1, 27) = "/m          " '- Int
    msUnitText(2, 27) = "/in         " '- Eng
    msUnitText(3, 27) = "/m          "
    mfUnitConversion(2, 27) = 39.37008
    mfUnitConversion(3, 27) = 1.0#
    mfUnitConversion(1, 27) = 1.0#

    msUnitName(28) = "Height      "
    msUnitText(0, 28) = "m           " '- SI
    msUnitText(1, 28) = "m           " '- Int
    msUnitText(2, 28) = "ft          " '- Eng
    msUnitText(3, 28) = "m          " '- SI
    mfUnitConversion(2, 28) = 0.3048
    mfUnitConversion(3, 28) = 1.0#
    mfUnitConversion(1, 28) = 1.0# 'for internal

    msUnitName(29) = "Calorific Val."
    msUnitText(0, 29) = "J/kg        " '- SI
    msUnitText(1, 29) = "MJ/kg       " '- Int
    msUnitText(2, 29) = "MBtu/lb     " '- Eng
    msUnitText(3, 29) = "Mcal/kg     " '- SI
    ' This is 2326 J/kg per Btu/lb times one million for the MBtu/lb label, and column 3 likewise
    ' uses 4186.8 J/kg per kcal/kg times 1000.
    mfUnitConversion(2, 29) = 2326000000.0#
    mfUnitConversion(3, 29) = 4186800.0#
    mfUnitConversion(1, 29) = 1000000.0#

    msUnitName(30) = "Gas Abs.Coeff"
    msUnitText(0, 30) = "/m          " '- SI
    msUnitText(1, 30) = "/m          " '- Int
    msUnitText(2, 30) = "/ft         " '- Eng
    msUnitText(3, 30) = "/m          " '- SI
    mfUnitConversion(2, 30) = 3.28084
    mfUnitConversion(3, 30) = 1.0#
    mfUnitConversion(1, 30) = 1.0#

    msUnitName(31) = "Heat Flux   "
    msUnitText(0, 31) = "W/m" & gsSquaredSymbol & "       " '- SI
    msUnitText(1, 31) = "kW/m" & gsSquaredSymbol & "       " '- Int
    msUnitText(2, 31) = "Btu/h ft" & gsSquaredSymbol & "   " '- Eng
    msUnitText(3, 31) = "kcal/h m" & gsSquaredSymbol & "   " '- SI
    mfUnitConversion(2, 31) = 3.15459
    mfUnitConversion(3, 31) = 1.16301
    mfUnitConversion(1, 31) = 1000.0# 'for internal

    msUnitName(32) = "Temp.Diff.  "
    msUnitText(0, 32) = "K           " '- SI
    msUnitText(1, 32) = "K           " '- Int
    msUnitText(2, 32) = gsDegreesSymbol & "F          " '- Eng
    msUnitText(3, 32) = gsDegreesSymbol & "C          " '- SI
    ' Differences need no offset, so a plain factor suffices: 18 °F gives 10.0000008, which is
    ' snapped to 10 K.
    mfUnitConversion(2, 32) = 0.5555556
    mfUnitConversion(3, 32) = 1.0#
    mfUnitConversion(1, 32) = 1.0#  'for internal

    msUnitName(33) = "Fin Freq.(FIHR)"
    msUnitText(0, 33) = "/m          " '- SI
    msUnitText(1, 33) = "/mm         " '- Int
    msUnitText(2, 33) = "/in         " '- Eng
    msUnitText(3, 33) = "/mm          " '- SI
    mfUnitConversion(2, 33) = 39.37008
    ' Per-millimetre counts become per-metre by multiplying by 1000, e.g. 0.4 /mm gives 400 /m.
    mfUnitConversion(3, 33) = 1000.0#
    mfUnitConversion(1, 33) = 1000.0#

    msUnitName(34) = "Mass Flux"
    msUnitText(0, 34) = "kg/s m" & gsSquaredSymbol & "     " '- SI
    msUnitText(1, 34) = "kg/s m" & gsSquaredSymbol & "     " '- Int
    msUnitText(2, 34) = "lb/h ft" & gsSquaredSymbol & "    " '- Eng
    msUnitText(3, 34) = "kg/s m" & gsSquaredSymbol & "     " '- SI
    mfUnitConversion(2, 34) = 0.00135623
    mfUnitConversion(3, 34) = 1.0# 'for internal
    mfUnitConversion(1, 34) = 1.0# 'for internal

  msUnitName(35) = "Air Pressure   "
  msUnitText(0, 35) = "Pa          "
  msUnitText(1, 35) = "Pa          "
  msUnitText(2, 35) = "in H20      "
  msUnitText(3, 35) = "mm H20      "
  ' Inches and millimetres of water are scaled to Pa by these factors, e.g. 1 in H20 gives 249.089
  ' Pa.
  mfUnitConversion(2, 35) = 249.089
  mfUnitConversion(3, 35) = 9.80665
  mfUnitConversion(1, 35) = 1.0# ' for internal

  msUnitName(36) = "Fan speed      "
  msUnitText(0, 36) = "rev/min     "
  msUnitText(1, 36) = "rev/min     "
  msUnitText(2, 36) = "rev/min     "
  msUnitText(3, 36) = "rev/min     "
  mfUnitConversion(2, 36) = 1.0#
  mfUnitConversion(3, 36) = 1.0#
  mfUnitConversion(1, 36) = 1.0# ' for internal

  msUnitName(37) = "rho-v-squared  "
  msUnitText(0, 37) = "kg/m s" & gsSquaredSymbol & "     "
  msUnitText(1, 37) = "kg/m s" & gsSquaredSymbol & "     "
  msUnitText(2, 37) = "lb/ft s" & gsSquaredSymbol & "    "
  msUnitText(3, 37) = "kg/m s" & gsSquaredSymbol & "     "
  mfUnitConversion(2, 37) = 1.48817
  mfUnitConversion(3, 37) = 1.0# ' for internal
  mfUnitConversion(1, 37) = 1.0# ' for internal

  msUnitName(38) = "Volume         "
  msUnitText(0, 38) = "m" & gsCubedSymbol & "          "
  msUnitText(1, 38) = "m" & gsCubedSymbol & "          "
  msUnitText(2, 38) = "ft" & gsCubedSymbol & "         "
  msUnitText(3, 38) = "m" & gsCubedSymbol & "          "
  mfUnitConversion(2, 38) = 0.0283168
  mfUnitConversion(3, 38) = 1.0#
  mfUnitConversion(1, 38) = 1.0# ' for internal

  msUnitName(39) = "Volume Flow    "
  msUnitText(0, 39) = "m" & gsCubedSymbol & "/s        "
  msUnitText(1, 39) = "m" & gsCubedSymbol & "/s        "
  msUnitText(2, 39) = "ft" & gsCubedSymbol & "/min     "
  msUnitText(3, 39) = "m" & gsCubedSymbol & "/s        "
  mfUnitConversion(2, 39) = 0.000472
  mfUnitConversion(3, 39) = 1.0#
  mfUnitConversion(1, 39) = 1.0# ' for internal

  msUnitName(40) = "Power          "
  msUnitText(0, 40) = "W           "
  msUnitText(1, 40) = "kW          "
  msUnitText(2, 40) = "hp          "
  msUnitText(3, 40) = "kW          "
  mfUnitConversion(2, 40) = 745.7
  mfUnitConversion(3, 40) = 1000.0#
  mfUnitConversion(1, 40) = 1000.0#

  msUnitName(41) = "Diffusion coeff"
  msUnitText(0, 41) = "m" & gsSquaredSymbol & "/s        "
  msUnitText(1, 41) = "m" & gsSquaredSymbol & "/s        "
  msUnitText(2, 41) = "ft" & gsSquaredSymbol & "/h       "
  msUnitText(3, 41) = "m" & gsSquaredSymbol & "/s        "
  mfUnitConversion(2, 41) = 0.0000258064
  mfUnitConversion(3, 41) = 1.0#
  mfUnitConversion(1, 41) = 1.0# ' for internal

  msUnitName(42) = "Bolt Area"
  msUnitText(0, 42) = "m" & gsSquaredSymbol
  msUnitText(1, 42) = "mm" & gsSquaredSymbol
  msUnitText(2, 42) = "in" & gsSquaredSymbol
  msUnitText(3, 42) = "mm" & gsSquaredSymbol
  mfUnitConversion(2, 42) = 0.00064516
  mfUnitConversion(3, 42) = 0.000001
  mfUnitConversion(1, 42) = 0.000001 ' for internal

  msUnitName(43) = "Design Stress"
  msUnitText(0, 43) = "Pa"
  msUnitText(1, 43) = "MPa"
  msUnitText(2, 43) = "psi"
  msUnitText(3, 43) = "N/mm" & gsSquaredSymbol
  ' Columns 1 and 3 pass values through with factor 1, while psi is multiplied by 0.006894757, so
  ' 1000 psi becomes about 6.89 in the internal value.
  mfUnitConversion(2, 43) = 0.006894757
  mfUnitConversion(3, 43) = 1.0#
  mfUnitConversion(1, 43) = 1.0#  ' for internal

  msUnitName(44) = "Coefficient of Expansion"
  msUnitText(0, 44) = "m/m/K"
  msUnitText(1, 44) = "mm/mm/" & gsDegreesSymbol & "C"
  msUnitText(2, 44) = "in/in/" & gsDegreesSymbol & "F"
  msUnitText(3, 44) = "mm/mm/" & gsDegreesSymbol & "C"
  ' A per-°F expansion rate is multiplied by 1.8 to give the per-degree Celsius or kelvin rate.
  mfUnitConversion(2, 44) = 1.8
  mfUnitConversion(3, 44) = 1.0#
  mfUnitConversion(1, 44) = 1.0#  ' for internal

  msUnitName(45) = "Force"
  msUnitText(0, 45) = "N"
  msUnitText(1, 45) = "N"
  msUnitText(2, 45) = "lbf"
  msUnitText(3, 45) = "N"
  mfUnitConversion(2, 45) = 4.44822
  mfUnitConversion(3, 45) = 1.0#
  mfUnitConversion(1, 45) = 1.0#

  msUnitName(46) = "Moment/Torque"
  msUnitText(0, 46) = "N m"
  msUnitText(1, 46) = "N m"
  msUnitText(2, 46) = "ft lbf"
  msUnitText(3, 46) = "N m"
  mfUnitConversion(2, 46) = 1.355817
  mfUnitConversion(3, 46) = 1.0#
  mfUnitConversion(1, 46) = 1.0#

  msUnitName(47) = "Angular"
  msUnitText(0, 47) = "degrees"
  msUnitText(1, 47) = "degrees"
  msUnitText(2, 47) = "degrees"
  msUnitText(3, 47) = "degrees"
  mfUnitConversion(2, 47) = 1.0#
  mfUnitConversion(3, 47) = 1.0#
  mfUnitConversion(1, 47) = 1.0#

  msUnitName(48) = "Spring Rate"
  msUnitText(0, 48) = "N/m"
  msUnitText(1, 48) = "N/mm"
  msUnitText(2, 48) = "lbf/in"
  msUnitText(3, 48) = "N/mm"
  ' This factor converts lbf/in into the same internal value that N/mm keeps at factor 1, so 100
  ' lbf/in becomes about 17.5.
  mfUnitConversion(2, 48) = 0.17512828
  mfUnitConversion(3, 48) = 1.0#
  mfUnitConversion(1, 48) = 1.0#

  End Sub

End Module

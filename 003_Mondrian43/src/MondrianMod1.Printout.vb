' Writes the model's text results to the open output files numbered 11, 15, 16 and 17, and is
' called with the current subset, run, year and day indices. Each file gets a one-time banner when
' the indices first match its start condition: the 16 shared OutputComments lines, column
' definitions and a comma-separated header row. Data rows are then written on later matching days.
' Every row is laid out with TAB stops taken from the local POINTER array, ten characters apart,
' and each value is formatted and followed by a comma, so the text reads both as fixed columns and
' as CSV. The main summary file is written whenever the day is 365, while the other three are
' written only when PrintSuppress is off. The yearly totals, counters and individual arrays it
' prints are only read here; nothing in this routine resets them.
Imports System.Math

Partial Module MondrianMod1

    '*************************************************************************************************
    Private Sub Printout(ByVal iinsubset As Short, ByVal irun As Short, _
                         ByVal iyr As Short, ByVal iday As Short)
        '*************************************************************************************************
        'This subroutine generates the output files.  There are several output files.
        'All of these files have a common first form.

        'The format of the header lines means that data files have different numbers of columns
        'depending on different options (for example, depending on whether spatial output is turned on).
        'We wouldn't set up a header line until we know how many output columns there will be.
        '   POINTER(1) is the location where the print is to begin.
        Dim POINTER(150) As Short
        ' Both k and i are Short. k walks the 16 banner lines, the five species slots and the 15
        ' parameter-change columns, and i fills POINTER.
        Dim k, i As Short
        ' Declared Integer rather than Short. ind runs up to iindmax(k) for a species, and parent
        ' holds an individual index read back from pgr.
        Dim ind, parent As Integer

        'Variables to output
        'Parent group growth patterns
        Dim AvgPropBGC(5) As Single
        ' Both per-species arrays use slots 1 to 5, and slot 0 is never used. They are refilled on
        ' every day-365 call before the main row is printed, so no value carries over between
        ' years.
        Dim RGRLgtModAvg(5) As Single

        '----------------------------------------------------------------------------------
        If (irun = 1 And iyr = 1 And iday = 1 And iinsubset = 1) Then

            'Notes to append to each output file, with spaces where filled in by the
            'model as the simulation progresses.
            OutputComments(1) = "Mondrian model results: date " & DateString & " time " & TimeString
            ' The section titles sit in slots 2, 5, 8 and 11. Slots 3-4, 6-7 and 12-13 below them
            ' are not written by this routine and keep whatever the shared array already holds.
            OutputComments(2) = "*** User comments from the seed input file:"
            OutputComments(5) = "*** User comments from the parameter input file:"
            OutputComments(8) = "*** User comments from the batch input file (large sets of runs only):"
            OutputComments(11) = "*** User comments from the scenario input file:"

            'Save comments from the one-if-bys that are overwritten in the runset (large)
            If Not LargeRunSet Then
                ' Outside a large run set there is no batch file text, so the two slots under the
                ' batch title are set to "n/a". In a large run set, slots 9 and 10 are left
                ' exactly as they are.
                OutputComments(9) = "n/a"
                OutputComments(10) = "n/a"
            End If

            OutputComments(14) = ""
            OutputComments(16) = ""

        End If
        '----------------------------------------------------------------------------------

        'Calculate the pointers - used to insert specifc formats - for the main output file 1
        POINTER(1) = 1
        ' POINTER(1) is column 1 and every later stop is 10*(i-1). For example, POINTER(2)=10,
        ' POINTER(88)=870 and POINTER(103)=1020. The main file's row needs stops up to 103, which
        ' is why this first fill runs to 110. POINTER is local, so it is rebuilt on every call.
        For i = 2 To 110
            POINTER(i) = 10 * (i - 1)
        Next i

        Dim LRParaChangeNameTemp As String    'variables needed to set up main output file
        ' This string is used only in the main file's header row. It supplies the names for the 15
        ' trailing parameter-change columns, joined with ", " in index order 1 to 15.
        If LargeRunSet Then
            LRParaChangeNameTemp = LRParaChangeName(1) & ", " & LRParaChangeName(2) & ", " & _
                        LRParaChangeName(3) & ", " & LRParaChangeName(4) & ", " & _
                        LRParaChangeName(5) & ", " & LRParaChangeName(6) & ", " & _
                        LRParaChangeName(7) & ", " & LRParaChangeName(8) & ", " & _
                        LRParaChangeName(9) & ", " & LRParaChangeName(10) & ", " & _
                        LRParaChangeName(11) & ", " & LRParaChangeName(12) & ", " & _
                        LRParaChangeName(13) & ", " & LRParaChangeName(14) & ", " & _
                        LRParaChangeName(15)
        Else
            ' The placeholder names are numbered 1 to 15, so the header keeps the same column
            ' count whether or not a large run set is active. Each data row still prints 15 values
            ' from LRParaChangeVals after sppcomb and iinsset.
            LRParaChangeNameTemp = "n/a-1,    " & _
                              "n/a-2,    " & _
                              "n/a-3,    " & _
                              "n/a-4,    " & _
                              "n/a-5,    " & _
                              "n/a-6,    " & _
                              "n/a-7,    " & _
                              "n/a-8,    " & _
                              "n/a-9,   n/a-10,   n/a-11,   " & _
                              "n/a-12,   n/a-13,   n/a-14,   n/a-15"
        End If

        '2.  MAIN SPECIES AND ECOSYSTEM SUMMARY OUTPUT - Output every year, all species summed
        If ((irun = 1) And (iyr = 1) And (iday = 365) And (iinsubset = 1)) Then

            ' This block runs only when subset, run and year are all 1 and the day is 365. The
            ' same call then falls into the day-365 row block below, so the header is immediately
            ' followed by the first data row. Slot 15 must be set before the banner loop, because
            ' the later blocks overwrite it with their own titles.
            OutputComments(15) = "This is the master main output file."

            ' The banner is 16 lines long and is written in slot order. Whatever the shared array
            ' holds in each slot is written verbatim, including empty strings.
            For k = 1 To 16
                PrintLine(11, OutputComments(k))
            Next k
            ' The definitions are listed in the same order as the header row and the Print calls
            ' below, grouped into species results, pools, N fluxes, C fluxes, error checks and run
            ' indices.
            PrintLine(11, "*** Definitions of column headings in order: (for more info. see User Guide)")
            PrintLine(11, "year:  year of model run")
            PrintLine(11, "")
            PrintLine(11, "*** Species specific results:  ")
            PrintLine(11, "wrdens-1: winter rhizome density of species 1 [n/m2]")
            PrintLine(11, "wrdens-2: winter rhizome density of species 2 [n/m2]")
            PrintLine(11, "wrdens-3: winter rhizome density of species 3 [n/m2]")
            PrintLine(11, "wrdens-4: winter rhizome density of species 4 [n/m2]")
            PrintLine(11, "wrdens-5: winter rhizome density of species 5 [n/m2]")
            PrintLine(11, "gsdens-1: growing season stem density (living) of species 1 on date MGSPrintDay [n/m2]")
            PrintLine(11, "gsdens-2: growing season stem density (living) of species 2 on date MGSPrintDay [n/m2]")
            PrintLine(11, "gsdens-3: growing season stem density (living) of species 3 on date MGSPrintDay [n/m2]")
            PrintLine(11, "gsdens-4: growing season stem density (living) of species 4 on date MGSPrintDay [n/m2]")
            PrintLine(11, "gsdens-5: growing season stem density (living) of species 5 on date MGSPrintDay [n/m2]")
            PrintLine(11, "ABNPP-1:  above + belowground NPP for species 1 [gC/m2y]")
            PrintLine(11, "ABNPP-2:  above + belowground NPP for species 2 [gC/m2y]")
            PrintLine(11, "ABNPP-3:  above + belowground NPP for species 3 [gC/m2y]")
            PrintLine(11, "ABNPP-4:  above + belowground NPP for species 4 [gC/m2y]")
            PrintLine(11, "ABNPP-5:  above + belowground NPP for species 5 [gC/m2y]")
            PrintLine(11, "ANPP-1:   aboveground NPP for species 1 [gC/m2y]")
            PrintLine(11, "ANPP-2:   aboveground NPP for species 2 [gC/m2y]")
            PrintLine(11, "ANPP-3:   aboveground NPP for species 3 [gC/m2y]")
            PrintLine(11, "ANPP-4:   aboveground NPP for species 4 [gC/m2y]")
            PrintLine(11, "ANPP-5:   aboveground NPP for species 5 [gC/m2y]")
            PrintLine(11, "AGC/ind1: average aboveground (stem) C per individual with nonzero aboveground (stem) C on date MGSPrintDay: species 1 [gC]")
            PrintLine(11, "AGC/ind2: average aboveground (stem) C per individual with nonzero aboveground (stem) C on date MGSPrintDay: species 2 [gC]")
            PrintLine(11, "AGC/ind3: average aboveground (stem) C per individual with nonzero aboveground (stem) C on date MGSPrintDay: species 3 [gC]")
            PrintLine(11, "AGC/ind4: average aboveground (stem) C per individual with nonzero aboveground (stem) C on date MGSPrintDay: species 4 [gC]")
            PrintLine(11, "AGC/ind5: average aboveground (stem) C per individual with nonzero aboveground (stem) C on date MGSPrintDay: species 5 [gC]")
            PrintLine(11, "PBGCNN-1: spp 1 PBGCNN (proportion of belowground C and N needed to make a stem)")
            PrintLine(11, "RGRLM-1:  spp 1 RGRLM (Relative Growth Rate light modifier, average across this species")
            PrintLine(11, "PBGCNN-2: spp 2 PBGCNN")
            PrintLine(11, "RGRLM-2:  spp 2 RGRLM")
            PrintLine(11, "PBGCNN-3: spp 3 PBGCNN")
            PrintLine(11, "RGRLM-3:  spp 3 RGRLM")
            PrintLine(11, "PBGCNN-4: spp 4 PBGCNN")
            PrintLine(11, "RGRLM-4:  spp 4 RGRLM")
            PrintLine(11, "PBGCNN-5: spp 5 PBGCNN")
            PrintLine(11, "RGRLM-5:  spp 5 RGRLM")
            PrintLine(11, "")
            PrintLine(11, "*** C and N pools:  ")
            PrintLine(11, "AGlit-C:  Aboveground litter C [gC/m2] pool averaged over all grid cells")
            PrintLine(11, "AGlit-N:  Aboveground litter N [gN/m2] pool averaged over all grid cells")
            PrintLine(11, "AGlit-t:  Aboveground litter layer thickness [meters], averaged over all grid cells")
            PrintLine(11, "BGlit-C:  Belowground litter C [gC/m2] pool averaged over all grid cells")
            PrintLine(11, "BGlit-N:  Belowground litter N [gN/m2] pool averaged over all grid cells")
            PrintLine(11, "BGlit-t:  Belowground litter layer thickness [meters], averaged over all grid cells")
            PrintLine(11, "MUCK-C:   MUCK C [gC/m2] pool averaged over all grid cells")
            PrintLine(11, "MUCK-N:   MUCK N [gN/m2] pool averaged over all grid cells")
            PrintLine(11, "MUCK-t:   MUCK thickness [meters] averaged over all grid cells")
            PrintLine(11, "MSOM-C:   Mineral soil organic matter C [gC/m2] pool averaged over all grid cells")
            PrintLine(11, "MSOM-N:   Mineral soil organic matter N [gN/m2] pool averaged over all grid cells")
            PrintLine(11, "GCP-N:    Sum of available inorganic N: NH4-N + NO3-N [gN/m2] pools, averaged over all grid cells ")
            PrintLine(11, "RNP-N:    Sum of available inorganic N: NH4-N + NO3-N [gN/m2] in the regional nutrient pool")
            PrintLine(11, "Ecos-C:   Sum of all C mass in the ecosystem: living + detritus [gC/m2]")
            PrintLine(11, "")
            PrintLine(11, "*** N fluxes:  ")
            PrintLine(11, "NH4-in:   NH4 flux into the ecosystem from all sources expressed as NH4-N [gN/m2y]")
            PrintLine(11, "NO3-in:   NO3 flux into the ecosystem from all sources expressed as NO3-N [gN/m2y]")
            PrintLine(11, "NH4-out:  NH4 in hydrologic flux leaving the ecosystem expressed as NH4-N [gN/m2y]")
            PrintLine(11, "NO3-out:  NO3 in hydrologic flux leaving the ecosystem expressed as NO3-N [gN/m2y]")
            PrintLine(11, "Ndexp:    Export of N in detritus leaving ecosystem in organic form [gN/m2y]")
            PrintLine(11, "Nmin-l:   N mineralization from litter pools [gN/m2y]")
            PrintLine(11, "Nmin-M:   N mineralization from MUCK pool [gN/m2y]")
            PrintLine(11, "Nmin-S:   N mineralization from MSOM pool [gN/m2y]")
            PrintLine(11, "Nitrif:   Nitrification flux [gN/m2y]")
            PrintLine(11, "N2-dntr:  N2-N Denitrification flux [gN/m2y]")
            PrintLine(11, "N2O-dntr: N2O-N Denitrification flux [gN/m2y]")
            PrintLine(11, "Ntrans:   NH4-N + NO3-N transfers (diffusion) between grid cells and regional pools [gN/m2y]")
            PrintLine(11, "NH4upt:   NH4 uptake by plants expressed as NH4-N [gN/m2y] averaged over all grid cells")
            PrintLine(11, "NO3upt:   NO3 uptake by plants expressed as NO3-N [gN/m2y] averaged over all grid cells")
            PrintLine(11, "NAGlitf:  organic N flux in production of aboveground litter [gN/m2y] averaged over all grid cells")
            PrintLine(11, "NBGlitf:  organic N flux in production of belowground litter [gN/m2y] averaged over all grid cells")
            PrintLine(11, "Nret-l:   ecosystem N retention of land N influx (precip not included as an influx); unitless")
            PrintLine(11, "Nret:     ecosystem N retention of all N influxes including precipitation; unitless")
            PrintLine(11, "")
            PrintLine(11, "*** C fluxes:  ")
            PrintLine(11, "ABNPP:    Above + below ground NPP of entire plant community [gC/m2y]")
            PrintLine(11, "NEP:      Net Ecosystem Productivity [gC/m2y]")
            PrintLine(11, "NEE:      Net Ecosystem Exchange of CO2 only [gC/m2y]")
            PrintLine(11, "CO2rh:    CO2-C flux from heterotrophic respiration [gC/m2y]")
            PrintLine(11, "CH4rh:    CH4-C emission flux from heterotrophic respiration (CH4 production minus oxidation) [gC/m2y]")
            PrintLine(11, "AGgrow:   C flux in aboveground growth of entire plant community [gC/m2y]")
            PrintLine(11, "BGalloc:  C flux in belowground allocation in entire plant community [gC/m2y]")
            PrintLine(11, "CAGlitf:  C flux in production of aboveground litter [gC/m2y]")
            PrintLine(11, "CBGlitf:  C flux in production of belowground litter [gC/m2y]")
            PrintLine(11, "Cdexp:    Export of C in detritus leaving ecosystem in organic form [gC/m2y]")
            PrintLine(11, "CtoMSOM:  C transferred to Mineral Soil Organic matter from litter and MUCK [gC/m2y]")
            PrintLine(11, "CtoMUCK:  C transferred to MUCK from litter pools [gC/m2y]")
            PrintLine(11, "")
            PrintLine(11, "*** Error checking:  ")
            PrintLine(11, "Cbal:     C mass balance check [g C]")
            PrintLine(11, "Nbal:     N mass balance check [g N]")
            PrintLine(11, "Errct:    Error counter (if 0 then no errors counted)")
            PrintLine(11, "Errlast:  Identifier for last error that was logged (if 0 then no errors logged)")
            PrintLine(11, "")
            PrintLine(11, "*** Run indentifier indices")
            PrintLine(11, "sto.rep:  run number in a set of stochastic replicates")
            PrintLine(11, "sppcomb:  species combination identifier number; used to chunk large run sets")
            PrintLine(11, "iinsset:  i in subset:  run number identifier used to chunk large run sets")
            ' The 15 trailing columns carry the names from LRParaChangeNameTemp. Outside a large
            ' run set they are the placeholders "n/a-1" to "n/a-15".
            PrintLine(11, "After these indices: up to 15 variables may be printed that represent parameter changes in batch sets")
            PrintLine(11, "")

            ' There are 87 named columns (year, 5 each of wrdens, gsdens, ABNPP, ANPP and AGC/ind,
            ' 10 interleaved PBGCNN/RGRLM, 14 pools, 18 N fluxes, 12 C fluxes, 4 checks and 3
            ' indices), followed by the 15 parameter names. These names must stay in the same
            ' order as POINTER(1) to POINTER(87) in the row below. Moving one without the other
            ' shifts every later column. Labels are padded so they roughly sit over the
            ' ten-character data slots.
            PrintLine(11, "year,    " & _
                          "wrdens-1, " & _
                          "wrdens-2, " & _
                          "wrdens-3, " & _
                          "wrdens-4, " & _
                          "wrdens-5, " & _
                          "gsdens-1, " & _
                          "gsdens-2, " & _
                          "gsdens-3, " & _
                          "gsdens-4, " & _
                          "gsdens-5, " & _
                          "ABNPP-1,  " & _
                          "ABNPP-2,  " & _
                          "ABNPP-3,  " & _
                          "ABNPP-4,  " & _
                          "ABNPP-5,  " & _
                          "ANPP-1,   " & _
                          "ANPP-2,   " & _
                          "ANPP-3,   " & _
                          "ANPP-4,   " & _
                          "ANPP-5,   " & _
                          "AGC/ind1, " & _
                          "AGC/ind2, " & _
                          "AGC/ind3, " & _
                          "AGC/ind4, " & _
                          "AGC/ind5, " & _
                          "PBGCNN-1, " & _
                          "RGRLM-1,  " & _
                          "PBGCNN-2, " & _
                          "RGRLM-2,  " & _
                          "PBGCNN-3, " & _
                          "RGRLM-3,  " & _
                          "PBGCNN-4, " & _
                          "RGRLM-4,  " & _
                          "PBGCNN-5, " & _
                          "RGRLM-5,  " & _
                          "AGlit-C,  " & _
                          "AGlit-N,  " & _
                          "AGlit-t,  " & _
                          "BGlit-C,  " & _
                          "BGlit-N,  " & _
                          "BGlit-t,  " & _
                          "MUCK-C,   " & _
                          "MUCK-N,   " & _
                          "MUCK-t,   " & _
                          "MSOM-C,   " & _
                          "MSOM-N,   " & _
                          "GCP-N,    " & _
                          "RNP-N,    " & _
                          "Ecos-C,   " & _
                          "NH4-in,   " & _
                          "NO3-in,   " & _
                          "NH4-out,  " & _
                          "NO3-out,  " & _
                          "Ndexp,    " & _
                          "Nmin-l,   " & _
                          "Nmin-M,   " & _
                          "Nmin-S,   " & _
                          "Nitrif,   " & _
                          "N2-dntr,  " & _
                          "N2O-dntr, " & _
                          "Ntrans,   " & _
                          "NH4upt,   " & _
                          "NO3upt,   " & _
                          "NAGlitf,  " & _
                          "NBGlitf,  " & _
                          "Nret-l,   " & _
                          "Nret,     " & _
                          "ABNPP,    " & _
                          "NEP,      " & _
                          "NEE,      " & _
                          "CO2rh,    " & _
                          "CH4rh,    " & _
                          "AGgrow,   " & _
                          "BGalloc,  " & _
                          "CAGlitf,  " & _
                          "CBGlitf,  " & _
                          "Cdexp,    " & _
                          "CtoMSOM,  " & _
                          "CtoMUCK,  " & _
                          "CBal,     " & _
                          "NBal,     " & _
                          "ErrCt,    " & _
                          "ErrLast,  " & _
                          "sto.rep,  " & _
                          "sppcomb,  " & _
                          "iinsset,  " & _
                          LRParaChangeNameTemp)
        End If

        'Set up this output row
        If (iday = 365) Then

            'Convert avg parent modifiers to averages
            For k = 1 To 5
                ' Each species average is its yearly total divided by its count of contributions.
                ' For example, a total of 12.6 over 42 entries prints 0.30. A zero or negative
                ' count gives 0 instead of dividing.
                If (PropBGCNneedAnnNum(k) > 0) Then
                    AvgPropBGC(k) = PropBGCNneedAnnTot(k) / (PropBGCNneedAnnNum(k))
                Else
                    AvgPropBGC(k) = 0.0!
                End If
                ' The light modifier average is built the same way as the one above. For example,
                ' a sum of 18.0 over 24 entries gives 0.75, and a species with no recorded values
                ' prints 0.00.
                If (RGRLgtModNum(k) > 0) Then
                    RGRLgtModAvg(k) = RGRLgtModSum(k) / (RGRLgtModNum(k))
                Else
                    RGRLgtModAvg(k) = 0.0!
                End If
            Next k

            'Calculate N retention factors
            Dim NRetAll As Single
            ' Land retention is one minus the share of land influx lost through hydrologic NH4 and
            ' NO3 export, detrital export and both denitrification fluxes. For example, losses of
            ' 2 against a land influx of 10 give 1 - 0.2 = 0.8. Losses larger than the influx make
            ' the value negative.
            Dim NRetLand As Single = (1.0! - _
                (((NH4NhydexpYr + NO3NhydexpYr + NdetexpYr + N2DntrYr + N2ODntrYr) / _
                                                        NinfluxLandYr)))
            ' The value is floored at -999. With Single arithmetic, a zero land influx and
            ' positive losses give negative infinity, which this floor turns into -999 so the
            ' column holds a finite number.
            If NRetLand < -999.0! Then
                NRetLand = -999.0!
            End If
            ' Overall retention uses the same losses but divides by the total NH4-N plus NO3-N
            ' influx, precipitation included. For example, losses of 3 against an influx of 12
            ' give 0.75. Unlike land retention, this value is not floored.
            NRetAll = (1.0! - _
                (((NH4NhydexpYr + NO3NhydexpYr + NdetexpYr + N2DntrYr + N2ODntrYr) / _
                                                        (NH4NinfluxYr + NO3NinfluxYr))))

            'Print the output for main output file.
            'This can be modified to be compatible with the set up of output files
            'in old versions.  The output file has a speific format to be 
            'compatible with Excel
            Print(11, TAB(POINTER(1)), Format(iyr, "0") & ",")
            ' Grid-wide totals are divided by GridArea to give per-square-metre densities. For
            ' example, 500 winter rhizomes of species 1 over a GridArea of 25 prints "20.0,". Each
            ' field starts at its own TAB stop, so a value sits in a ten-character slot.
            Print(11, TAB(POINTER(2)), Format(SppRhiz(1) / GridArea, "0.0") & ",")
            Print(11, TAB(POINTER(3)), Format(SppRhiz(2) / GridArea, "0.0") & ",")
            Print(11, TAB(POINTER(4)), Format(SppRhiz(3) / GridArea, "0.0") & ",")
            Print(11, TAB(POINTER(5)), Format(SppRhiz(4) / GridArea, "0.0") & ",")
            Print(11, TAB(POINTER(6)), Format(SppRhiz(5) / GridArea, "0.0") & ",")
            ' Stem counts are converted to densities the same way as rhizomes. They reflect
            ' SppStems as it stands on this day-365 call.
            Print(11, TAB(POINTER(7)), Format(SppStems(1) / GridArea, "0.0") & ",")
            Print(11, TAB(POINTER(8)), Format(SppStems(2) / GridArea, "0.0") & ",")
            Print(11, TAB(POINTER(9)), Format(SppStems(3) / GridArea, "0.0") & ",")
            Print(11, TAB(POINTER(10)), Format(SppStems(4) / GridArea, "0.0") & ",")
            Print(11, TAB(POINTER(11)), Format(SppStems(5) / GridArea, "0.0") & ",")
            ' Per-species NPP is printed as stored, with no division by GridArea, to one decimal.
            Print(11, TAB(POINTER(12)), Format(CNPPYrSpp(1), "0.0") & ",")
            Print(11, TAB(POINTER(13)), Format(CNPPYrSpp(2), "0.0") & ",")
            Print(11, TAB(POINTER(14)), Format(CNPPYrSpp(3), "0.0") & ",")
            Print(11, TAB(POINTER(15)), Format(CNPPYrSpp(4), "0.0") & ",")
            Print(11, TAB(POINTER(16)), Format(CNPPYrSpp(5), "0.0") & ",")
            ' Aboveground NPP per species is also printed unscaled, in the same five-column order
            ' as the species NPP columns.
            Print(11, TAB(POINTER(17)), Format(CANPPYrSpp(1), "0.0") & ",")
            Print(11, TAB(POINTER(18)), Format(CANPPYrSpp(2), "0.0") & ",")
            Print(11, TAB(POINTER(19)), Format(CANPPYrSpp(3), "0.0") & ",")
            Print(11, TAB(POINTER(20)), Format(CANPPYrSpp(4), "0.0") & ",")
            Print(11, TAB(POINTER(21)), Format(CANPPYrSpp(5), "0.0") & ",")
            ' Mean aboveground C per stem is guarded against species with no stems. For example,
            ' SppAGCsum of 30 over 12 stems prints "2.5000,", and a species with zero stems prints
            ' "0.0000," instead of dividing by zero.
            Print(11, TAB(POINTER(22)), Format(If(SppStems(1) > 0, SppAGCsum(1) / SppStems(1), 0.0!), "0.0000") & ",")
            Print(11, TAB(POINTER(23)), Format(If(SppStems(2) > 0, SppAGCsum(2) / SppStems(2), 0.0!), "0.0000") & ",")
            Print(11, TAB(POINTER(24)), Format(If(SppStems(3) > 0, SppAGCsum(3) / SppStems(3), 0.0!), "0.0000") & ",")
            Print(11, TAB(POINTER(25)), Format(If(SppStems(4) > 0, SppAGCsum(4) / SppStems(4), 0.0!), "0.0000") & ",")
            Print(11, TAB(POINTER(26)), Format(If(SppStems(5) > 0, SppAGCsum(5) / SppStems(5), 0.0!), "0.0000") & ",")
            ' The two per-species averages alternate, PBGCNN then RGRLM for species 1, then the
            ' same pair for species 2 and so on. This interleaving matches the header, unlike the
            ' grouped-by-variable order of the earlier species columns.
            Print(11, TAB(POINTER(27)), Format(AvgPropBGC(1), "0.00") & ",")
            Print(11, TAB(POINTER(28)), Format(RGRLgtModAvg(1), "0.00") & ",")
            Print(11, TAB(POINTER(29)), Format(AvgPropBGC(2), "0.00") & ",")
            Print(11, TAB(POINTER(30)), Format(RGRLgtModAvg(2), "0.00") & ",")
            Print(11, TAB(POINTER(31)), Format(AvgPropBGC(3), "0.00") & ",")
            Print(11, TAB(POINTER(32)), Format(RGRLgtModAvg(3), "0.00") & ",")
            Print(11, TAB(POINTER(33)), Format(AvgPropBGC(4), "0.00") & ",")
            Print(11, TAB(POINTER(34)), Format(RGRLgtModAvg(4), "0.00") & ",")
            Print(11, TAB(POINTER(35)), Format(AvgPropBGC(5), "0.00") & ",")
            Print(11, TAB(POINTER(36)), Format(RGRLgtModAvg(5), "0.00") & ",")
            ' The litter, MUCK and MSOM C and N sums, and the inorganic N sum, are totals over the
            ' grid. Dividing by GridArea gives per-square-metre pools.
            Print(11, TAB(POINTER(37)), Format(GCPAGlitCsum / GridArea, "0.0") & ",")
            Print(11, TAB(POINTER(38)), Format(GCPAGlitNsum / GridArea, "0.0") & ",")
            ' The thickness of each layer is the difference between the first two entries of its
            ' vertical-dimension array. It is printed in metres to three decimals and is not
            ' divided by GridArea.
            Print(11, TAB(POINTER(39)), Format((AGLvertdim(1) - AGLvertdim(2)), "0.000") & ",")
            Print(11, TAB(POINTER(40)), Format(GCPBGlitCsum / GridArea, "0.0") & ",")
            Print(11, TAB(POINTER(41)), Format(GCPBGlitNsum / GridArea, "0.0") & ",")
            Print(11, TAB(POINTER(42)), Format((BGLvertdim(1) - BGLvertdim(2)), "0.000") & ",")
            Print(11, TAB(POINTER(43)), Format(GCPMUCKCsum / GridArea, "0.0") & ",")
            Print(11, TAB(POINTER(44)), Format(GCPMUCKNsum / GridArea, "0.0") & ",")
            Print(11, TAB(POINTER(45)), Format((MUCKvertdim(1) - MUCKvertdim(2)), "0.000") & ",")
            Print(11, TAB(POINTER(46)), Format(GCPMSOMCsum / GridArea, "0.0") & ",")
            Print(11, TAB(POINTER(47)), Format(GCPMSOMNsum / GridArea, "0.0") & ",")
            Print(11, TAB(POINTER(48)), Format(GCPINsum / GridArea, "0.0") & ",")
            ' The regional nutrient pool column adds its first two entries, which the header
            ' describes as NH4-N and NO3-N, before dividing by GridArea.
            Print(11, TAB(POINTER(49)), Format((RNP(1) + RNP(2)) / GridArea, "0.0") & ",")
            Print(11, TAB(POINTER(50)), Format(EcosystemC / GridArea, "0.0") & ",")
            ' The yearly N fluxes from here through the retention columns are printed as stored,
            ' without area scaling, mostly to two decimals. N2O denitrification in column 61 gets
            ' three decimals.
            Print(11, TAB(POINTER(51)), Format(NH4NinfluxYr, "0.00") & ",")
            Print(11, TAB(POINTER(52)), Format(NO3NinfluxYr, "0.00") & ",")
            Print(11, TAB(POINTER(53)), Format(NH4NhydexpYr, "0.00") & ",")
            Print(11, TAB(POINTER(54)), Format(NO3NhydexpYr, "0.00") & ",")
            Print(11, TAB(POINTER(55)), Format(NdetexpYr, "0.00") & ",")
            Print(11, TAB(POINTER(56)), Format(LitNminYr, "0.00") & ",")
            Print(11, TAB(POINTER(57)), Format(MUCKNminYr, "0.00") & ",")
            Print(11, TAB(POINTER(58)), Format(MSOMNminYr, "0.00") & ",")
            Print(11, TAB(POINTER(59)), Format(NitrifYr, "0.00") & ",")
            Print(11, TAB(POINTER(60)), Format(N2DntrYr, "0.00") & ",")
            Print(11, TAB(POINTER(61)), Format(N2ODntrYr, "0.000") & ",")
            Print(11, TAB(POINTER(62)), Format(NtransYr, "0.00") & ",")
            Print(11, TAB(POINTER(63)), Format(NH4NUptakeYr, "0.00") & ",")
            Print(11, TAB(POINTER(64)), Format(NO3NUptakeYr, "0.00") & ",")
            Print(11, TAB(POINTER(65)), Format(NAGltrfallYr, "0.00") & ",")
            Print(11, TAB(POINTER(66)), Format(NBGltrfallYr, "0.00") & ",")
            ' These two columns print the retention ratios worked out above. NRetLand can
            ' therefore show -999.00 when its floor was applied.
            Print(11, TAB(POINTER(67)), Format(NRetLand, "0.00") & ",")
            Print(11, TAB(POINTER(68)), Format(NRetAll, "0.00") & ",")
            ' The yearly C fluxes are printed as stored, to one decimal, in the order of the
            ' header's C flux section.
            Print(11, TAB(POINTER(69)), Format(CNPPYr, "0.0") & ",")
            Print(11, TAB(POINTER(70)), Format(CNEPYr, "0.0") & ",")
            Print(11, TAB(POINTER(71)), Format(CNEEYr, "0.0") & ",")
            Print(11, TAB(POINTER(72)), Format(CO2CRespYr, "0.0") & ",")
            Print(11, TAB(POINTER(73)), Format(CH4CRespYr, "0.0") & ",")
            Print(11, TAB(POINTER(74)), Format(CAGgrowthYr, "0.0") & ",")
            Print(11, TAB(POINTER(75)), Format(CBGallocYr, "0.0") & ",")
            Print(11, TAB(POINTER(76)), Format(CAGltrfallYr, "0.0") & ",")
            Print(11, TAB(POINTER(77)), Format(CBGltrfallYr, "0.0") & ",")
            Print(11, TAB(POINTER(78)), Format(CdetExpYr, "0.0") & ",")
            Print(11, TAB(POINTER(79)), Format(CtoMSOMYr, "0.0") & ",")
            Print(11, TAB(POINTER(80)), Format(CtoMUCKYr, "0.0") & ",")
            ' The C balance is printed with no decimals and the N balance with one decimal.
            ' ErrCount and ErrLast are written as whole numbers.
            Print(11, TAB(POINTER(81)), Format(Cmassbal, "0") & ",")
            Print(11, TAB(POINTER(82)), Format(Nmassbal, "0.0") & ",")
            Print(11, TAB(POINTER(83)), Format(ErrCount, "0") & ",")
            Print(11, TAB(POINTER(84)), Format(ErrLast, "0") & ",")
            ' The sto.rep column is the current irun value, and iinsset is the iinsubset argument.
            ' Together with sppcomb, these identify which run and subset produced the row.
            Print(11, TAB(POINTER(85)), Format(irun, "0") & ",")
            Print(11, TAB(POINTER(86)), Format(sppcomb, "0") & ",")
            Print(11, TAB(POINTER(87)), Format(iinsubset, "0") & ",")

            For k = 1 To 15
                ' The 15 values come from the LRParaChangeVals row for this subset, at stops
                ' POINTER(88) to POINTER(102) (columns 870 to 1010). They are written unformatted,
                ' with ", " between them but none after the fifteenth, so the row does not end in
                ' a comma.
                Print(11, TAB(POINTER(87 + k)), LRParaChangeVals(iinsubset, k))
                If k < 15 Then
                    Print(11, ", ")
                End If
            Next k

            ' Printing an empty string at POINTER(103), column 1020, and using PrintLine closes
            ' the row. Without this call, the next year's first field would continue on the same
            ' line.
            PrintLine(11, TAB(POINTER(103)), "")

        End If

        ' Only the genet, logical-flow and branching files are skipped when PrintSuppress is set.
        ' The main summary above is written regardless.
        If Not PrintSuppress Then
            ' This recomputes the same values the first loop gave for stops 2 to 99. Stops 100 to
            ' 110 keep their earlier values, and these files use at most 25 stops.
            POINTER(1) = 1
            For i = 2 To 99
                POINTER(i) = 10 * (i - 1)
            Next i

            '-------------------------------------------------------------
            '5.  GROWING SEASON GENET AND RAMET DISTRIBUTION THROUGH THE GRID
            ' Output this only for the final year
            If irun = nStochasticRuns And iyr = Runyears And iday = 365 Then

                ' The genet and ramet file's banner and rows are both written only on day 365 of
                ' the last year of the last stochastic run, so the file holds one end-of-run
                ' snapshot.
                OutputComments(15) = "Genet and ramet info for all individuals with belowground tissue, at end of model run. "

                For k = 1 To 16
                    PrintLine(15, OutputComments(k))
                Next k
                PrintLine(15, "Explanations of column headings:")

                PrintLine(15, "irun:  number of model run in set of stochastic reps")
                PrintLine(15, "year:  year of model run")
                PrintLine(15, "day:   day of year")
                PrintLine(15, "spp:   species number")
                PrintLine(15, "indiv: identifier index of individual; used in model code")
                PrintLine(15, "genet: genet number within this species")
                PrintLine(15, "repro: has this individual reproduced vegetatively yet?  (0 = no; 1 = yes)")
                PrintLine(15, "age [y]:  age of this individual in years (0 = less than 1 year)")
                PrintLine(15, "x loc: x coordinate; meters")
                PrintLine(15, "y loc: y coordinate; meters")
                PrintLine(15, "x gloc:  grid cell number in x dimension")
                PrintLine(15, "y gloc:  grid cell number in y dimension")
                PrintLine(15, "C BG:  C mass belowground [grams]")
                PrintLine(15, "N BG:  N mass belowground [grams]")
                PrintLine(15, "C AG:  C mass aboveground [grams]")
                PrintLine(15, "N AG:  N mass aboveground [grams]")
                PrintLine(15, "")

                ' The header has 16 columns, matching POINTER(1) to POINTER(16) in the row loop
                ' below.
                PrintLine(15, "irun,    year,     day,      spp,      indiv,    genet,    repro,    age,      x loc,    y loc,    x gloc,   y gloc,   C BG,     N BG,     C AG,     NAG")

            End If

            ' This uses the same condition as the header block, so in that single call the header
            ' is written first and the rows follow.
            If irun = nStochasticRuns And iyr = Runyears And iday = 365 Then
                For k = 1 To 5
                    ' Individual slots for species k run from 1 to iindmax(k). Every one of the
                    ' five species is scanned here, with no SppInclude check.
                    For ind = 1 To iindmax(k)
                        ' A slot is written if its PIP entry 3 is positive or either stored
                        ' coordinate is positive. Slots with neither are skipped entirely, not
                        ' written as zero rows.
                        If PIP(k, ind, 3) > 0 Or pil(k, ind, 1) > 0 Or pil(k, ind, 2) > 0 Then

                            'As above, this can be modified to be compatible with old
                            'code output order of columns, with small changes
                            Print(15, TAB(POINTER(1)), Format(irun, "0") & ",")
                            Print(15, TAB(POINTER(2)), Format(iyr, "0") & ",")
                            Print(15, TAB(POINTER(3)), Format(iday, "0") & ",")
                            Print(15, TAB(POINTER(4)), Format(k, "0") & ",")
                            Print(15, TAB(POINTER(5)), Format(ind, "0") & ",")
                            ' Following the header labels, pgr entries 1, 3 and 4 are printed as
                            ' the genet number, the vegetative-reproduction flag and the age.
                            Print(15, TAB(POINTER(6)), Format(pgr(k, ind, 1), "0") & ",")
                            Print(15, TAB(POINTER(7)), Format(pgr(k, ind, 3), "0") & ",")
                            Print(15, TAB(POINTER(8)), Format(pgr(k, ind, 4), "0") & ",")
                            Print(15, TAB(POINTER(9)), Format(pil(k, ind, 1), "0.00") & ",")
                            Print(15, TAB(POINTER(10)), Format(pil(k, ind, 2), "0.00") & ",")
                            ' The grid cell index is the 1-based cell count along each axis,
                            ' Int(coordinate / s) + 1. For example, x = 2.35 m with s = 0.5 gives
                            ' Int(4.7) + 1 = 5. A coordinate of exactly 0 falls in cell 1.
                            Print(15, TAB(POINTER(11)), Format(Int(pil(k, ind, 1) / s) + 1, "0") & ",")
                            Print(15, TAB(POINTER(12)), Format(Int(pil(k, ind, 2) / s) + 1, "0") & ",")
                            ' The C BG column is the sum of PIP entries 3 and 5. N BG, C AG and N
                            ' AG come from single entries 4, 1 and 2, in that order.
                            Print(15, TAB(POINTER(13)), Format(PIP(k, ind, 3) + PIP(k, ind, 5), "0.000") & ",")
                            Print(15, TAB(POINTER(14)), Format(PIP(k, ind, 4), "0.0000") & ",")
                            Print(15, TAB(POINTER(15)), Format(PIP(k, ind, 1), "0.000") & ",")
                            ' The last field uses PrintLine, so each individual gets exactly one
                            ' line and there is no trailing comma.
                            PrintLine(15, TAB(POINTER(16)), Format(PIP(k, ind, 2), "0.0000"))

                        End If
                    Next ind
                Next k
            End If
            '-------------------------------------------------------------------------------

            'Logical Flow Analysis
            'Save these for each run

            POINTER(1) = 1
            ' The stops are rebuilt again with the same 10-column spacing before the logical flow
            ' file is written.
            For i = 2 To 99
                POINTER(i) = 10 * (i - 1)
            Next i

            ' The logical flow banner is written on day 365 of year 1 of run 1. Unlike the main
            ' file, there is no subset condition here.
            If irun = 1 And iyr = 1 And iday = 365 Then

                OutputComments(15) = "Results of Logical Flow Analysis by Species, each year. "

                For k = 1 To 16
                    PrintLine(16, OutputComments(k))
                Next k
                PrintLine(16, " These are counters that represent various aspects of logical flow that can be used")
                PrintLine(16, "to understand the plant physiology, phenology, and competition in the model run.")
                PrintLine(16, " Each counter is incremented every time a condition occurs, for each individual plant")
                PrintLine(16, "each day.  Each counter is zeroed out and restarted at the start of each new year.")
                PrintLine(16, "")
                PrintLine(16, " These counters are defined as follows:")
                PrintLine(16, "c1 = uptake N demand was scaled back due to limitation of available inorg N in grid cell.")
                PrintLine(16, "c1/ind = counter 1 divided by current number of individuals (winter rhizomes) in the species.")
                PrintLine(16, "")
                PrintLine(16, "c2 = there is enough rhiz C, but not enough rhiz N, to est an AG stem without parental subsidy.")
                PrintLine(16, "c2/ind = counter 2 divided by current number of individuals (winter rhizomes) in the species.")
                PrintLine(16, "")
                PrintLine(16, "c3 = there is enough rhiz N, but not enough rhiz C, to est an AG stem without parental subsidy.")
                PrintLine(16, "c3/ind = counter 3 divided by current number of individuals (winter rhizomes) in the species.")
                PrintLine(16, "")
                PrintLine(16, "c4 = there is both enough rhiz C and N at same time to estab AG stem, with or without parental subsidy.")
                PrintLine(16, "      (i.e. total number of new aboveground stems created.)")
                PrintLine(16, "c4/ind = counter 4 divided by current number of individuals (winter rhizomes) in the species.")
                PrintLine(16, "")
                PrintLine(16, "c5 = aboveground growth limited becuase not enough N is in belowground part to send up.")
                PrintLine(16, "c5/ind = counter 5 divided by current number of individuals (winter rhizomes) in the species.")
                PrintLine(16, "")
                PrintLine(16, "c6 = (not currently used).")
                PrintLine(16, "c6/ind = (not currently used).")
                PrintLine(16, "")
                PrintLine(16, "c7 = number of individual-days that a living aboveground stem was completely submerged.")
                PrintLine(16, "c7/ind = counter 7 divided by current number of individuals (winter rhizomes) in the species.")
                PrintLine(16, "")
                PrintLine(16, "c8 = number of times an individual living stem was killed because it was submerged too long.")
                PrintLine(16, "c8/ind = counter 8 divided by current number of individuals (winter rhizomes) in the species.")
                PrintLine(16, "")
                PrintLine(16, "c9 = number of times a first new daughter rhizome node was created by a terminal node.")
                PrintLine(16, "c9/ind = counter 9 divided by current number of individuals (winter rhizomes) in the species.")
                PrintLine(16, "")
                PrintLine(16, "c10 = number of times a new terminal branch and daughter rhizome node were created by a terminal node.")
                PrintLine(16, "c10/ind = counter 10 divided by current number of individuals (winter rhizomes) in the species.")
                PrintLine(16, "")
                PrintLine(16, "c11 = number of times a new lateral branch and daughter rhizome node were created by a non-terminal node.")
                PrintLine(16, "c11/ind = counter 11 divided by current number of individuals (winter rhizomes) in the species.")
                PrintLine(16, "")

                ' The header has 25 columns: irun, year and species, then a raw count and a
                ' per-rhizome ratio for each of counters c1 to c11.
                PrintLine(16, "irun,    year,     species,  c1,       c1/ind,    c2,      c2/ind,   c3,       c3/ind,   " & _
                                "c4,       c4/ind,   c5,       c5/ind,   c6,       c6/ind,   c7,       c7/ind,   " & _
                                "c8,       c8/ind,   c9,       c9/ind,   c10,      c10/ind,  c11,      c11/ind")

            End If '   irun.EQ.1, year.EQ.1

            'Print the results at the end of each year
            If iday = 365 Then '  printing only at year end keeps a 5-species run from slowing to 10-15 min
                ' One row is written for every species slot 1 to 5 at each year end, even if the
                ' species is absent. That way each year contributes five lines.
                For k = 1 To 5
                    Print(16, TAB(POINTER(1)), Format(irun, "0") & ",")
                    Print(16, TAB(POINTER(2)), Format(iyr, "0") & ",")
                    Print(16, TAB(POINTER(3)), Format(k, "0") & ",")
                    ' The ratios divide by the species' rhizome count. When there are no rhizomes,
                    ' the row is ended right after the irun, year and species fields, and the
                    ' counters are not printed.
                    If SppRhiz(k) > 0 Then
                        Print(16, TAB(POINTER(4)), Format(LFASpp(k, 1), "0") & ",")
                        ' Each ratio is the counter divided by SppRhiz(k). For example,
                        ' LFASpp(k,4) = 120 over 40 rhizomes prints "3.0,". Counters c1 to c5 use
                        ' one decimal.
                        Print(16, TAB(POINTER(5)), Format(LFASpp(k, 1) / SppRhiz(k), "0.0") & ",")
                        Print(16, TAB(POINTER(6)), Format(LFASpp(k, 2), "0") & ",")
                        Print(16, TAB(POINTER(7)), Format(LFASpp(k, 2) / SppRhiz(k), "0.0") & ",")
                        Print(16, TAB(POINTER(8)), Format(LFASpp(k, 3), "0") & ",")
                        Print(16, TAB(POINTER(9)), Format(LFASpp(k, 3) / SppRhiz(k), "0.0") & ",")
                        Print(16, TAB(POINTER(10)), Format(LFASpp(k, 4), "0") & ",")
                        Print(16, TAB(POINTER(11)), Format(LFASpp(k, 4) / SppRhiz(k), "0.0") & ",")
                        Print(16, TAB(POINTER(12)), Format(LFASpp(k, 5), "0") & ",")
                        Print(16, TAB(POINTER(13)), Format(LFASpp(k, 5) / SppRhiz(k), "0.0") & ",")
                        Print(16, TAB(POINTER(14)), Format(LFASpp(k, 6), "0") & ",")
                        ' From c6 onward, the ratios are printed to two decimals instead of one.
                        Print(16, TAB(POINTER(15)), Format(LFASpp(k, 6) / SppRhiz(k), "0.00") & ",")
                        Print(16, TAB(POINTER(16)), Format(LFASpp(k, 7), "0") & ",")
                        Print(16, TAB(POINTER(17)), Format(LFASpp(k, 7) / SppRhiz(k), "0.00") & ",")
                        Print(16, TAB(POINTER(18)), Format(LFASpp(k, 8), "0") & ",")
                        Print(16, TAB(POINTER(19)), Format(LFASpp(k, 8) / SppRhiz(k), "0.00") & ",")
                        Print(16, TAB(POINTER(20)), Format(LFASpp(k, 9), "0") & ",")
                        Print(16, TAB(POINTER(21)), Format(LFASpp(k, 9) / SppRhiz(k), "0.00") & ",")
                        Print(16, TAB(POINTER(22)), Format(LFASpp(k, 10), "0") & ",")
                        Print(16, TAB(POINTER(23)), Format(LFASpp(k, 10) / SppRhiz(k), "0.00") & ",")
                        Print(16, TAB(POINTER(24)), Format(LFASpp(k, 11), "0") & ",")
                        ' The c11 ratio closes the row with PrintLine and no trailing comma.
                        PrintLine(16, TAB(POINTER(25)), Format(LFASpp(k, 11) / SppRhiz(k), "0.00"))
                    Else
                        ' For an absent species, this empty PrintLine ends the row after the three
                        ' identifying fields.
                        PrintLine(16, "")
                    End If
                Next k
            End If
            '----------------------------------------------------------------------------

            POINTER(1) = 1
            ' The stops are rebuilt again for the branching visualisation file, which uses 11 of
            ' them.
            For i = 2 To 99
                POINTER(i) = 10 * (i - 1)
            Next i

            '8.  SPECIAL OUTPUT FILE FOR VISUALIZATION OF CLONAL BRANCHING PATTERNS.
            'DEVELOPED MARCH 2009.
            'Transplanted from the old Mondrian.

            If irun = 1 And iyr = 1 And iday = 1 Then

                ' Unlike the other files, this banner is written on day 1 of year 1 of run 1, so
                ' it exists before any branching rows.
                OutputComments(15) = "Mondrian results needed for visualization of clonal branching patterns. "

                For k = 1 To 16
                    PrintLine(17, OutputComments(k))
                Next k

                ' The width assumes a square grid of cells, each s metres wide. For example, 400
                ' cells with s = 0.5 gives Sqrt(400) * 0.5 = 10.000 metres.
                PrintLine(17, "Width of the space; meters: " & Format(Sqrt(ncells) * s, "0.000"))
                ' MGSPrintDay is the day of the year on which rows are written to this file, as
                ' the condition below shows.
                PrintLine(17, "Information is printed for day of year: " & Format(MGSPrintDay, "0"))
                PrintLine(17, "")

                PrintLine(17, "Definitions of column labels:")
                PrintLine(17, "x coord:  x coordinate [m] of present individual (living rhizome)")
                PrintLine(17, "y coord:  y coordinate [m] of present individual (living rhizome)")
                PrintLine(17, "wrap:  Did this indiv wrap around the torus when it was created? (0 = no; 1 = yes)")
                PrintLine(17, "genet:  genet number of present individual")
                PrintLine(17, "age:  age of present individual (0 means < 1 year)")
                PrintLine(17, "AGC[g]:  aboveground C as grams C.  This is stem C.  Value of zero means no aboveground stem")
                PrintLine(17, "pxcoord:  x coordinate [m] of immediate parent (rhizome) if still living (0 = not living)")
                PrintLine(17, "pycoord:  y coordinate [m] of immediate parent (rhizome) if still living (0 = not living)")
                PrintLine(17, "")

                ' The header has 11 columns, matching POINTER(1) to POINTER(11) in the rows below.
                PrintLine(17, "irun,    year,     species,  xcoord,   ycoord,   wrap,     genet,    age [y],  AGC[g]," & _
                               "   pxcoord,  pycoord")


            End If

            'Output every few years and the year they occur
            If (iyr Mod BrVisFreq) = 0 Then

                ' Rows are written only on MGSPrintDay in years that are a multiple of BrVisFreq.
                ' For example, with BrVisFreq = 5, years 5, 10, 15 and so on are written, and year
                ' 1 is not unless BrVisFreq is 1.
                If iday = MGSPrintDay Then
                    For k = 1 To 5
                        ' Only species flagged in SppInclude are written here, whereas the genet
                        ' and logical flow files go through all five slots.
                        If SppInclude(k) Then
                            For ind = 1 To iindmax(k)
                                ' An individual is written only if its PIP entry 3 is positive.
                                ' The OR test on coordinates used in the genet file does not apply
                                ' here.
                                If PIP(k, ind, 3) > 0 Then
                                    Print(17, TAB(POINTER(1)), Format(irun, "0") & ",")
                                    Print(17, TAB(POINTER(2)), Format(iyr, "0") & ",")
                                    Print(17, TAB(POINTER(3)), Format(k, "0") & ",")
                                    Print(17, TAB(POINTER(4)), Format(pil(k, ind, 1), "0.000") & ",")
                                    Print(17, TAB(POINTER(5)), Format(pil(k, ind, 2), "0.000") & ",")
                                    ' Following the header labels, pgr entry 2 is the wrap flag,
                                    ' entry 1 the genet and entry 4 the age.
                                    Print(17, TAB(POINTER(6)), Format(pgr(k, ind, 2), "0") & ",")
                                    Print(17, TAB(POINTER(7)), Format(pgr(k, ind, 1), "0") & ",")
                                    Print(17, TAB(POINTER(8)), Format(pgr(k, ind, 4), "0") & ",")
                                    ' AGC is PIP entry 1, so a value of 0.000 means the individual
                                    ' has no aboveground stem.
                                    Print(17, TAB(POINTER(9)), Format(PIP(k, ind, 1), "0.000") & ",")

                                    ' The parent index comes from pgr entry 6 and is looked up in
                                    ' the same species k. A value of 0 or less means there is no
                                    ' parent, and the row gets zero coordinates.
                                    parent = pgr(k, ind, 6)
                                    If parent > 0 Then
                                        ' The parent's coordinates are printed only when the
                                        ' parent's own PIP entry 3 is still positive. Otherwise,
                                        ' both parent columns become zero.
                                        If PIP(k, parent, 3) > 0 Then
                                            Print(17, TAB(POINTER(10)), Format(pil(k, parent, 1), "0.000") & ",")
                                            PrintLine(17, TAB(POINTER(11)), Format(pil(k, parent, 2), "0.000"))
                                        Else
                                            ' A zero here marks a parent that is no longer living.
                                            ' It is written as "0", not "0.000", so these fields are
                                            ' narrower than real coordinates.
                                            Print(17, TAB(POINTER(10)), "0,")
                                            ' The y column is printed as a Double literal zero
                                            ' with PrintLine, which also ends the row.
                                            PrintLine(17, TAB(POINTER(11)), 0.0#)
                                        End If
                                    Else
                                        ' Having no parent index gives the same two zero fields as
                                        ' a parent that is no longer living, so the two cases
                                        ' cannot be told apart in the file.
                                        Print(17, TAB(POINTER(10)), "0,")
                                        PrintLine(17, TAB(POINTER(11)), 0.0#)
                                    End If

                                End If
                            Next ind
                        End If
                    Next k
                End If
            End If

        End If '  printsuppress

    End Sub

End Module

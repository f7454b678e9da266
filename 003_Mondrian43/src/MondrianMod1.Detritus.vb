' Simulates daily litter, muck and mineral-soil organic matter on a grid of cells: litter C and N
' enter cells, decompose, humify, mineralize to NH4, nitrify to NO3 and denitrify, and respired C
' is split into CO2 and CH4. DetritalDyn is the daily driver: it picks the N2O share of
' denitrification from recent water levels, runs DetritalDynCell on every cell, applies an
' optional burn, then adds daily tallies to yearly ones. VertDimCalcs writes module-level layer
' bounds that the cell, burn and flooding code read right after calling it for the same cell.
' WaterLvlCalc keeps the five-day trailing water level that drives the anaerobic fractions.
' Problems are recorded in ErrCount and ErrLast codes instead of being thrown.
Partial Module MondrianMod1

    ''' <summary>
    ''' Adds one plant's shoot litter C and N to the cell litter pools (GCP slots 1 and 2). It also
    ''' adds to gckcalcs, which collects litter C (slot 1) and C times kLit (slot 2), so that
    ''' DetritalDynCell can later derive a C-weighted decay rate. Mode 1 spreads litter evenly; mode
    ''' 2 gives 7/16 to the plant's own cell plus 1/16 to each cell of the 3x3 block. Example with
    ''' 16 units of C: own cell 7+1 = 8, each of the 8 neighbours 1. Any other LitSpatDistr value
    ''' adds nothing.
    ''' </summary>
    Private Sub LitterfallSpat(CShootLit As Single, NShootLit As Single, ispp As Integer, iind As Integer)
        Dim ix, iy, ixn, iyn, ixw, iyw As Short

        Select Case LitSpatDistr
            Case 1
                'litter spread evenly over all grid cells
                For ix = 1 To GridixMax
                    For iy = 1 To GridiyMax
                        GCP(ix, iy, 1) += CShootLit / ncells
                        GCP(ix, iy, 2) += NShootLit / ncells
                        gckcalcs(ix, iy, 1) += CShootLit / ncells
                        gckcalcs(ix, iy, 2) += CShootLit / ncells * kLit(ispp)
                    Next iy
                Next ix
            Case 2
                'most litter falls into the plant's own cell, the rest over the surrounding 3x3 block
                ix = CShort(Int(pil(ispp, iind, 1) / s) + 1)
                iy = CShort(Int(pil(ispp, iind, 2) / s) + 1)
                GCP(ix, iy, 1) = GCP(ix, iy, 1) + CShootLit * 7 / 16
                GCP(ix, iy, 2) = GCP(ix, iy, 2) + NShootLit * 7 / 16
                gckcalcs(ix, iy, 1) += CShootLit * 7 / 16
                gckcalcs(ix, iy, 2) += CShootLit * 7 / 16 * kLit(ispp)
                ' The block includes the centre cell, so the shares sum to 7/16 + 9/16 = 1 and no
                ' litter is lost.
                For ixn = ix - 1 To ix + 1
                    For iyn = iy - 1 To iy + 1
                        ixw = ixn
                        iyw = iyn
                        'wrap around the grid edges
                        If ixw < 1 Then ixw = GridixMax
                        If ixw > GridixMax Then ixw = 1
                        If iyw < 1 Then iyw = GridiyMax
                        If iyw > GridiyMax Then iyw = 1
                        GCP(ixw, iyw, 1) = GCP(ixw, iyw, 1) + CShootLit / 16
                        GCP(ixw, iyw, 2) = GCP(ixw, iyw, 2) + NShootLit / 16
                        gckcalcs(ixw, iyw, 1) += CShootLit / 16
                        gckcalcs(ixw, iyw, 2) += CShootLit / 16 * kLit(ispp)
                    Next iyn
                Next ixn
        End Select
    End Sub

    ''' <summary>
    ''' Applies only to species 1 to 5 whose PlantType is 1, and within those only to individuals
    ''' with PIP slot 1 above zero. A resorbProp share of the N in slot 2 moves to slot 4. Then all
    ''' of slot 1 moves to slot 6 and the remaining N to slot 7, leaving slots 1 and 2 at zero.
    ''' Example: resorbProp 0.4 and 10 N gives 4 to slot 4 and 6 to slot 7. Any other plant type
    ''' logs error 10 for that species and is skipped.
    ''' </summary>
    Private Sub Senescence()
        Dim isp As Integer
        Dim iind As Integer
        Dim resorbed As Single

        For isp = 1 To 5
            If PlantType(isp) = 1 Then
                For iind = 1 To iindmax(isp)
                    If PIP(isp, iind, 1) > 0 Then
                        'resorb part of the N before the shoots die back
                        resorbed = resorbProp(isp) * PIP(isp, iind, 2)
                        PIP(isp, iind, 2) = PIP(isp, iind, 2) - resorbed
                        PIP(isp, iind, 4) = PIP(isp, iind, 4) + resorbed
                        PIP(isp, iind, 6) += PIP(isp, iind, 1)
                        PIP(isp, iind, 1) = 0
                        PIP(isp, iind, 7) += PIP(isp, iind, 2)
                        PIP(isp, iind, 2) = 0
                    End If
                Next iind
            Else
                ErrCount += 1
                ErrLast = 10
            End If
        Next isp
    End Sub

    ''' <summary>
    ''' Writes the top (index 1) and bottom (index 2) of each layer into shared arrays for cell (ix,
    ''' iy). Muck sits on the surface at 0. Aboveground litter rests on the muck top, and
    ''' belowground litter hangs down from the muck top. Mineral soil runs from 0 to MSOMdepth. The
    ''' NH4 and NO3 zones reach from near the litter or muck down to AZdepth. The method returns
    ''' nothing, so callers must use the arrays before another call overwrites them.
    ''' </summary>
    Private Sub VertDimCalcs(ix As Short, iy As Short)
        MSOMvertdim(1) = 0
        MSOMvertdim(2) = MSOMdepth
        ' Thickness equals the pool's C divided by cell area times bulk density times C
        ' concentration times 1e6, so a cell with no muck C has muck of zero thickness.
        MUCKvertdim(1) = GCP(ix, iy, 9) / (s ^ 2 * bdMUCK * cconcMUCK * 1000000.0)
        MUCKvertdim(2) = 0
        AGLvertdim(2) = MUCKvertdim(1)
        AGLvertdim(1) = AGLvertdim(2) + GCP(ix, iy, 1) / (s ^ 2 * bdAGL * cconcTissue * 1000000.0)
        BGLvertdim(1) = MUCKvertdim(1)
        ' The BGLspread factor scales the extent of the belowground litter. Its bottom is then
        ' held at MSOMdepth so it never extends past the mineral-soil layer.
        BGLvertdim(2) = BGLvertdim(1) - GCP(ix, iy, 7) * BGLspread / (s ^ 2 * bdBGL * cconcTissue * 1000000.0)
        If BGLvertdim(2) < MSOMdepth Then BGLvertdim(2) = MSOMdepth
        ' If the litter is thicker than 0.05, the NH4 zone starts 0.05 above the litter base;
        ' otherwise it starts at the litter top.
        If AGLvertdim(1) - AGLvertdim(2) > 0.05 Then
            NH4vertdim(1) = AGLvertdim(2) + 0.05
        Else
            NH4vertdim(1) = AGLvertdim(1)
        End If
        NH4vertdim(2) = AZdepth
        NO3vertdim(1) = MUCKvertdim(1)
        NO3vertdim(2) = AZdepth
    End Sub

    ''' <summary>
    ''' Calls DetritalExport first, then runs the day's cell processes. Water history assumes a
    ''' 365-day year when it reaches back across a year boundary.
    ''' </summary>
    Private Sub DetritalDyn(iyr As Short, iday As Short)
        DetritalExport()

        Dim ix, iy As Short
        Dim BurnFrac, LitHeight, CBurned, NVolat, NMin As Single
        Dim WlvlDay0, WlvlDay1, WlvlDay2, WlvlDay3, WlvlDay4 As Single

        'water levels of the current and the previous four days
        If iyr = 1 And iday < 5 Then
            WlvlDay0 = 0
            WlvlDay1 = 0
            WlvlDay2 = 0
            WlvlDay3 = 0
            WlvlDay4 = 0
        Else
            ' For days 1 to 4 the missing earlier days come from days 362 to 365 of the previous
            ' year.
            If iday = 1 Then
                WlvlDay0 = Waterlvl(iyr, 1)
                WlvlDay1 = Waterlvl(iyr - 1, 365)
                WlvlDay2 = Waterlvl(iyr - 1, 364)
                WlvlDay3 = Waterlvl(iyr - 1, 363)
                WlvlDay4 = Waterlvl(iyr - 1, 362)
            ElseIf iday = 2 Then
                WlvlDay0 = Waterlvl(iyr, 2)
                WlvlDay1 = Waterlvl(iyr, 1)
                WlvlDay2 = Waterlvl(iyr - 1, 365)
                WlvlDay3 = Waterlvl(iyr - 1, 364)
                WlvlDay4 = Waterlvl(iyr - 1, 363)
            ElseIf iday = 3 Then
                WlvlDay0 = Waterlvl(iyr, 3)
                WlvlDay1 = Waterlvl(iyr, 2)
                WlvlDay2 = Waterlvl(iyr, 1)
                WlvlDay3 = Waterlvl(iyr - 1, 365)
                WlvlDay4 = Waterlvl(iyr - 1, 364)
            ElseIf iday = 4 Then
                WlvlDay0 = Waterlvl(iyr, 4)
                WlvlDay1 = Waterlvl(iyr, 3)
                WlvlDay2 = Waterlvl(iyr, 2)
                WlvlDay3 = Waterlvl(iyr, 1)
                WlvlDay4 = Waterlvl(iyr - 1, 365)
            Else
                WlvlDay0 = Waterlvl(iyr, iday)
                WlvlDay1 = Waterlvl(iyr, iday - 1)
                WlvlDay2 = Waterlvl(iyr, iday - 2)
                WlvlDay3 = Waterlvl(iyr, iday - 3)
                WlvlDay4 = Waterlvl(iyr, iday - 4)
            End If
        End If

        'N2O share of denitrification depends on how recently the site flooded
        DntrN2OProp = N2Oplt
        If WlvlDay0 >= N2Opdepth Then
            If WlvlDay1 < N2Opdepth Then
                DntrN2OProp = N2Op1d
            ElseIf WlvlDay2 < N2Opdepth Or WlvlDay3 < N2Opdepth Or WlvlDay4 < N2Opdepth Then
                DntrN2OProp = N2Op4d
            End If
        End If

        ' This loop must start at (1,1), because that first cell resets the thickness sums that
        ' the averages below divide by ncells.
        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax
                DetritalDynCell(ix, iy, iday)
            Next iy
        Next ix

        AGLThicknessAvg = AGLThicknessSum / ncells
        MUCKThicknessAvg = MUCKThicknessSum / ncells

        'burn treatment of the aboveground litter
        If BurnTr Then
            ' The burn removes the part of the litter standing above BurnTrHeight. Example: litter
            ' 0.3 high with BurnTrHeight 0.1 gives BurnFrac 2/3. Litter at or below that height
            ' does not burn.
            For ix = 1 To GridixMax
                For iy = 1 To GridiyMax
                    VertDimCalcs(ix, iy)
                    LitHeight = AGLvertdim(1) - AGLvertdim(2)
                    If BurnTrHeight < LitHeight And LitHeight > 0 Then
                        BurnFrac = (LitHeight - BurnTrHeight) / LitHeight
                    Else
                        BurnFrac = 0
                    End If
                    If BurnFrac > 1 Then BurnFrac = 1
                    CBurned = BurnFrac * GCP(ix, iy, 1)
                    If GCP(ix, iy, 1) > 0 Then
                        ' Burned N follows the litter's C:N ratio. A BurnTrNVol share is
                        ' volatilized and the rest becomes mineral N in RNP(1), not in the cell's
                        ' NH4 pool.
                        NVolat = BurnTrNVol * CBurned * GCP(ix, iy, 2) / GCP(ix, iy, 1)
                        NMin = (1 - BurnTrNVol) * CBurned * GCP(ix, iy, 2) / GCP(ix, iy, 1)
                    Else
                        NVolat = 0
                        NMin = 0
                    End If
                    RNP(1) = RNP(1) + NMin
                    GCP(ix, iy, 1) = GCP(ix, iy, 1) - CBurned
                    GCP(ix, iy, 2) = GCP(ix, iy, 2) - NVolat - NMin
                    ' A negative N within 1e-6 is treated as rounding and set to 0; anything
                    ' larger logs error 40 and stays negative.
                    If GCP(ix, iy, 2) < 0 Then
                        If GCP(ix, iy, 2) > -0.000001 Then
                            GCP(ix, iy, 2) = 0
                        Else
                            ErrCount += 1
                            ErrLast = 40
                        End If
                    End If
                    LitNminGCPDay += NMin / GridArea
                    ' Only burned C and volatilized N leave the ecosystem balance. The mineralized
                    ' N stays in the system.
                    EcosCinout -= CBurned
                    EcosNinout -= NVolat
                Next iy
            Next ix
        End If

        'yearly tallies
        LitNminYr += LitNminGCPDay
        MSOMNminYr += MSOMNminGCPDay
        MUCKNminYr += MUCKNminGCPDay
        NitrifYr += NitrifDay
        N2DntrYr += N2DntrDay
        N2ODntrYr += N2ODntrDay
        CtoMSOMYr += CtoMSOMDay
        CtoMUCKYr += CtoMUCKDay
        CO2CRespYr += CO2CRespDay
        CH4CRespYr += CH4CRespDay
        ' Gas fluxes are tallied per unit area, so they are multiplied by GridArea to get totals
        ' for the balance.
        EcosNinout -= (N2DntrDay + N2ODntrDay) * GridArea
        EcosCinout -= (CO2CRespDay + CH4CRespDay) * GridArea
    End Sub

    ''' <summary>
    ''' Runs one day for one cell. The steps are: layer geometry, flooded shares from today's
    ''' WaterlvlDay, and layer temperatures. Then come decomposition, with anaerobic slowdown from
    ''' the trailing average TrailAvgWlvl, humification and bioturbation. After that come litter N
    ''' mineralization, pool updates, nitrification, denitrification, clamping, range checks and
    ''' area-based tallies. The respired C is split into CO2 and CH4 last. The pool slots are: 1 and
    ''' 2 aboveground litter C and N, 3 NH4, 4 NO3, 5 and 6 mineral-soil C and N, 7 and 8
    ''' belowground litter, 9 and 10 muck.
    ''' </summary>
    Private Sub DetritalDynCell(ix As Short, iy As Short, iday As Short)
        VertDimCalcs(ix, iy)
        ' The thickness sums are reset on the first cell, which relies on DetritalDyn visiting
        ' (1,1) first.
        If ix = 1 And iy = 1 Then
            AGLThicknessSum = 0
            MUCKThicknessSum = 0
        End If
        AGLThicknessSum += AGLvertdim(1) - AGLvertdim(2)
        MUCKThicknessSum += MUCKvertdim(1)

        Dim MSOMCdecomp, MUCKCdecomp, AGLCdecomp, BGLCdecomp, AGLCdecompPot, BGLCdecompPot As Single
        Dim MSOMCNrat, MSOMNmin, MUCKNmin, AGLNmin, BGLNmin, AGLNexcess, BGLNexcess As Single
        Dim AGLChumif, BGLChumifMUCK, BGLChumifMSOM, AGLCtoMUCK, BGLCtoMUCK, BGLCtoMSOM As Single
        Dim AGLNhumif, BGLNhumifMUCK, BGLNhumifMSOM, AGLNtoMUCK, BGLNtoMUCK, BGLNtoMSOM As Single
        Dim BioturbC, BioturbN, BGLAboveProp As Single
        Dim TAGL, TBGL, TMUCK, TMSOM, TfactAGL, TfactBGL, TfactMUCK, TfactMSOM As Single
        Dim AGLAnFrac, BGLAnFrac, MUCKAnFrac, MSOMAnFrac As Single
        Dim AGLFlood, BGLFlood, MUCKFlood, MSOMFlood As Single
        Dim Nitrif, Dntr, DntrN2, DntrN2O, NH4AerFrac, NO3AnFrac, HetRespIdx As Single
        Dim CRespTot, CH4Prop, CH4WlvlFact, CH4TempFact As Single

        'share of belowground litter lying above the soil surface
        If BGLvertdim(2) >= 0 Then
            BGLAboveProp = 1
        Else
            BGLAboveProp = BGLvertdim(1) / (BGLvertdim(1) - BGLvertdim(2))
        End If
        If BGLAboveProp > 1 Or BGLAboveProp < 0 Then
            ErrLast = 20
            ErrCount += 1
        End If

        'flooded share of each layer
        If WaterlvlDay <= AGLvertdim(2) Then
            AGLFlood = 0
        Else
            AGLFlood = (WaterlvlDay - AGLvertdim(2)) / (AGLvertdim(1) - AGLvertdim(2))
            If AGLFlood > 1 Then AGLFlood = 1
        End If
        If WaterlvlDay <= BGLvertdim(2) Then
            BGLFlood = 0
        Else
            BGLFlood = (WaterlvlDay - BGLvertdim(2)) / (BGLvertdim(1) - BGLvertdim(2))
            If BGLFlood > 1 Then BGLFlood = 1
        End If
        If WaterlvlDay <= MUCKvertdim(2) Then
            MUCKFlood = 0
        Else
            MUCKFlood = (WaterlvlDay - MUCKvertdim(2)) / (MUCKvertdim(1) - MUCKvertdim(2))
            If MUCKFlood > 1 Then MUCKFlood = 1
        End If
        If WaterlvlDay < MSOMvertdim(2) Then
            MSOMFlood = 0
        Else
            MSOMFlood = (WaterlvlDay - MSOMvertdim(2)) / (MSOMvertdim(1) - MSOMvertdim(2))
            If MSOMFlood > 1 Then MSOMFlood = 1
        End If

        'layer temperatures
        TAGL = (1 - AGLFlood) * TdayAir + AGLFlood * TdayWater
        TBGL = (1 - BGLFlood) * TdayAir + BGLFlood * TdayWater
        TMUCK = (1 - MUCKFlood) * TdayAir + MUCKFlood * TdayWater
        TMSOM = (1 - MSOMFlood) * TdayAir + MSOMFlood * TdayWater
        ' During the growing season with TeffLitOM on, muck and mineral soil are cooled by
        ' TeffLitOMparm times the aboveground litter C per unit area.
        If TeffLitOM Then
            If GSeas Then
                TMUCK = TMUCK - TeffLitOMparm * GCP(ix, iy, 1) / s ^ 2
                TMSOM = TMSOM - TeffLitOMparm * GCP(ix, iy, 1) / s ^ 2
            End If
        End If

        'temperature factors
        TfactAGL = Math.Exp(0.06931 * (TAGL - 20))
        TfactBGL = Math.Exp(0.06931 * (TBGL - 20))
        If TeffOM Then
            TfactMUCK = Math.Exp(0.06931 * (TMUCK - 20))
            TfactMSOM = Math.Exp(0.06931 * (TMSOM - 20))
        Else
            TfactMUCK = 1
            TfactMSOM = 1
        End If

        If GCP(ix, iy, 6) > 0 Then
            MSOMCNrat = GCP(ix, iy, 5) / GCP(ix, iy, 6)
        Else
            MSOMCNrat = 1000
            ErrCount += 1
            ErrLast = 39
        End If

        'organic matter decomposition
        MUCKCdecomp = GCP(ix, iy, 9) * TfactMUCK * (1 - Math.Exp(-kMUCK / 365))
        MSOMCdecomp = GCP(ix, iy, 5) * TfactMSOM * (1 - Math.Exp(-kMSOM / 365))
        ' The anaerobic share of the muck is the trailing water height over the muck thickness.
        ' Example: share 0.5 with MuckAnmod 0.2 scales decomposition by 0.5 * 0.2 + 0.5 = 0.6.
        If TrailAvgWlvl > 0 Then
            MUCKAnFrac = TrailAvgWlvl / MUCKvertdim(1)
            If MUCKAnFrac > 1 Then MUCKAnFrac = 1
            MUCKCdecomp *= MUCKAnFrac * MuckAnmod + (1 - MUCKAnFrac)
        End If
        ' Mineral soil is fully anaerobic when water is at or above 0; below that the share falls
        ' linearly to 0 at MSOMdepth. Example: MSOMdepth -0.4 and water -0.1 give 0.75.
        If TrailAvgWlvl >= 0 Then
            MSOMAnFrac = 1
        ElseIf TrailAvgWlvl > MSOMvertdim(2) Then
            MSOMAnFrac = 1 - TrailAvgWlvl / MSOMvertdim(2)
        Else
            MSOMAnFrac = 0
        End If
        MSOMCdecomp *= MSOMAnFrac * MSOMAnmod + (1 - MSOMAnFrac)
        ' N is mineralized in proportion to C at the pool's own C:N ratio; an empty pool yields no
        ' N.
        If GCP(ix, iy, 9) > 0 Then MUCKNmin = MUCKCdecomp * GCP(ix, iy, 10) / GCP(ix, iy, 9) Else MUCKNmin = 0
        If GCP(ix, iy, 5) > 0 Then MSOMNmin = MSOMCdecomp * GCP(ix, iy, 6) / GCP(ix, iy, 5) Else MSOMNmin = 0

        'litter decomposition rate set once a year from the litter mix
        If iday = GSstart - 1 Then
            If gckcalcs(ix, iy, 1) > 0 Then
                kL(ix, iy) = gckcalcs(ix, iy, 2) / gckcalcs(ix, iy, 1)
            Else
                kL(ix, iy) = kLit(1)
            End If
        End If
        AGLCdecompPot = GCP(ix, iy, 1) * TfactAGL * (1 - Math.Exp(-kL(ix, iy) / 365))
        BGLCdecompPot = GCP(ix, iy, 7) * TfactBGL * (1 - Math.Exp(-kL(ix, iy) / 365))

        ' The part of decomposition held back by anaerobic conditions is not lost. It moves as C
        ' into muck, carrying N at the litter's C:N ratio.
        If TrailAvgWlvl > AGLvertdim(2) Then
            AGLAnFrac = (TrailAvgWlvl - AGLvertdim(2)) / (AGLvertdim(1) - AGLvertdim(2))
            If AGLAnFrac > 1 Then AGLAnFrac = 1
            AGLCdecomp = AGLCdecompPot * (AGLAnFrac * LitAnmod + (1 - AGLAnFrac))
            AGLCtoMUCK = AGLCdecompPot - AGLCdecomp
            AGLNtoMUCK = AGLCtoMUCK * GCP(ix, iy, 2) / GCP(ix, iy, 1)
        Else
            AGLCdecomp = AGLCdecompPot
        End If
        If TrailAvgWlvl > BGLvertdim(2) Then
            BGLAnFrac = (TrailAvgWlvl - BGLvertdim(2)) / (BGLvertdim(1) - BGLvertdim(2))
            If BGLAnFrac > 1 Then BGLAnFrac = 1
            BGLCdecomp = BGLCdecompPot * (BGLAnFrac * LitAnmod + (1 - BGLAnFrac))
            ' For belowground litter the held-back C goes to muck or to mineral soil in the
            ' proportion BGLAboveProp.
            BGLCtoMUCK = BGLAboveProp * (BGLCdecompPot - BGLCdecomp)
            BGLCtoMSOM = (1 - BGLAboveProp) * (BGLCdecompPot - BGLCdecomp)
            BGLNtoMUCK = BGLCtoMUCK * GCP(ix, iy, 8) / GCP(ix, iy, 7)
            BGLNtoMSOM = BGLCtoMSOM * GCP(ix, iy, 8) / GCP(ix, iy, 7)
        Else
            BGLCdecomp = BGLCdecompPot
        End If
        If BGLNtoMSOM < 0 Or BGLNtoMUCK < 0 Then
            ErrLast = 31
            ErrCount += 1
        End If

        'humification
        If GCP(ix, iy, 1) / GCP(ix, iy, 2) <= HumifCNrat Then
            AGLChumif = AGLCdecomp * GCPhumProp
            AGLNhumif = AGLChumif / HumifCNrat
        Else
            AGLChumif = 0
            AGLNhumif = 0
        End If
        If GCP(ix, iy, 7) / GCP(ix, iy, 8) <= HumifCNrat Then
            BGLChumifMUCK = BGLCdecomp * GCPhumProp * BGLAboveProp
            BGLChumifMSOM = BGLCdecomp * GCPhumProp * (1 - BGLAboveProp)
            BGLNhumifMUCK = BGLChumifMUCK / HumifCNrat
            BGLNhumifMSOM = BGLChumifMSOM / HumifCNrat
        Else
            BGLChumifMUCK = 0
            BGLNhumifMUCK = 0
            BGLChumifMSOM = 0
            BGLNhumifMSOM = 0
        End If

        'bioturbation moves muck into the mineral soil
        Try
            ' Each day, bioturbation carries a share of muck C, set by kBioturb, into the mineral
            ' soil along with N at the muck's C:N ratio.
            BioturbC = GCP(ix, iy, 9) * (1 - Math.Exp(-kBioturb / 365))
        Catch ex As Exception
            ErrCount += 1
            ErrLast = 41
        End Try
        If GCP(ix, iy, 9) > 0 Then
            Try
                BioturbN = BioturbC * GCP(ix, iy, 10) / GCP(ix, iy, 9)
            Catch ex As Exception
                ErrCount += 1
                ErrLast = 42
            End Try
        Else
            BioturbN = 0
        End If

        'litter N mineralization beyond the critical C:N ratio
        AGLNexcess = GCP(ix, iy, 2) - AGLNhumif - (GCP(ix, iy, 1) - AGLCdecomp - AGLChumif) / LitCritCNRat
        If AGLNexcess > 0 Then AGLNmin = AGLNexcess
        BGLNexcess = GCP(ix, iy, 8) - BGLNhumifMSOM - BGLNhumifMUCK - (GCP(ix, iy, 7) - BGLCdecomp - BGLChumifMSOM - BGLChumifMUCK) / LitCritCNRat
        If BGLNexcess > 0 Then BGLNmin = BGLNexcess

        'update pools
        GCP(ix, iy, 1) = GCP(ix, iy, 1) - AGLCdecomp - AGLChumif - AGLCtoMUCK
        GCP(ix, iy, 7) = GCP(ix, iy, 7) - BGLCdecomp - BGLChumifMUCK - BGLChumifMSOM - BGLCtoMUCK - BGLCtoMSOM
        GCP(ix, iy, 2) = GCP(ix, iy, 2) - AGLNhumif - AGLNtoMUCK
        If AGLNmin > GCP(ix, iy, 2) Then
            If GCP(ix, iy, 2) > 0.0001 Then
                AGLNmin = GCP(ix, iy, 2) - 0.0001
            Else
                AGLNmin = 0
            End If
        End If
        GCP(ix, iy, 8) = GCP(ix, iy, 8) - BGLNhumifMSOM - BGLNhumifMUCK - BGLNtoMSOM - BGLNtoMUCK
        If BGLNmin > GCP(ix, iy, 8) Then
            If GCP(ix, iy, 8) > 0.0001 Then
                BGLNmin = GCP(ix, iy, 8) - 0.0001
            Else
                BGLNmin = 0
            End If
        End If
        GCP(ix, iy, 2) = GCP(ix, iy, 2) - AGLNmin
        GCP(ix, iy, 8) = GCP(ix, iy, 8) - BGLNmin
        Try
            GCP(ix, iy, 6) = GCP(ix, iy, 6) - MSOMNmin + BGLNhumifMSOM + BGLNtoMSOM + BioturbN
        Catch ex As Exception
            ErrCount += 1
            ErrLast = 42
        End Try
        ' The NH4 pool receives all four mineralization flows of the day.
        GCP(ix, iy, 3) = GCP(ix, iy, 3) + MUCKNmin + MSOMNmin + AGLNmin + BGLNmin
        GCP(ix, iy, 5) = GCP(ix, iy, 5) - MSOMCdecomp + BGLChumifMSOM + BGLCtoMSOM + BioturbC
        GCP(ix, iy, 9) = GCP(ix, iy, 9) - MUCKCdecomp + AGLChumif + BGLChumifMUCK + AGLCtoMUCK + BGLCtoMUCK - BioturbC
        Try
            GCP(ix, iy, 10) = GCP(ix, iy, 10) - MUCKNmin + AGLNhumif + AGLNtoMUCK + BGLNhumifMUCK + BGLNtoMUCK - BioturbN
        Catch ex As Exception
            ErrCount += 1
            ErrLast = 43
        End Try

        'nitrification
        If TrailAvgWlvl >= NH4vertdim(1) Then
            NH4AerFrac = 0
        ElseIf TrailAvgWlvl <= NH4vertdim(2) Then
            NH4AerFrac = 1
        Else
            NH4AerFrac = (NH4vertdim(1) - TrailAvgWlvl) / (NH4vertdim(1) - NH4vertdim(2))
        End If
        If TMUCK < 0 Then
            Nitrif = 0
        Else
            Nitrif = TfactMUCK * NH4AerFrac * NitrifParm * GCP(ix, iy, 3)
        End If
        If Nitrif > GCP(ix, iy, 3) Then Nitrif = GCP(ix, iy, 3)
        GCP(ix, iy, 3) = GCP(ix, iy, 3) - Nitrif
        GCP(ix, iy, 4) = GCP(ix, iy, 4) + Nitrif

        'denitrification
        If TrailAvgWlvl >= NO3vertdim(1) Then
            NO3AnFrac = 1
        ElseIf TrailAvgWlvl <= NO3vertdim(2) Then
            NO3AnFrac = 0
        Else
            NO3AnFrac = (TrailAvgWlvl - NO3vertdim(2)) / (NO3vertdim(1) - NO3vertdim(2))
        End If
        HetRespIdx = (MUCKCdecomp + MSOMCdecomp + BGLCdecomp) / s ^ 2 / (HetRespBench / 365)
        If TMUCK < 4 Then
            DntrN2 = 0
            DntrN2O = 0
        Else
            Dntr = HetRespIdx * NO3AnFrac * DntrParm * GCP(ix, iy, 4)
            DntrN2O = DntrN2OProp * Dntr
            DntrN2 = (1 - DntrN2OProp) * Dntr
        End If
        ' N2 and N2O are taken in turn, each capped at what remains, so their total never exceeds
        ' the NO3 pool.
        If DntrN2 > GCP(ix, iy, 4) Then DntrN2 = GCP(ix, iy, 4)
        GCP(ix, iy, 4) = GCP(ix, iy, 4) - DntrN2
        If DntrN2O > GCP(ix, iy, 4) Then DntrN2O = GCP(ix, iy, 4)
        GCP(ix, iy, 4) = GCP(ix, iy, 4) - DntrN2O

        ' GCPEcheck zeroes any negative pools before the checks and tallies below.
        GCPEcheck(ix, iy)

        ' These checks only log codes and change no values. The anaerobic shares stay 0 where
        ' their branch did not run.
        If AGLAnFrac < 0 Or AGLAnFrac > 1 Then
            ErrCount += 1
            ErrLast = 19
        End If
        If BGLAnFrac < 0 Or BGLAnFrac > 1 Then
            ErrCount += 1
            ErrLast = 19
        End If
        If MUCKAnFrac < 0 Or MUCKAnFrac > 1 Then
            ErrCount += 1
            ErrLast = 19
        End If
        If MSOMAnFrac < 0 Or MSOMAnFrac > 1 Then
            ErrCount += 1
            ErrLast = 19
        End If
        If AGLCdecomp < 0 Or BGLCdecomp < 0 Or MSOMCdecomp < 0 Or MUCKCdecomp < 0 Then
            ErrCount += 1
            ErrLast = 19
        End If
        If NH4AerFrac < 0 Or NH4AerFrac > 1 Or NO3AnFrac < 0 Or NO3AnFrac > 1 Then
            ErrCount += 1
            ErrLast = 46
        End If
        If AGLFlood < 0 Or AGLFlood > 1 Or BGLFlood < 0 Or BGLFlood > 1 Then
            ErrCount += 1
            ErrLast = 47
        End If
        If MUCKFlood < 0 Or MUCKFlood > 1 Or MSOMFlood < 0 Or MSOMFlood > 1 Then
            ErrCount += 1
            ErrLast = 47
        End If

        'daily tallies per unit area
        LitNminGCPDay += (AGLNmin + BGLNmin) / GridArea
        MSOMNminGCPDay += MSOMNmin / GridArea
        MUCKNminGCPDay += MUCKNmin / GridArea
        NitrifDay += Nitrif / GridArea
        N2DntrDay += DntrN2 / GridArea
        N2ODntrDay += DntrN2O / GridArea
        CtoMSOMDay += BGLChumifMSOM / GridArea
        CtoMUCKDay += (AGLChumif + BGLChumifMUCK) / GridArea

        'split of respired C into CO2 and CH4
        CRespTot = (MUCKCdecomp + MSOMCdecomp + AGLCdecomp + BGLCdecomp) / GridArea
        ' The water factor is 0.383 when the trailing water level equals the muck top, and it
        ' reaches the cap of 1 about 0.1 above it. The temperature factor reaches 1 near 30
        ' degrees water temperature, since exp(0.0693 * 30) is about 8.
        CH4WlvlFact = 0.383 * Math.Exp(9.6 * (TrailAvgWlvl - MUCKvertdim(1)))
        If CH4WlvlFact > 1 Then CH4WlvlFact = 1
        If CH4WlvlFact < 0 Then CH4WlvlFact = 0
        If TdayWater > 0 Then
            CH4TempFact = Math.Exp(0.0693 * TdayWater) / 8
        Else
            CH4TempFact = 0
        End If
        If CH4TempFact > 1 Then CH4TempFact = 1
        If CH4TempFact < 0 Then CH4TempFact = 0
        CH4Prop = CH4P0 * CH4WlvlFact * CH4TempFact
        ' The oxidation loss depends on the trailing water level. Above the muck top it is
        ' CH4oxIn. Between 0 and the muck top it is CH4oxAer scaled by the aerobic muck share. At
        ' or below 0 it is the full CH4oxAer.
        If TrailAvgWlvl > MUCKvertdim(1) Then
            CH4Prop *= 1 - CH4oxIn
        ElseIf TrailAvgWlvl > 0 Then
            CH4Prop *= 1 - CH4oxAer * (1 - MUCKAnFrac)
        Else
            CH4Prop *= 1 - CH4oxAer
        End If
        CO2CRespDay += (1 - CH4Prop) * CRespTot
        CH4CRespDay += CH4Prop * CRespTot
    End Sub

    ''' <summary>
    ''' Sets each of the cell's ten pools to 0 when negative. Only deficits beyond 1e-5 count as
    ''' errors, with code 20 plus the pool slot (21 to 30).
    ''' </summary>
    Private Sub GCPEcheck(ix As Short, iy As Short)
        If GCP(ix, iy, 1) < 0 Then
            If GCP(ix, iy, 1) < -0.00001 Then
                ErrCount += 1
                ErrLast = 21
            End If
            GCP(ix, iy, 1) = 0
        End If
        If GCP(ix, iy, 2) < 0 Then
            If GCP(ix, iy, 2) < -0.00001 Then
                ErrCount += 1
                ErrLast = 22
            End If
            GCP(ix, iy, 2) = 0
        End If
        If GCP(ix, iy, 3) < 0 Then
            If GCP(ix, iy, 3) < -0.00001 Then
                ErrCount += 1
                ErrLast = 23
            End If
            GCP(ix, iy, 3) = 0
        End If
        If GCP(ix, iy, 4) < 0 Then
            If GCP(ix, iy, 4) < -0.00001 Then
                ErrCount += 1
                ErrLast = 24
            End If
            GCP(ix, iy, 4) = 0
        End If
        If GCP(ix, iy, 5) < 0 Then
            If GCP(ix, iy, 5) < -0.00001 Then
                ErrCount += 1
                ErrLast = 25
            End If
            GCP(ix, iy, 5) = 0
        End If
        If GCP(ix, iy, 6) < 0 Then
            If GCP(ix, iy, 6) < -0.00001 Then
                ErrCount += 1
                ErrLast = 26
            End If
            GCP(ix, iy, 6) = 0
        End If
        If GCP(ix, iy, 7) < 0 Then
            If GCP(ix, iy, 7) < -0.00001 Then
                ErrCount += 1
                ErrLast = 27
            End If
            GCP(ix, iy, 7) = 0
        End If
        If GCP(ix, iy, 8) < 0 Then
            If GCP(ix, iy, 8) < -0.00001 Then
                ErrCount += 1
                ErrLast = 28
            End If
            GCP(ix, iy, 8) = 0
        End If
        If GCP(ix, iy, 9) < 0 Then
            If GCP(ix, iy, 9) < -0.00001 Then
                ErrCount += 1
                ErrLast = 29
            End If
            GCP(ix, iy, 9) = 0
        End If
        If GCP(ix, iy, 10) < 0 Then
            If GCP(ix, iy, 10) < -0.00001 Then
                ErrCount += 1
                ErrLast = 30
            End If
            GCP(ix, iy, 10) = 0
        End If
    End Sub

    ''' <summary>
    ''' Keeps the last five days of water level, with slot 1 holding the newest, and sets
    ''' TrailAvgWlvl to their mean. DetritalDynCell reads that mean for its anaerobic fractions.
    ''' </summary>
    Private Sub WaterLvlCalc(iyr As Short, iday As Short)
        Dim iday5 As Short

        'shift the record of the last five days' water levels
        For iday5 = 4 To 1 Step -1
            WaterlvlLast5days(iday5 + 1) = WaterlvlLast5days(iday5)
        Next iday5
        WaterlvlLast5days(1) = Waterlvl(iyr, iday)

        ' In the first four days of year 1 the record is not yet full, so the average is set to 0.
        If iyr = 1 And iday < 5 Then
            TrailAvgWlvl = 0
        Else
            Dim WlvlSum As Single = 0
            For iday5 = 1 To 5
                WlvlSum += WaterlvlLast5days(iday5)
            Next iday5
            TrailAvgWlvl = WlvlSum / 5
        End If
    End Sub

    ''' <summary>
    ''' Counts consecutive submerged days for each plant with living shoots. A plant counts as
    ''' submerged when its height plus the muck thickness of its cell is at or below the day's water
    ''' level. Example: muck 0.1, height 0.5 and water 0.6 count as submerged. Any day above water
    ''' resets the count. Reaching FloodMortDays calls AGMortality and tallies LFASpp slot 8, while
    ''' slot 7 tallies submerged plant-days.
    ''' </summary>
    Private Sub FloodingMortality(iyr As Short, iday As Short)
        Dim isp As Short
        Dim iind As Integer
        Dim ixc, iyc As Short

        For isp = 1 To 5
            For iind = 1 To iindmax(isp)
                If PIP(isp, iind, 1) > 0 Then
                    ixc = CShort(Int(pil(isp, iind, 1) / s) + 1)
                    iyc = CShort(Int(pil(isp, iind, 2) / s) + 1)
                    ' This call overwrites the shared layer bounds with this plant's cell.
                    VertDimCalcs(ixc, iyc)
                    If Phgt(isp, iind) + MUCKvertdim(1) <= Waterlvl(iyr, iday) Then
                        Pdsubmerged(isp, iind) += 1
                        LFASpp(isp, 7) += 1
                    Else
                        Pdsubmerged(isp, iind) = 0
                    End If
                    If Pdsubmerged(isp, iind) >= FloodMortDays(isp) Then
                        AGMortality(isp, iind)
                        LFASpp(isp, 8) += 1
                    End If
                End If
            Next iind
        Next isp
    End Sub

    ''' <summary>
    ''' LTfloodtally counts consecutive days with water at 1.2 or more and resets on any shallower
    ''' day.
    ''' </summary>
    Private Sub FloodingMortality2(iyr As Short, iday As Short)
        If Waterlvl(iyr, iday) >= 1.2 Then
            LTfloodtally += 1
        Else
            LTfloodtally = 0
        End If

        'after two years of deep flooding all plants die
        If LTfloodtally >= 730 Then
            Dim isp As Integer
            For isp = 1 To 5
                For iind As Integer = 1 To iindmax(isp)
                    If PIP(isp, iind, 1) > 0 Then
                        AGMortality(isp, iind)
                        LFASpp(isp, 8) += 1
                    End If
                    If PIP(isp, iind, 3) > 0 Then BGMortality(isp, iind)
                Next iind
            Next isp
        End If
    End Sub

End Module

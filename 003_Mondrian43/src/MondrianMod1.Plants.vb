Partial Module MondrianMod1

#Region "Nutrient Transformations Subsection"
    Private Sub NutrientTrans()
        'This subroutine transforms labile soil N to recalcitrant soil N

        Dim ix, iy As Short
        Dim DtoLAMMon As Double  'Temporary variable for disequilibrium from ammonium equilibrium
        Dim DtoLNO3Mon As Double  'Temporary variable for disequilibrium from nitrate equilibrium
        Dim NH4Trans As Double
        Dim NO3Trans As Double
        Dim Ntrans0 As Double
        Dim CNGCP3, CNGCP4 As Double
        Dim RNPratioNH4, RNPratioNO3 As Double

        'Set variables

        ' The grid ratios are taken once, before the loop, so every cell is compared with the
        ' pools as they stood at the start of the call and not as earlier cells have changed them.
        ' The closing balance check relies on these start values.
        RNPratioNH4 = RNP(1) / GridArea
        RNPratioNO3 = RNP(2) / GridArea
        ' Ntrans0 sums the N moved into RNP. After the loop, RNP(1) + RNP(2) must equal its start
        ' total plus this sum, within 0.0005, or error 2 is counted. Clamping a negative pool to
        ' zero below breaks that equality.
        Ntrans0 = 0
        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax
                CNGCP3 = GCP(ix, iy, 3) / s ^ 2
                CNGCP4 = GCP(ix, iy, 4) / s ^ 2
                DtoLAMMon = CNGCP3 - RNPratioNH4 'NH4 ppm
                DtoLNO3Mon = CNGCP4 - RNPratioNO3 'NO3 ppm

                ' Each call moves half of the gap between a cell's concentration and the grid-wide
                ' concentration, so a cell only goes halfway toward equilibrium. Example: a cell
                ' holding 4 g NH4 with s = 2 has 1 g per unit area; against a grid ratio of 0.5
                ' the gap is 0.5, and 0.5 * 4 / 2 = 1 g moves from the cell into RNP(1). A
                ' negative gap moves N from RNP into the cell.
                NH4Trans = DtoLAMMon * s ^ 2 / 2
                GCP(ix, iy, 3) = GCP(ix, iy, 3) - NH4Trans
                RNP(1) = RNP(1) + NH4Trans
                NO3Trans = DtoLNO3Mon * s ^ 2 / 2
                GCP(ix, iy, 4) = GCP(ix, iy, 4) - NO3Trans
                RNP(2) = RNP(2) + NO3Trans
                Ntrans0 = Ntrans0 + NH4Trans + NO3Trans
                'Check on positive values for all N pools
                ' A pool that goes slightly negative from rounding is set to zero without comment.
                ' Only a deficit beyond 0.00002 counts as an error: ErrLast 1 for a grid-wide
                ' pool, 3 for a cell pool.
                If RNP(1) < 0 Then
                    If RNP(1) < -0.00002 Then
                        ErrCount = ErrCount + 1
                        ErrLast = 1
                    End If
                    RNP(1) = 0
                End If
                If RNP(2) < 0 Then
                    If RNP(2) < -0.00002 Then
                        ErrCount = ErrCount + 1
                        ErrLast = 1
                    End If
                    RNP(2) = 0
                End If
                If GCP(ix, iy, 3) < 0 Then
                    If GCP(ix, iy, 3) < -0.00002 Then
                        ErrCount = ErrCount + 1
                        ErrLast = 3
                    End If
                    GCP(ix, iy, 3) = 0
                End If
                If GCP(ix, iy, 4) < 0 Then
                    If GCP(ix, iy, 4) < -0.00002 Then
                        ErrCount = ErrCount + 1
                        ErrLast = 3
                    End If
                    GCP(ix, iy, 4) = 0
                End If

            Next iy
        Next ix
        'Error check
        If Math.Abs(RNP(1) + RNP(2) - (RNPratioNO3 + RNPratioNH4) * GridArea - Ntrans0) > 0.0005 Then
            ErrCount = ErrCount + 1
            ErrLast = 2
        End If

        'Save for annual sum.
        NtransYr = NtransYr + Ntrans0 / GridArea

    End Sub

#End Region

#Region "NutrientExport Subsection"
    Private Sub NutrientExport(ByVal iyr As Short, ByVal iday As Short)
        Dim WtFlDiffNH4 As Single 'Quantity of NH4 N dissolved in the water that leaves as plug scale flushing of lake water each day (diffusive version)
        Dim WtFlDiffNO3 As Single 'Quantity of NO3 N dissolved in the water that leaves as plug scale flushing of lake water each day (diffusive version)

        'Diffusive mass flux of nutrients from the cell into flowing cell-scale surface water (plug) and flushing out of the cell
        ' Each grid-wide pool loses the same proportion, FlushProp for the day times
        ' FlushPropMult. Example: RNP(1) = 10 with FlushProp 0.05 and FlushPropMult 2 exports 1 g.
        ' The loss is booked as negative on EcosNinout, matching that variable's sign rule.
        WtFlDiffNH4 = RNP(1) * FlushProp(iyr, iday) * FlushPropMult
        RNP(1) = RNP(1) - WtFlDiffNH4
        WtFlDiffNO3 = RNP(2) * FlushProp(iyr, iday) * FlushPropMult
        RNP(2) = RNP(2) - WtFlDiffNO3
        NH4NhydexpYr = NH4NhydexpYr + WtFlDiffNH4 / GridArea
        NO3NhydexpYr = NO3NhydexpYr + WtFlDiffNO3 / GridArea
        EcosNinout = EcosNinout - WtFlDiffNH4 - WtFlDiffNO3

    End Sub

#End Region

#Region "Subsection BGNUptake"
    Private Sub BGNUptake()
        'This subroutine calculates belowground nutrient uptake for a species from NH4 and NO3 in the pore water of soil.
        'Subroutine should be called once per day
        'Subroutine modifies:
        'Grid cell soil N pools
        'Plant belowground N pools
        'Uptake is proportional to tissue concentration and a species-specific relative growth rate

        'No input parameters, all info passes in global variables

        'Local variables
        Dim ix, iy As Short
        Dim iind As Integer 'individual rhizome number simple counting index integer
        Dim ispp As Short 'individual rhizome plant species number, counter
        Dim NuptakePot(,) As Single 'Potential nitrogen uptake per species per individual rhizome
        Dim TissNconc, TissProtconc As Single ' N conc g N g-1 tissue, and proteins = active uptake material
        Dim NuptakeBase, NuptakeBase1 As Single 'Potential total N uptake in the grid cell, and potential N uptake of a single rhizome
        Dim NH4uptakeGCind, NO3uptakeGCind As Single 'NH4 and NO3 uptake by an individual rhizome, g N
        Dim NH4uptakeTot, NO3uptakeTot As Single 'Running sums of NH4 and NO3 uptake for this call, g N m^-2

        Dim NtotGC, NH4Prop, NuptakeBaseProp As Single 'Total N in the grid cell, NH4 proportion of it, and proportion of the potential uptake that can be met

        'Calculate the potential N uptake of each individual rhizome in each grid cell
        ' ReDim clears the potentials on every call. The indices run over species 1 to 5 and
        ' individuals up to maxindivs, so iindmax must never exceed maxindivs.
        ReDim NuptakePot(5, maxindivs)
        NH4uptakeTot = 0
        NO3uptakeTot = 0
        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax
                NuptakeBase = 0
                ispp = 1
                Do Until ispp > 5
                    For iind = 1 To iindmax(ispp)
                        TissProtconc = PIP(ispp, iind, 3)  'Plant BGC Protein conc, g C (implied grid cell surface area)
                        TissNconc = PIP(ispp, iind, 4)  'Plant BGN Protein conc, g N (implied grid cell surface area)
                        ' Dividing a coordinate by s and adding one gives the 1-based cell index,
                        ' so each individual is counted only in the cell that holds its pil
                        ' position. Every individual is scanned once for every cell.
                        If TissProtconc > 0 Then
                            'Genus and species and x grid and y grid (x and y coodinates here are grid numbers) 
                            If Int(pil(ispp, iind, 1) / s) + 1 = ix And Int(pil(ispp, iind, 2) / s) + 1 = iy Then
                                ' Potential uptake is the N needed to grow a day's relative growth
                                ' of belowground C at the initial belowground C:N ratio. Example:
                                ' 60 g C, relGrate 0.05 and a ratio of 50 give 0.06 g N.
                                NuptakeBase1 = (TissProtconc * relGrate(ispp)) / initBGCNrat(ispp)  'Nuptake potential for a particular rhizome, g N growth potential for an individual division, basically
                                ' The cap keeps tissue N from passing the N of a full-sized
                                ' belowground stock. Example: 300 g C at ratio 50 allows 6 g N, so
                                ' a rhizome already holding 5.98 g can take only 0.02 g.
                                If NuptakeBase1 + TissNconc > maxPlantBGC(ispp) / initBGCNrat(ispp) Then
                                    NuptakeBase1 = maxPlantBGC(ispp) / initBGCNrat(ispp) - TissNconc
                                End If
                                NuptakeBase = NuptakeBase + NuptakeBase1 'This variable will be the running N uptake potential for the grid cell
                                NuptakePot(ispp, iind) = NuptakeBase1 'g N m-2, potential N uptake for a plant by species and rhizome
                            End If
                        End If
                    Next
                    ispp = ispp + 1
                Loop
                ' Each individual takes NH4 and NO3 in proportion to their shares of the cell's
                ' mineral N. An empty cell gives an NH4 share of 0, which guards the division.
                NtotGC = GCP(ix, iy, 3) + GCP(ix, iy, 4)
                'Chose to compete for N based on relative N concentration 
                If NtotGC <> 0 Then
                    NH4Prop = GCP(ix, iy, 3) / (GCP(ix, iy, 3) + GCP(ix, iy, 4))
                Else
                    NH4Prop = 0
                End If
                'Depending on total N uptake potential by individuals when compared to the grid cell total N, calculate total N uptake for all individuals
                If NuptakeBase > NtotGC * 0.9 Then
                    NuptakeBaseProp = (0.9 * NtotGC) / NuptakeBase
                Else
                    NuptakeBaseProp = 1
                End If

                'Apply the uptake to each individual rhizome in the grid cell
                ispp = 1
                Do Until ispp > 5
                    For iind = 1 To iindmax(ispp)
                        TissProtconc = PIP(ispp, iind, 3)   'Plant BGC Protein conc, g C (implied grid cell surface area)
                        TissNconc = PIP(ispp, iind, 4)   'Plant BGN Protein conc, g N (implied grid cell surface area)
                        'Make sure the individual rhizome has belowground tissue
                        If TissProtconc > 0 Then
                            'Individual is in the right grid cell too
                            If Int(pil(ispp, iind, 1) / s) + 1 = ix And Int(pil(ispp, iind, 2) / s) + 1 = iy Then
                                'Real uptake in g m-2 of grid cell surface area added to plant belowground N pools
                                'Adds in uptake of NH4 mass to belowground tissue
                                NH4uptakeGCind = NuptakeBaseProp * NH4Prop * NuptakePot(ispp, iind)
                                If GCP(ix, iy, 3) < 0 Then
                                    If GCP(ix, iy, 3) < -0.00001 Then
                                        ErrCount = ErrCount + 1
                                        ErrLast = 3
                                    End If
                                    GCP(ix, iy, 3) = 0
                                End If
                                ' An individual never takes more than the pool holds. When its
                                ' share would do so, it takes 90% of what is left, so later
                                ' individuals in the same cell find less.
                                If NH4uptakeGCind > GCP(ix, iy, 3) Then
                                    NH4uptakeGCind = 0.9 * GCP(ix, iy, 3)
                                End If
                                PIP(ispp, iind, 4) = PIP(ispp, iind, 4) + NH4uptakeGCind
                                GCP(ix, iy, 3) = GCP(ix, iy, 3) - NH4uptakeGCind
                                If GCP(ix, iy, 3) < 0 Then
                                    ErrCount = ErrCount + 1
                                    ErrLast = 3
                                End If
                                'Adds in uptake of NO3 mass to belowground tissue
                                NO3uptakeGCind = NuptakeBaseProp * (1 - NH4Prop) * NuptakePot(ispp, iind)
                                If GCP(ix, iy, 4) < 0 Then
                                    If GCP(ix, iy, 4) < -0.00001 Then
                                        ErrCount = ErrCount + 1
                                        ErrLast = 3
                                    End If
                                    GCP(ix, iy, 4) = 0
                                End If
                                If NO3uptakeGCind > GCP(ix, iy, 4) Then
                                    NO3uptakeGCind = 0.9 * GCP(ix, iy, 4)
                                End If
                                PIP(ispp, iind, 4) = PIP(ispp, iind, 4) + NO3uptakeGCind
                                GCP(ix, iy, 4) = GCP(ix, iy, 4) - NO3uptakeGCind
                                If GCP(ix, iy, 4) < 0 Then
                                    ErrCount = ErrCount + 1
                                    ErrLast = 3
                                End If
                                'Nutrient limitation counter for the species
                                If NuptakeBaseProp < 1 Then
                                    ' This counts once per individual per day whenever the cell
                                    ' was scaled back, not once per cell.
                                    LFASpp(ispp, 1) = LFASpp(ispp, 1) + 1
                                End If
                                ' Dividing by GridArea makes the yearly sums per unit area of the
                                ' whole grid.
                                NH4uptakeTot = NH4uptakeTot + NH4uptakeGCind / GridArea
                                NO3uptakeTot = NO3uptakeTot + NO3uptakeGCind / GridArea
                            End If
                        End If

                    Next
                    ispp = ispp + 1
                Loop

            Next
        Next
        NH4NUptakeYr = NH4NUptakeYr + NH4uptakeTot
        NO3NUptakeYr = NO3NUptakeYr + NO3uptakeTot

    End Sub

#End Region

#Region "Subsection AGStemEstablish (establishment, including dieback reg, and reproduction)"
    Private Sub AGStemEstablish(ByVal iday As Short)
        'This subroutine determines if individual rhizome internodes with belowground reserves but no aboveground stem become established as aboveground stems, with subsidies from parent internodes when needed.  Subroutine called once a day after BG routines and after a day's BG growth.

        'No input parameters other than the day. The rest comes from global variables.

        'Local Variables
        Dim ispp As Short 'ispp = plant species number, counter
        Dim iind As Integer
        Dim ClonInfo(5) As Integer 'Array containing the parent and ancestor internodes of an individual rhizome internode. Index 1 = Parent internode; Index 2-5 = earlier ancestor internodes
        Dim ix, iy As Short 'x grid coordinate and y grid coordinate
        Dim PropBGCNneed As Single 'Proportion of full potential biomass that must be present to establish.  Final value has to be less than max value.
        Dim AGEstCTesta As Boolean 'True = There is enough carbon to establish a new aboveground stem.
        Dim AGEstNtesta As Boolean 'True = There is enough nitrogen to establish a new aboveground stem.

        'Deal with each rhizome internode species by species to try to establish an aboveground stem.
        ispp = 1
        Do While ispp <= 5
            For iind = 1 To iindmax(ispp)
                'Now, test for ALL conditions as to whether plant stem establishment is possible
                'The internode has belowground carbon, but no live or dead aboveground stem.
                If PIP(ispp, iind, 3) > 0 And PIP(ispp, iind, 1) = 0 And PIP(ispp, iind, 6) = 0 Then
                    ix = CShort(Int(pil(ispp, iind, 1) / s) + 1)
                    iy = CShort(Int(pil(ispp, iind, 2) / s) + 1)
                    ClonInfo(1) = pgr(ispp, iind, 6)
                    ClonInfo(2) = pgr(ispp, iind, 7)
                    ClonInfo(3) = pgr(ispp, iind, 8)
                    ClonInfo(4) = pgr(ispp, iind, 9)
                    ClonInfo(5) = pgr(ispp, iind, 10)
                    ' Litter per unit cell area times AGEstparmA gives the share of full
                    ' aboveground biomass the internode must fund, held between PBGCNNmin and 0.9.
                    ' Example: 200 g of litter in a cell with s = 2 is 50 per unit area; with
                    ' AGEstparmA 0.004 the share is 0.2.
                    If LitSuppressVR Then
                        'Litter in the grid cell raises the proportion of potential biomass needed to establish.
                        PropBGCNneed = GCP(ix, iy, 1) * AGEstparmA(ispp) / s ^ 2
                        If PropBGCNneed < PBGCNNmin(ispp) Then
                            PropBGCNneed = PBGCNNmin(ispp)
                        ElseIf PropBGCNneed > 0.9 Then
                            PropBGCNneed = 0.9
                        End If
                    Else
                        PropBGCNneed = PBGCNNmin(ispp)
                    End If
                    ' The sum and count give a yearly mean requirement per species. Every day's
                    ' test of every stemless internode adds to them.
                    PropBGCNneedAnnTot(ispp) = PropBGCNneedAnnTot(ispp) + PropBGCNneed
                    PropBGCNneedAnnNum(ispp) = PropBGCNneedAnnNum(ispp) + 1

                    ' If the internode cannot pay on its own, ancestors are tapped one at a time,
                    ' parent first, up to SubsidyPar(ispp) levels, with a retest after each
                    ' transfer. The chain stops at the first ancestor that is missing (index 0),
                    ' has no belowground C, or has no live aboveground stem while PTNSN is False.
                    ' Transfers already made stay with the internode even when establishment still
                    ' fails.
                    Call AGStemEstabTest(ispp, iind, PropBGCNneed, AGEstCTesta, AGEstNtesta)
                    If AGEstCTesta And AGEstNtesta Then
                        Call AGStemCreate(ispp, iind, PropBGCNneed)
                    ElseIf SubsidyPar(ispp) >= 1 Then
                        'Does the parent rhizome have the potential to subsidize C or N?
                        If pgr(ispp, iind, 6) > 0 And PIP(ispp, ClonInfo(1), 3) > 0 Then
                            If PIP(ispp, ClonInfo(1), 1) > 0 Or PTNSN Then
                                Call ParentSubsidy(ispp, iind, ClonInfo(1))
                                Call AGStemEstabTest(ispp, iind, PropBGCNneed, AGEstCTesta, AGEstNtesta)
                                If AGEstCTesta And AGEstNtesta Then
                                    Call AGStemCreate(ispp, iind, PropBGCNneed)
                                ElseIf SubsidyPar(ispp) >= 2 Then
                                    If pgr(ispp, iind, 7) > 0 And PIP(ispp, ClonInfo(2), 3) > 0 Then
                                        If PIP(ispp, ClonInfo(2), 1) > 0 Or PTNSN Then
                                            Call ParentSubsidy(ispp, iind, ClonInfo(2))
                                            Call AGStemEstabTest(ispp, iind, PropBGCNneed, AGEstCTesta, AGEstNtesta)
                                            If AGEstCTesta And AGEstNtesta Then
                                                Call AGStemCreate(ispp, iind, PropBGCNneed)
                                            ElseIf SubsidyPar(ispp) >= 3 Then
                                                If pgr(ispp, iind, 8) > 0 And PIP(ispp, ClonInfo(3), 3) > 0 Then
                                                    If PIP(ispp, ClonInfo(3), 1) > 0 Or PTNSN Then
                                                        Call ParentSubsidy(ispp, iind, ClonInfo(3))
                                                        Call AGStemEstabTest(ispp, iind, PropBGCNneed, AGEstCTesta, AGEstNtesta)
                                                        If AGEstCTesta And AGEstNtesta Then
                                                            Call AGStemCreate(ispp, iind, PropBGCNneed)
                                                        ElseIf SubsidyPar(ispp) >= 4 Then
                                                            If pgr(ispp, iind, 9) > 0 And PIP(ispp, ClonInfo(4), 3) > 0 Then
                                                                If PIP(ispp, ClonInfo(4), 1) > 0 Or PTNSN Then
                                                                    Call ParentSubsidy(ispp, iind, ClonInfo(4))
                                                                    Call AGStemEstabTest(ispp, iind, PropBGCNneed, AGEstCTesta, AGEstNtesta)
                                                                    If AGEstCTesta And AGEstNtesta Then
                                                                        Call AGStemCreate(ispp, iind, PropBGCNneed)
                                                                    ElseIf SubsidyPar(ispp) >= 5 Then
                                                                        If pgr(ispp, iind, 10) > 0 And PIP(ispp, ClonInfo(5), 3) > 0 Then
                                                                            If PIP(ispp, ClonInfo(5), 1) > 0 Or PTNSN Then
                                                                                Call ParentSubsidy(ispp, iind, ClonInfo(5))
                                                                                Call AGStemEstabTest(ispp, iind, PropBGCNneed, AGEstCTesta, AGEstNtesta)
                                                                                If AGEstCTesta And AGEstNtesta Then
                                                                                    Call AGStemCreate(ispp, iind, PropBGCNneed)
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' This check runs after the establishment attempts, so an internode that got a
                    ' stem today is not counted. pgr(,,5) resets to 0 only when the internode
                    ' grows a daughter, and mortality fires when the count reaches BGpersist
                    ' exactly.
                    If PIP(ispp, iind, 1) = 0 And iday > GSend - 5 Then
                        'Add a year of the individual rhizome or root surviving without stems
                        pgr(ispp, iind, 5) = pgr(ispp, iind, 5) + 1
                        If pgr(ispp, iind, 5) = BGpersist Then
                            'The rhizome has lasted for too many years, kill the rest of the tissue
                            Call BGMortality(ispp, iind)
                        End If
                    End If
                End If
            Next
            ispp = ispp + 1
        Loop

    End Sub

#End Region

#Region "AGStemEstabTest: Test whether an establishing stem has enough C and N resources to deserve an aboveground stem to start with, and keep track of results in a LackofForce (LF) counter array."
    Private Sub AGStemEstabTest(ByVal ispp As Short, ByVal iind As Integer, ByVal PropBGCNneed As Single, ByRef AGEstCTest As Boolean, ByRef AGEstNtest As Boolean)
        'This subroutine is the decision making point within the AGStemEstablish subroutine as to whether or not to establish a new aboveground stem off a rhizome internode.

        AGEstCTest = False
        ' Both flags start False because the caller reuses its variables across retests. The C
        ' need is the new stem's share of maxPlantAGC plus 10% of maxPlantBGC that stays
        ' belowground. The N need is the same amounts at the initial aboveground and belowground
        ' C:N ratios. Example: maxPlantAGC 500, maxPlantBGC 300, a share of 0.2 and ratios of 25
        ' and 50 need 130 g C and 4.6 g N.
        AGEstNtest = False

        'Test Carbon and Nitrogen sufficiency to establish a new stem

        'Need enough carbon reserve for full canopy bio.
        If PIP(ispp, iind, 3) >= PropBGCNneed * maxPlantAGC(ispp) + 0.1 * maxPlantBGC(ispp) Then
            AGEstCTest = True
        End If
        'Need enough N to establish new bio at the right CN ratio, best CN.
        If PIP(ispp, iind, 4) >= PropBGCNneed * maxPlantAGC(ispp) / initAGCNrat(ispp) + 0.1 * maxPlantBGC(ispp) / initBGCNrat(ispp) Then
            AGEstNtest = True
        End If
        ' Only single-resource shortfalls are counted: slot 2 when C suffices but N does not, and
        ' slot 3 when N suffices but C does not. A failure of both is not counted.
        If AGEstCTest = True And AGEstNtest = False Then
            LFASpp(ispp, 2) = LFASpp(ispp, 2) + 1
        ElseIf AGEstCTest = False And AGEstNtest = True Then
            LFASpp(ispp, 3) = LFASpp(ispp, 3) + 1
        End If

    End Sub

#End Region

#Region "AGStemCreate: Create a stem with the appropriate starting biomass. "
    Private Sub AGStemCreate(ByVal ispp As Short, ByVal iind As Integer, ByVal PropBGCNneed As Single)
        'This subroutine actually moves biomass for establishment of an aboveground tissue and shows that establishment occured.

        Dim NewStemC As Single 'Initial AG biomass of stem, A (carbon)
        Dim NewStemN As Single 'Initial AG nitrogen of stem

        'Move the carbon of the new stem from the belowground pool.
        NewStemC = PropBGCNneed * maxPlantAGC(ispp)
        ' The stem is set, not added to, because a stem is only created where PIP(,,1) is zero.
        ' The test also required an extra 10% of maxPlantBGC, so at least that much belowground C
        ' remains after the move.
        PIP(ispp, iind, 1) = NewStemC 'Add biomass to initial growing veg stem condition.
        PIP(ispp, iind, 3) = PIP(ispp, iind, 3) - NewStemC

        'Find initial N stock from the C stock.
        ' N moves at the initial aboveground C:N ratio; for example, 100 g C at 25 carries 4 g N.
        ' The N test has already ensured this much is available.
        NewStemN = NewStemC / initAGCNrat(ispp)

        'The new stem should start without aboveground nitrogen.
        ' Leftover aboveground N below 0.000001 is treated as rounding and cleared. Anything
        ' larger counts as error 5 and is then overwritten anyway.
        If PIP(ispp, iind, 2) > 0 Then
            If PIP(ispp, iind, 2) < 0.000001 Then
                PIP(ispp, iind, 2) = 0
            Else
                'This should never be true, but the test is designed to make sure this remains the case in the model.
                ErrCount = ErrCount + 1
                ErrLast = 5
            End If
        End If
        PIP(ispp, iind, 2) = NewStemN 'Add increase to the initial Nitrogen stock at the time of growth's onset
        PIP(ispp, iind, 4) = PIP(ispp, iind, 4) - NewStemN

        'Count the establishment for the species
        LFASpp(ispp, 4) = LFASpp(ispp, 4) + 1

    End Sub

#End Region

#Region "ParentSubsidy: Transfer of carbon and nitrogen from a parent internode to a daughter internode that is establishing a stem."
    Private Sub ParentSubsidy(ByVal ispp As Short, ByVal iind As Integer, ByVal iindp As Integer)
        'This subroutine processes parent transfers of carbon and nitrogen to the daughter rhizome internodes with the appropriate establishment scenarios as the daughter internode establishes a new stem.

        'Input parameters
        '   ispp, Species number of individual stem receiving parent subsidies
        '   iind, number of individual stem receiving parent subsidies.  This is not a rhizome internode.
        '   iindp, parent of the growing stem individual rhizome number
        'Output paramters
        '   None.

        'Local Variables

        Dim ParMinChoiceC As Single 'C (g m^-2) in the parent above what it retains
        Dim ParMinChoiceN As Single 'N (g m^-2) in the parent above what it retains

        ' The parent keeps rhizRetCProp of maxPlantBGC as C, plus the matching N at the initial
        ' belowground C:N ratio, and hands over everything above that. Example: maxPlantBGC 300
        ' and rhizRetCProp 0.2 keep 60 g C and, at ratio 50, 1.2 g N; a parent with 90 g C gives
        ' 30 g. A parent at or below its retained level gives nothing. C and N are judged
        ' separately.
        ParMinChoiceC = PIP(ispp, iindp, 3) - rhizRetCProp(ispp) * maxPlantBGC(ispp)
        ParMinChoiceN = PIP(ispp, iindp, 4) - rhizRetCProp(ispp) * maxPlantBGC(ispp) / initBGCNrat(ispp) 'A parent storage can take any value, not just zero, as it works it's way up to it's level needed for more branching

        'If there is extra C in the parent to cover this loss, then give it, up to the desired level.
        If ParMinChoiceC > 0 Then
            PIP(ispp, iindp, 3) = PIP(ispp, iindp, 3) - ParMinChoiceC
            PIP(ispp, iind, 3) = PIP(ispp, iind, 3) + ParMinChoiceC
        End If

        'If there is extra N in the parent to cover this loss, then give it, up to the desired level.
        If ParMinChoiceN > 0 Then
            PIP(ispp, iindp, 4) = PIP(ispp, iindp, 4) - ParMinChoiceN
            PIP(ispp, iind, 4) = PIP(ispp, iind, 4) + ParMinChoiceN
        End If
    End Sub

#End Region

#Region "AGPlantGrowth: Grow live aboveground stems and allocate part of the new carbon belowground."
    Private Sub AGPlantGrowth(ByVal iday As Short)
        'This subroutine grows each live stem at relGrate, reduced by light competition (LgtComp) and limited by the nitrogen its rhizome internode can send up.
        'CallocBGprop of the new carbon goes to the rhizome internode. The new carbon is fixed from the air, so it enters the carbon mass balance here.

        'Local Variables
        Dim ispp, jspp As Short 'species of the growing stem and of a neighbouring stem
        Dim iind, jind As Integer 'individual number of the growing stem and of a neighbouring stem
        Dim ix, iy As Short 'x grid coordinate and y grid coordinate
        Dim LgtMod As Single 'Light modifier of the relative growth rate, 0 to 1
        Dim BioAbove As Single 'Biomass of taller stems layered above this stem (g m^-2)
        Dim GrowC As Single 'Potential new carbon of the stem for the day (g)
        Dim AGgrowC As Single 'New aboveground carbon (g)
        Dim BGallocC As Single 'New carbon allocated to the rhizome internode (g)
        Dim AGgrowN As Single 'Nitrogen sent up from the rhizome internode for the new aboveground carbon (g)
        Dim BGNavail As Single 'Rhizome nitrogen above what its carbon holds at the initial belowground C:N ratio (g)
        Dim CfixedDay As Single 'Carbon fixed by all stems today (g)

        'Heights first, so stems established today are seen at their height.
        For ispp = 1 To 5
            For iind = 1 To iindmax(ispp)
                If PIP(ispp, iind, 1) > 0 Then AGHeightCalc(ispp, iind)
            Next
        Next

        CfixedDay = 0
        For ispp = 1 To 5
            For iind = 1 To iindmax(ispp)
                If PIP(ispp, iind, 1) > 0 And PIP(ispp, iind, 3) > 0 Then
                    'Light modifier from the biomass of taller stems in the same grid cell; LgtEHeight is the share of their biomass layered above this stem.
                    LgtMod = 1
                    If LgtComp Then
                        ix = Int(pil(ispp, iind, 1) / s) + 1
                        iy = Int(pil(ispp, iind, 2) / s) + 1
                        BioAbove = 0
                        For jspp = 1 To 5
                            For jind = 1 To iindmax(jspp)
                                If PIP(jspp, jind, 1) > 0 And Phgt(jspp, jind) > Phgt(ispp, iind) Then
                                    If Int(pil(jspp, jind, 1) / s) + 1 = ix And Int(pil(jspp, jind, 2) / s) + 1 = iy Then
                                        BioAbove = BioAbove + (PIP(jspp, jind, 1) + PIP(jspp, jind, 6)) / cconcTissue
                                    End If
                                End If
                            Next
                        Next
                        BioAbove = LgtEHeight(ispp) * BioAbove / (s ^ 2)
                        If BioAbove >= BioFullShade(ispp) Then
                            LgtMod = 0
                        Else
                            LgtMod = LgtExtCurveA(ispp) + LgtExtCurveB(ispp) * Math.Exp(-LgtExtCurveC(ispp) * BioAbove)
                            If LgtMod > 1 Then LgtMod = 1
                            If LgtMod < 0 Then LgtMod = 0
                        End If
                    End If
                    RGRLgtModSum(ispp) = RGRLgtModSum(ispp) + LgtMod
                    RGRLgtModNum(ispp) = RGRLgtModNum(ispp) + 1

                    'Potential growth, split between aboveground tissue and rhizome internode, each up to its maximum.
                    GrowC = PIP(ispp, iind, 1) * relGrate(ispp) * LgtMod
                    AGgrowC = GrowC * (1 - CallocBGprop(ispp))
                    BGallocC = GrowC * CallocBGprop(ispp)
                    If AGgrowC > maxPlantAGC(ispp) - PIP(ispp, iind, 1) Then AGgrowC = maxPlantAGC(ispp) - PIP(ispp, iind, 1)
                    If AGgrowC < 0 Then AGgrowC = 0
                    If BGallocC > maxPlantBGC(ispp) - PIP(ispp, iind, 3) Then BGallocC = maxPlantBGC(ispp) - PIP(ispp, iind, 3)
                    If BGallocC < 0 Then BGallocC = 0

                    'Nitrogen for the new aboveground tissue comes from the rhizome nitrogen above what its carbon holds.
                    AGgrowN = AGgrowC / initAGCNrat(ispp)
                    BGNavail = PIP(ispp, iind, 4) - PIP(ispp, iind, 3) / initBGCNrat(ispp)
                    If BGNavail < 0 Then BGNavail = 0
                    If AGgrowN > BGNavail Then
                        'Aboveground growth limited because not enough nitrogen is in the belowground part to send up.
                        LFASpp(ispp, 5) = LFASpp(ispp, 5) + 1
                        If AGgrowN > 0 Then
                            BGallocC = BGallocC * BGNavail / AGgrowN
                            AGgrowC = AGgrowC * BGNavail / AGgrowN
                        End If
                        AGgrowN = BGNavail
                    End If

                    PIP(ispp, iind, 1) = PIP(ispp, iind, 1) + AGgrowC
                    PIP(ispp, iind, 2) = PIP(ispp, iind, 2) + AGgrowN
                    PIP(ispp, iind, 4) = PIP(ispp, iind, 4) - AGgrowN
                    PIP(ispp, iind, 3) = PIP(ispp, iind, 3) + BGallocC
                    AGHeightCalc(ispp, iind)

                    'Productivity sums are per m^2 of grid.
                    CNPPDaySpp(ispp) = CNPPDaySpp(ispp) + (AGgrowC + BGallocC) / GridArea
                    CNPPYrSpp(ispp) = CNPPYrSpp(ispp) + (AGgrowC + BGallocC) / GridArea
                    CANPPYrSpp(ispp) = CANPPYrSpp(ispp) + AGgrowC / GridArea
                    CNPPYr = CNPPYr + (AGgrowC + BGallocC) / GridArea
                    CAGgrowthYr = CAGgrowthYr + AGgrowC / GridArea
                    CBGallocYr = CBGallocYr + BGallocC / GridArea
                    CfixedDay = CfixedDay + AGgrowC + BGallocC
                End If
            Next
        Next

        'Photosynthetic carbon enters the ecosystem.
        EcosCinout = EcosCinout + CfixedDay
    End Sub

#End Region

#Region "AGHeightCalc: Calculate the height of an aboveground tissue provided its identpip properties (ispp and iind numbers) and its live and dead aboveground biomass."
    Private Sub AGHeightCalc(ByVal ispp As Integer, ByVal iind As Integer)
        'This subroutine calculates the height of an individual stem, based on its aboveground biomass.
        'Height includes DV tissue weight; max height is 4.

        'No input parameters.  Carrier variables Phgt(i,j), cconcTissue and PIP(ispp,iind,1) are globally acessable
        'Called in Litterfall

        'Local variables
        Dim AGBio As Double 'Parameter values at iday coming into this routine
        Dim DVbio As Single

        'Assign Variables
        AGBio = PIP(ispp, iind, 1)
        DVbio = PIP(ispp, iind, 6)

        Phgt(ispp, iind) = AlloBioHgtA(ispp) * ((AGBio + DVbio) / cconcTissue) ^ AlloBioHgtB(ispp)
        ' Height uses live plus standing dead C, converted to biomass with cconcTissue. Example:
        ' 45 g C at 0.45 is 100 g, and AlloBioHgtA 0.1 with AlloBioHgtB 0.5 gives a height of 1.0.
        ' Any result above 4 is held at 4. This must rerun after PIP(,,1) or PIP(,,6) changes,
        ' because cutting, herbicide and burning read Phgt.
        If Phgt(ispp, iind) > 4 Then
            Phgt(ispp, iind) = 4
        End If

    End Sub

#End Region

#Region "MgmtBioCut (biomass cutting treatment)."
    Private Sub MgmtBioCut(ByVal ispp As Int32, ByVal iind As Int32, ByRef BioCutLitAGC As Single, ByRef BioCutLitSDC As Single, ByRef BioCutLitAGN As Single, ByRef BioCutLitSDN As Single)
        'This subroutine cuts individual biomass to a set height mimicking the aftereffects of a biomass cutting treatment.

        'No input parameters.  Variable data is stored in global variables.

        'Local variables
        Dim TotalHgt As Single
        ' Phgt must be current here; Litterfall recomputes it after every change to the stem.
        TotalHgt = Phgt(ispp, iind)


        ' Cutting removes the share of the stem above the cut height, taken equally from live and
        ' dead C. N goes at each tissue's own N:C ratio. Example: cutting a 2.0 tall stem at 0.5
        ' removes 75% of its C. A stem no taller than the cut height gets zeros in all four
        ' outputs, so the caller can subtract them without a check.
        If BioCutHeight < TotalHgt Then
            BioCutLitAGC = PIP(ispp, iind, 1) * (1 - BioCutHeight / TotalHgt)
            BioCutLitSDC = PIP(ispp, iind, 6) * (1 - BioCutHeight / TotalHgt)
            If PIP(ispp, iind, 1) > 0 Then
                BioCutLitAGN = BioCutLitAGC * PIP(ispp, iind, 2) / PIP(ispp, iind, 1)
            Else
                BioCutLitAGN = 0
            End If
            If PIP(ispp, iind, 6) > 0 Then
                BioCutLitSDN = BioCutLitSDC * PIP(ispp, iind, 7) / PIP(ispp, iind, 6)
            Else
                BioCutLitSDN = 0
            End If
        Else
            BioCutLitAGC = 0
            BioCutLitSDC = 0
            BioCutLitAGN = 0
            BioCutLitSDN = 0
        End If

    End Sub


#End Region



#Region "BGRhizRepro: Identify the rhizome internodes that have enough reserves to branch, and initiate the appropriate development sequence for them, either a new runner or leading branch."
    Private Sub BGRhizRepro()
        'This subroutine decides whether a rhizome internode with an aboveground stem has the reserves to grow a new daughter internode, and whether it also branches.

        'No input parameters specified. All carrier data kept in global variables.

        'Local Variables
        Dim ispp As Short 'ispp = Plant species number
        Dim iindnew, iind As Integer 'New and existing rhizome internode numbers
        Dim BudAGC As Single 'Aboveground C of the stem on the internode
        Dim BudBGC, BudBGN As Single 'Belowground C and N of the internode
        Dim Transthreshcost As Single 'Energetic expense incurred by the parent internode when transferring C resources to build a new daughter internode.
        Dim openspot As Boolean 'True if there is room in the arrays for a new rhizome internode

        'Any Beginning C storage in the new rhizome will come from C already stocked in the parent rhizome internode.
        For ispp = 1 To 5
            ' Only emergent clonal species branch here; every other species adds error 12 on each
            ' call.
            If PlantType(ispp) = 1 Then 'can say if plant is capable of prostrate growth
                ' A For loop reads its end value once, so internodes created during this call are
                ' not visited until the next call.
                For iind = 1 To iindmax(ispp)
                    BudAGC = PIP(ispp, iind, 1)
                    If BudAGC > 0 Then
                        BudBGC = PIP(ispp, iind, 3)  'Belowground C of the internode
                        BudBGN = PIP(ispp, iind, 4)  'Belowground N of the internode
                        ' The construction cost scales with the internode's characteristic length.
                        ' Example: CIDistCostParm 0.001, maxPlantBGC 300 and cidist 10 cost 3 g C.
                        Transthreshcost = CIDistCostParm * maxPlantBGC(ispp) * cidist(ispp)
                        ' An internode may start a daughter only if, after sending rhizAllocCProp
                        ' of maxPlantBGC and paying the construction cost, it still holds more
                        ' than its retained C. N is tested the same way, without a cost. Example:
                        ' maxPlantBGC 300, rhizAllocCProp 0.1, rhizRetCProp 0.2 and a cost of 3
                        ' require more than 93 g C, and at ratio 50 more than 1.8 g N.
                        If (BudBGC - rhizAllocCProp(ispp) * maxPlantBGC(ispp) - Transthreshcost > maxPlantBGC(ispp) * rhizRetCProp(ispp)) And (BudBGN - rhizAllocCProp(ispp) * maxPlantBGC(ispp) / initBGCNrat(ispp) > maxPlantBGC(ispp) / initBGCNrat(ispp) * rhizRetCProp(ispp)) Then
                            'Start a new bud and send it off in another direction - bud to shoot and rhiz internode connection.
                            If (pgr(ispp, iind, 3) = 0) Then
                                'The internode has not grown a daughter yet.
                                iindnew = 0
                                openspot = False
                                Call Findiind(ispp, openspot, iindnew)
                                If openspot Then
                                    BGRhizEstab(ispp, iind, iindnew, rhizAllocCProp(ispp) * maxPlantBGC(ispp), rhizAllocCProp(ispp) * maxPlantBGC(ispp) / initBGCNrat(ispp), Transthreshcost)
                                End If
                                ' This is counted even when the arrays were full and no internode
                                ' was made.
                                LFASpp(ispp, 9) = LFASpp(ispp, 9) + 1
                                Randomize()
                                ' A transmission branch needs ClonalBranching and a draw below
                                ' TbranchProb. The reserve test is repeated because the first
                                ' daughter has already drawn down the parent.
                                If ClonalBranching And Rnd() < TbranchProb(ispp) Then
                                    'if yes branch rhizome event occurs, check to see if there are enough resources (again) and if not, forget it. Do need to recalculate reserve resources after first branch event.
                                    BudBGC = PIP(ispp, iind, 3)
                                    BudBGN = PIP(ispp, iind, 4)
                                    If (BudBGC - rhizAllocCProp(ispp) * maxPlantBGC(ispp) - Transthreshcost > maxPlantBGC(ispp) * rhizRetCProp(ispp)) And (BudBGN - rhizAllocCProp(ispp) * maxPlantBGC(ispp) / initBGCNrat(ispp) > maxPlantBGC(ispp) / initBGCNrat(ispp) * rhizRetCProp(ispp)) Then
                                        'iind is definitely the existing bud iindnew is definitely the new
                                        iindnew = 0
                                        openspot = False
                                        Call Findiind(ispp, openspot, iindnew)
                                        If openspot Then
                                            BGRhizEstab(ispp, iind, iindnew, rhizAllocCProp(ispp) * maxPlantBGC(ispp), rhizAllocCProp(ispp) * maxPlantBGC(ispp) / initBGCNrat(ispp), Transthreshcost)
                                        End If
                                        LFASpp(ispp, 10) = LFASpp(ispp, 10) + 1
                                    End If
                                End If
                            Else
                                ' An internode that already has a daughter can only add a lead
                                ' branch, again after a fresh reserve test.
                                If ClonalBranching And Rnd() < LbranchProb(ispp) Then
                                    'if yes branch lead rhizome event occurs, check to see if there are enough resources (again) and if not, forget it.
                                    BudBGC = PIP(ispp, iind, 3)
                                    BudBGN = PIP(ispp, iind, 4)
                                    If (BudBGC - rhizAllocCProp(ispp) * maxPlantBGC(ispp) - Transthreshcost > maxPlantBGC(ispp) * rhizRetCProp(ispp)) And (BudBGN - rhizAllocCProp(ispp) * maxPlantBGC(ispp) / initBGCNrat(ispp) > maxPlantBGC(ispp) / initBGCNrat(ispp) * rhizRetCProp(ispp)) Then
                                        'iind is definitely the existing bud iindnew is definitely the new
                                        iindnew = 0
                                        openspot = False
                                        Call Findiind(ispp, openspot, iindnew)
                                        If openspot Then
                                            BGRhizEstab(ispp, iind, iindnew, rhizAllocCProp(ispp) * maxPlantBGC(ispp), rhizAllocCProp(ispp) * maxPlantBGC(ispp) / initBGCNrat(ispp), Transthreshcost)
                                        End If
                                        LFASpp(ispp, 11) = LFASpp(ispp, 11) + 1
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            Else
                ErrCount = ErrCount + 1
                ErrLast = 12
            End If
        Next

    End Sub

#End Region

#Region " BGRhizEstab: Actual creation of a rhizome tip bud tissue as a rhizome internode."
    Private Sub BGRhizEstab(ByVal ispp As Short, ByVal iind As Integer, ByVal iindnew As Integer, ByVal CtranstoNew As Single, ByVal NtranstoNew As Single, ByVal CCostInternode As Single)
        'This subroutine creates a new rhizome internode that has just developed in direct response to carbohydrate transfers from its parent internode.

        'This subroutine calcs rhizome development and provides most parameters directly to the new daughter rhizome internode.
        'Growth arrays are adjusted for both the daughter internode and parent tissues.

        'Local Variables
        Dim TurnSign As Short 'Sign of the turn, 1 or -1
        Dim AngleChange As Single 'Change in growth angle from the parent internode
        Dim DirectChangeX, DirectChangeY As Single 'Pythagorean Changes in direction (x and y dimensions) from one rhizome to next.
        Dim endx, endy As Single 'Final changed x and y grid location, in C continuous coordinates. This becomes the next rhizome's pil values.
        Dim excessx, excessy As Single 'Difference between a location above the max grid number and the max grid number.

        'Draw out the remaining rhizome internode bud tip biomass into the newly developed rhizome internode. Add C and N from parent to newly developed rhizome.
        PIP(ispp, iind, 3) = PIP(ispp, iind, 3) - CtranstoNew - CCostInternode
        ' The daughter's pools are assigned, not added, because Findiind hands out a slot above
        ' every slot used so far. The construction cost comes out of the parent's C and is added
        ' to its PIP(,,5).
        PIP(ispp, iindnew, 3) = CtranstoNew
        PIP(ispp, iind, 4) = PIP(ispp, iind, 4) - NtranstoNew
        PIP(ispp, iindnew, 4) = NtranstoNew
        PIP(ispp, iind, 5) = PIP(ispp, iind, 5) + CCostInternode
        If PIP(ispp, iind, 3) < 0 Then
            ErrCount = ErrCount + 1
            ErrLast = 15
        End If

        'Change direction and make a new location.
        TurnSign = 1
        Randomize()
        If Rnd() < 0.5 Then
            TurnSign = -1
        End If
        ' The turn has a random size up to MaxVRangle(ispp) and a random sign, and it is added to
        ' the parent's angle. The step is then one cidist along the new angle.
        AngleChange = TurnSign * MaxVRangle(ispp) * Rnd()
        'The new internode's growth angle is the parent's angle plus a random change.
        pga(ispp, iindnew) = pga(ispp, iind) + AngleChange
        DirectChangeX = cidist(ispp) * Math.Cos(pga(ispp, iindnew))
        DirectChangeY = cidist(ispp) * Math.Sin(pga(ispp, iindnew))
        endx = pil(ispp, iind, 1) + DirectChangeX
        endy = pil(ispp, iind, 2) + DirectChangeY
        ' The grid wraps at its edges. Example: GridixMax 10 and s 2 give a width of 20, so x = 21
        ' becomes 1 and x = -3 becomes 17. Only one width is added or removed, so cidist must be
        ' shorter than the grid's width and height. pgr(,,2) = 1 marks a daughter that was placed
        ' by wrapping.
        excessx = endx - GridixMax * s
        'If computed x-coordinate is less than zero, or beyond the grid, wrap it back into the grid at the other side of the surface.
        pgr(ispp, iindnew, 2) = 0
        If endx < 0 Then
            endx = (GridixMax * s) + endx
            pgr(ispp, iindnew, 2) = 1
        ElseIf excessx > 0 Then
            endx = excessx
            pgr(ispp, iindnew, 2) = 1
        End If
        'Same scenario for the y-coordinate position
        excessy = endy - GridiyMax * s
        If endy < 0 Then
            endy = (GridiyMax * s) + endy
            pgr(ispp, iindnew, 2) = 1
        ElseIf excessy > 0 Then
            endy = excessy
            pgr(ispp, iindnew, 2) = 1
        End If
        'Assigned values
        pil(ispp, iindnew, 1) = endx
        pil(ispp, iindnew, 2) = endy

        ' pgr(,,1) is copied from the parent. The parent is marked as having a daughter, which
        ' sends later calls of BGRhizRepro to the lead branch path. Its counters pgr(,,4) and
        ' pgr(,,5) restart at zero.
        pgr(ispp, iindnew, 1) = pgr(ispp, iind, 1)
        pgr(ispp, iindnew, 3) = 0
        pgr(ispp, iind, 3) = 1
        pgr(ispp, iind, 4) = 0
        pgr(ispp, iind, 5) = 0

        pgr(ispp, iindnew, 6) = iind
        ' The ancestor list shifts by one. The parent becomes the first ancestor, and the parent's
        ' first four ancestors become the daughter's second to fifth. The parent's fifth is
        ' dropped, which is why parent subsidy can reach at most five levels.
        pgr(ispp, iindnew, 7) = pgr(ispp, iind, 6)
        pgr(ispp, iindnew, 8) = pgr(ispp, iind, 7)
        pgr(ispp, iindnew, 9) = pgr(ispp, iind, 8)
        pgr(ispp, iindnew, 10) = pgr(ispp, iind, 9)

    End Sub

#End Region

#Region "Subsub FindIindRhiz assigns a new individual rhizome location and addresses for a rhizome."
    Private Sub Findiind(ByVal ispp As Short, ByRef openspot As Boolean, ByRef iindnew As Integer)
        'This subroutine takes the index number of an individual and returns and indicator that there is a new space available and a number that has already been incremented from the rest of the other array to that index.

        'Single input parameter used is ispp, index species number for rhizome internode.
        If iindmax(ispp) = maxindivs Then
            'If the next index number is greater than the number of available spaces for rhizome internodes in arrays.
            openspot = False
            ErrCount = ErrCount + 1
            ErrLast = 13
            ' The message box appears only on the first overflow in a run, but every overflow adds
            ' to ErrCount. iindnew is left unchanged when there is no room, so callers must check
            ' openspot.
            If Not firstErr13 Then
                MsgBox("The model tried to create a new individual rhizome for species " & ispp & " but there was already " & maxindivs & " individuals; no space in storage arrays for another.")
                firstErr13 = True
            End If
        Else
            'In the usual case, the new individual number is incremented by one.
            openspot = True
            ' Slots are handed out in order and never reused, so iindmax only grows.
            iindnew = iindmax(ispp) + 1
            iindmax(ispp) = iindmax(ispp) + 1
        End If

    End Sub

#End Region

#Region "Litterfall Subsection"
    Private Sub Litterfall(ByVal iyr As Short, ByVal iday As Short)
        'For very small amounts of DVbio, I have to be careful that only the correct amount transfers.

        'No input parameters other than the year and day. Variable data is carried by global variables across the life of the model.

        'Locals
        Dim iind As Integer
        Dim ispp As Short
        Dim ltrDVC, ltrDVN, RatioC2NDV As Single
        Dim BioCutLitAGC, BioCutLitSDC, BioCutLitAGN, BioCutLitSDN As Single 'Biomass C and N cut by the biomass cutting treatment.
        Dim HbcideMaxHgt As Single
        Dim BurnHytempA, BurnHytempB, BurnHytempC, BurnHytempD, BurnHytempE, BurnHytempF, BurnHytempNVol, BurnHytempNtoRoot As Single 'Temporary values of the burn treatment.
        Dim BurnCLoss, BurnLitC, BurnLitN As Single 'C removed by fire, and C and N of burn top removal that falls as litter

        'Multiple possible causes of litterfall and dead stem tissue; set beginning variables.

        If Hbcide = True Then
            'Tallest stem height, used as the reference for herbicide mortality.
            HbcideMaxHgt = 0
            ispp = 1
            Do While ispp <= 5
                For iind = 1 To iindmax(ispp)
                    If Phgt(ispp, iind) > HbcideMaxHgt Then
                        HbcideMaxHgt = Phgt(ispp, iind)
                    End If
                Next
                ispp = ispp + 1
            Loop
        End If
        If BurnTr = True Then
            ' The burn height is the unburned part of the average live canopy. Water protects
            ' stems: when the water level is above the burn height plus the muck depth, the burn
            ' height rises to the water surface. Example: AGLThicknessAvg 100 and BurnTrLitSev 0.6
            ' give 40; water at 70 over 20 of muck raises it to 50.
            BurnTrHeight = AGLThicknessAvg * (1 - BurnTrLitSev)
            If Waterlvl(iyr, iday) > (BurnTrHeight + MUCKThicknessAvg) Then
                BurnTrHeight = Waterlvl(iyr, iday) - MUCKThicknessAvg
            End If
        End If
        ispp = 1
        Do While ispp <= 5
            ' Only emergent clonal species are processed; any other type adds error 8 on each
            ' call.
            If PlantType(ispp) = 1 Then
                If iday >= 60 And iday < GSstart Then
                    'For the right time of yr I do the DV bio conversion to litter
                    For iind = 1 To iindmax(ispp)
                        If PIP(ispp, iind, 6) > 0 Then  'If DVbio has a nonzero value at all
                            If PIP(ispp, iind, 7) > 0 Then
                                RatioC2NDV = PIP(ispp, iind, 6) / PIP(ispp, iind, 7)
                            Else
                                RatioC2NDV = 0
                                If PIP(ispp, iind, 7) = 0 Then
                                    ErrCount = ErrCount + 1
                                    ErrLast = 7
                                ElseIf PIP(ispp, iind, 7) < 0 Then
                                    ' N just below zero from rounding is cleared without an error.
                                    ' Below -0.00001 it counts as error 6, and N of exactly zero
                                    ' counts as error 7.
                                    If PIP(ispp, iind, 7) < -0.00001 Then
                                        ErrCount = ErrCount + 1
                                        ErrLast = 6
                                    End If
                                    PIP(ispp, iind, 7) = 0
                                End If
                            End If
                            ' Standing dead falls from day 60 until the day before GSstart, at
                            ' PlantLitProp / 45 of the current stock per day. Example: 100 g with
                            ' PlantLitProp 0.9 drops 2 g. N leaves at the stock's C:N ratio.
                            ltrDVC = PIP(ispp, iind, 6) * PlantLitProp(ispp) / 45
                            If RatioC2NDV > 0 Then ltrDVN = ltrDVC / RatioC2NDV Else ltrDVN = 0
                            ' Once the remainder would drop below 0.1, or on the last day before
                            ' GSstart, the whole stock falls. With daily calls, no dead stem is
                            ' carried into the growing season.
                            If (PIP(ispp, iind, 6) - ltrDVC < 0.1) Or iday = GSstart - 1 Then  'Did it dip below the practical significance threshold?
                                'All remaining dead stem falls before the growing season begins.
                                ltrDVC = PIP(ispp, iind, 6)
                                ltrDVN = PIP(ispp, iind, 7)
                            End If
                            PIP(ispp, iind, 6) = PIP(ispp, iind, 6) - ltrDVC
                            PIP(ispp, iind, 7) = PIP(ispp, iind, 7) - ltrDVN
                            LitterfallSpat(ltrDVC, ltrDVN, ispp, iind)
                            CAGltrfallDay = CAGltrfallDay + (ltrDVC / GridArea)
                            NAGltrfallDay = NAGltrfallDay + (ltrDVN / GridArea)
                            ' Height includes standing dead, so it is recomputed after each loss.
                            Call AGHeightCalc(ispp, iind)
                        End If
                    Next
                ElseIf iday = GSstart Then
                    For iind = 1 To iindmax(ispp)
                        ' At the start of the growing season, internodes whose pgr(,,4) equals
                        ' maxLongev die.
                        If pgr(ispp, iind, 4) = maxLongev(ispp) Then
                            Call BGMortality(ispp, iind)
                        End If
                    Next
                End If
                ' Cutting runs on every call while BioCut is True, for every stem with live or
                ' dead aboveground C.
                If BioCut = True Then
                    For iind = 1 To iindmax(ispp)
                        If PIP(ispp, iind, 1) + PIP(ispp, iind, 6) > 0 Then
                            Call MgmtBioCut(ispp, iind, BioCutLitAGC, BioCutLitSDC, BioCutLitAGN, BioCutLitSDN)
                            ' With BioCutRemoval 0, cut tissue enters the cell as litter and
                            ' counts in the day's litterfall. Otherwise it is exported and booked
                            ' as negative on EcosCinout and EcosNinout.
                            If BioCutRemoval = 0 Then
                                Call LitterfallSpat(BioCutLitAGC, BioCutLitAGN, ispp, iind)
                            Else
                                EcosCinout = EcosCinout - BioCutLitAGC
                                EcosNinout = EcosNinout - BioCutLitAGN
                            End If
                            PIP(ispp, iind, 1) = PIP(ispp, iind, 1) - BioCutLitAGC
                            PIP(ispp, iind, 2) = PIP(ispp, iind, 2) - BioCutLitAGN


                            If BioCutRemoval = 0 Then
                                Call LitterfallSpat(BioCutLitSDC, BioCutLitSDN, ispp, iind)
                            Else
                                EcosCinout = EcosCinout - BioCutLitSDC
                                EcosNinout = EcosNinout - BioCutLitSDN
                            End If
                            PIP(ispp, iind, 6) = PIP(ispp, iind, 6) - BioCutLitSDC
                            PIP(ispp, iind, 7) = PIP(ispp, iind, 7) - BioCutLitSDN
                            If BioCutRemoval = 0 Then
                                CAGltrfallDay = CAGltrfallDay + (BioCutLitAGC / GridArea) + (BioCutLitSDC / GridArea)
                                NAGltrfallDay = NAGltrfallDay + (BioCutLitAGN / GridArea) + (BioCutLitSDN / GridArea)
                            End If
                            Call AGHeightCalc(ispp, iind)
                        End If
                    Next
                End If
                If Hbcide = True Then
                    'Stems tall enough relative to the tallest stem are killed: live aboveground tissue becomes dead stem, and the belowground tissue dies.
                    For iind = 1 To iindmax(ispp)
                        ' A stem dies when its height exceeds (tallest - HbcidePen) / 0.9.
                        ' Example: a tallest stem of 2.0 and HbcidePen 0.4 give 1.78, so stems
                        ' over 1.78 die. The threshold falls below the tallest stem only when
                        ' HbcidePen is more than 10% of its height.
                        If Phgt(ispp, iind) > (HbcideMaxHgt - HbcidePen) / 0.9 Then
                            ' Live aboveground C and N become standing dead before BGMortality
                            ' runs, so they later leave the plant through the dead-stem
                            ' litterfall.
                            PIP(ispp, iind, 6) = PIP(ispp, iind, 6) + PIP(ispp, iind, 1)
                            PIP(ispp, iind, 1) = 0
                            PIP(ispp, iind, 7) = PIP(ispp, iind, 7) + PIP(ispp, iind, 2)
                            PIP(ispp, iind, 2) = 0
                            Call BGMortality(ispp, iind)
                        End If
                    Next
                End If
                If BurnTr = True Then
                    'Live stems above the burn height are partly volatilized and partly fall as litter; dead stems above the burn height are volatilized.
                    For iind = 1 To iindmax(ispp)
                        BurnHytempF = Phgt(ispp, iind)
                        BurnHytempA = PIP(ispp, iind, 1)
                        BurnHytempB = PIP(ispp, iind, 2)
                        If BurnHytempA > 0 Then
                            ' This is the share of the stem above the burn height. Of it,
                            ' BurnTrLiveEff burns off and the rest falls as litter. Example: a 2.0
                            ' tall stem with a burn height of 0.5 has 0.75 above; with an
                            ' efficiency of 0.8, 60% of live C burns and 15% falls. An efficiency
                            ' outside 0 to 1 counts as error 38 and the whole share burns.
                            If BurnHytempF > BurnTrHeight Then
                                BurnHytempC = (BurnHytempF - BurnTrHeight) / BurnHytempF  'Proportion of the stem above the burn height.
                            Else
                                BurnHytempC = 0
                            End If
                            If BurnHytempC > 1 Then
                                BurnHytempC = 1
                                If BurnHytempC < 0 Then
                                    BurnHytempC = 0
                                End If
                            End If
                            If BurnTrLiveEff <= 1 And BurnTrLiveEff >= 0 Then
                                BurnHytempD = BurnTrLiveEff * BurnHytempC
                                BurnHytempE = (1 - BurnTrLiveEff) * BurnHytempC
                            Else
                                ErrCount = ErrCount + 1
                                ErrLast = 38
                                BurnHytempD = 1
                                BurnHytempE = 0
                            End If
                            BurnCLoss = BurnHytempD * BurnHytempA  'g m-2, live C removed by fire
                            BurnLitC = BurnHytempE * BurnHytempA  'g m-2, live C that falls as litter
                            ' N of the burned tissue is taken at the live tissue's N:C ratio.
                            ' BurnTrNVol of it is volatilized and leaves the ecosystem; the rest
                            ' goes to RNP(1) as plant-available N.
                            BurnHytempNVol = BurnTrNVol * BurnCLoss * BurnHytempB / BurnHytempA 'N volatilized by fire
                            BurnHytempNtoRoot = (1 - BurnTrNVol) * BurnCLoss * BurnHytempB / BurnHytempA 'N of burned tissue made available to plants
                            Try
                                BurnLitN = BurnLitC * BurnHytempB / BurnHytempA
                            Catch ex As Exception
                                ErrCount = ErrCount + 1
                                ErrLast = 45
                            End Try
                            If BurnLitC > 0 Then
                                If BurnLitN > 0 Then
                                    Call LitterfallSpat(BurnLitC, BurnLitN, ispp, iind)
                                Else
                                    ErrCount = ErrCount + 1
                                    ErrLast = 44
                                End If
                            End If
                            PIP(ispp, iind, 1) = PIP(ispp, iind, 1) - BurnCLoss - BurnLitC
                            PIP(ispp, iind, 2) = PIP(ispp, iind, 2) - BurnHytempNVol - BurnHytempNtoRoot - BurnLitN
                            CAGltrfallDay = CAGltrfallDay + (BurnLitC / GridArea)  'g m-2 day-1
                            NAGltrfallDay = NAGltrfallDay + (BurnLitN / GridArea)  'g m-2 day-1
                        ElseIf PIP(ispp, iind, 6) > 0 Then
                            ' Dead stems burn only when the stem has no live C; where live C
                            ' exists, the branch above treats only the live part. The burned share
                            ' of dead C is lost, and its N is split the same way.
                            If BurnHytempF > BurnTrHeight Then
                                BurnHytempC = (BurnHytempF - BurnTrHeight) / BurnHytempF  'Proportion of the stem above the burn height.
                            Else
                                BurnHytempC = 0
                            End If
                            If BurnHytempC > 1 Then
                                BurnHytempC = 1
                                If BurnHytempC < 0 Then
                                    BurnHytempC = 0
                                End If
                            End If
                            BurnHytempD = BurnHytempC
                            BurnCLoss = BurnHytempD * PIP(ispp, iind, 6)  'g m-2, dead stem C removed by fire
                            BurnHytempNVol = BurnTrNVol * BurnCLoss * PIP(ispp, iind, 7) / PIP(ispp, iind, 6) 'N volatilized by fire
                            BurnHytempNtoRoot = (1 - BurnTrNVol) * BurnCLoss * PIP(ispp, iind, 7) / PIP(ispp, iind, 6)
                            PIP(ispp, iind, 6) = PIP(ispp, iind, 6) - BurnCLoss
                            PIP(ispp, iind, 7) = PIP(ispp, iind, 7) - BurnHytempNVol - BurnHytempNtoRoot
                        Else
                            BurnHytempNtoRoot = 0
                            BurnCLoss = 0
                            BurnHytempNVol = 0
                        End If
                        ' This runs for every individual; those with nothing to burn carry zeros
                        ' from the branch above. Burned C and volatilized N are booked as
                        ' outflows, and the returned N goes to the NH4 pool.
                        RNP(1) = RNP(1) + BurnHytempNtoRoot
                        LitNminGCPDay = LitNminGCPDay + (BurnHytempNtoRoot / GridArea)  'g m-2 day-1
                        EcosCinout = EcosCinout - BurnCLoss
                        EcosNinout = EcosNinout - BurnHytempNVol

                    Next
                End If

            Else
                'Only emergent clonal plants are handled by this routine.
                ErrCount = ErrCount + 1
                ErrLast = 8
            End If
            ispp = ispp + 1
        Loop

    End Sub

#End Region

End Module

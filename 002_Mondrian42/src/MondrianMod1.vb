Option Explicit On

Module MondrianMod1
    '*** MondrianMod1
    '*** Math model of plant population function on a spatial grid.
    '*** Analogous to mfinalmod11.bas in MondrianFortran (May 2010).

    'Global subroutines in this module:

    'MondrianMain calls all other primary subroutines.  
    'DistrInit calls DistrRandom.
    'DistrRandom calls Findiind and NormDist.
    'DetritalDyn calls DetritalExport, DetritalDynCell and VertDimCalcs, and has error checks.
    'BGRhizRepro calls BGRhizEstab, Rnd, Findiind.
    'Litterfall calls LitterfallSpat and AGHeightCalc.
    'ReadInputs calls FileOpen, Input, and FileClose extensively. 
    '   Also Print and PrintLine.
    'Printout calls Print, PrintLine, and TAB.
    'SetRunsInit calls FileOpen.

    Const maxyrs = 100
    Public maxindivs As Short
    Public maxgenets As Short
    Public ncells As Short
    Public s As Single
    Public GridixMax As Short
    Public GridiyMax As Short
    Public GridArea As Single
    Private EcosystemC As Single
    ''' <summary>
    ''' Running net of all C added to and removed from the system this run. Cmassbal is the year-end
    ''' stock minus this value.
    ''' </summary>
    Private EcosCinout As Single
    Private EcosystemN As Single
    Private EcosNinout As Single
    Private Cmassbal As Single
    Private Nmassbal As Single

    ''' <summary>
    ''' Highest slot index used per species this run. It is never lowered, so loops over 1..iindmax
    ''' must skip empty slots.
    ''' </summary>
    Public iindmax(5) As Short  'year-end individual number maximum
    Private igenmax(5) As Short  'year-end total genet count by species

    ''' <summary>
    ''' These arrays are declared while maxindivs is still 0. RunInit reallocates them once
    ''' ParaAssign has set it. Cell index is Int(position / s) + 1.
    ''' </summary>
    Public pil(5, maxindivs, 2) As Single 'x loc, y loc, 
    ''' <summary>
    ''' pgr slots: 1 genet number; 3 daughter flag; 4 age in years; 5 end-of-season count without a
    ''' stem; 6 to 10 the parent, the parent's parent and so on, as slot indices.
    ''' </summary>
    Public pgr(5, maxindivs, 10) As Short
    Public pga(5, maxindivs) As Single 'ramet orientation angle
    ''' <summary>
    ''' PIP slots: 1 and 2 live AG C and N; 3 and 4 BG C and N; 5 accumulated internode C; 6 and 7
    ''' standing dead C and N. A ramet counts as alive while slot 3 is above 0.
    ''' </summary>
    Public PIP(5, maxindivs, 7) As Single
    Private Phgt(5, maxindivs) As Single
    Private Pdsubmerged(5, maxindivs) As Short
    ''' <summary>
    ''' GCP holds per-cell pool amounts: 1 and 2 surface litter C and N; 3 NH4-N; 4 NO3-N; 5 and 6
    ''' MSOM C and N; 7 and 8 BG litter C and N; 9 and 10 MUCK C and N. The fixed 25 × 25 limits
    ''' ncells to 625.
    ''' </summary>
    Public GCP(25, 25, 10) As Single
    ''' <summary>
    ''' Initial pools per unit area; RunInit multiplies them by cell area s².
    ''' </summary>
    Public GCPinit(10) As Single

    Private SppName(5) As String
    Private SppCsum(5) As Single
    Private SppNsum(5) As Single
    Private SppRams(5) As Short
    Private Sp1AGCsum As Single
    Private Sp1AGNsum As Single
    Private Sp1BGCsum As Single
    Private Sp1BGNsum As Single
    Private Sp1AGnumber As Single
    Private Sp1BGnumber As Single

    ''' <summary>
    ''' Per cell per year: 1 is litter C received and 2 is that C times its species kLit. Their
    ''' ratio gives the next year's kL.
    ''' </summary>
    Private gckcalcs(25, 25, 2) As Single
    Private kL(25, 25) As Single
    ''' <summary>
    ''' RNP is a single grid-wide water pool, held as totals for the whole grid area: 1 is NH4 and 2
    ''' is NO3.
    ''' </summary>
    Private RNP(2) As Single
    Private initRamC(5) As Single  'ramet initial C/N ratio, total as a proportion of PNPP parameters (MFM10p9)
    Private initBGCNrat(5) As Single 'initial belowground C/N ratio of new plant
    Private initAGCNrat(5) As Single  'initial aboveground C/N ratio of new plant
    Private maxPlantAGC(5) As Single  'maximum aboveground plant C per ramet (MFM10p8)
    Private maxPlantBGC(5) As Single  'maximum belowground plant C per ramet
    Private PlantType(5) As Short
    Private resorbProp(5) As Single  'aboveground nutrient senescent resorption proportion
    Private maxLongev(5) As Short  'maximum longevity of ramet
    Private PlantLitProp(5) As Single
    Private kLit(5) As Single
    Private relGrate(5) As Single  'relative maximum growth rate of plant
    Private rhizRetCProp(5) As Single
    Private rhizAllocCProp(5) As Single
    Private cidist(5) As Single  'distance between new and old rhizome nodes.
    Private AGEstparmA(5) As Single
    Private CallocBGprop(5) As Single
    Private MaxVRangle(5) As Single
    Private PBGCNNmin(5) As Single
    Private SubsidyPar(5) As Short
    Private FloodMortDays(5) As Short
    Private AlloBioHgtA(5) As Single
    Private AlloBioHgtB(5) As Single
    Private LgtExtCurveA(5) As Single
    Private LgtExtCurveB(5) As Single
    Private LgtExtCurveC(5) As Single
    Private LgtEHeight(5) As Single
    Private BioFullShade(5) As Single
    Private TbranchProb(5) As Single
    Private LbranchProb(5) As Single

    Private RGRLgtModSum(5) As Single
    Private RGRLgtModNum(5) As Integer

    ''' <summary>
    ''' Shared vertical dimensions always describe the most recently computed cell. Call
    ''' VertDimCalcs for a cell before reading them.
    ''' </summary>
    Private AGLvertdim(2) As Single
    Private BGLvertdim(2) As Single
    Private MUCKvertdim(2) As Single
    Private MSOMvertdim(2) As Single
    Private NH4vertdim(2) As Single
    Private NO3vertdim(2) As Single
    ''' <summary>
    ''' Indexed by year and day for up to maxyrs years, so Runyears must not exceed 100.
    ''' </summary>
    Private Waterlvl(maxyrs, 365) As Single
    Private WaterlvlLast5days(5) As Single
    Private NH4NinputLand(maxyrs, 365) As Single
    Private NO3NinputLand(maxyrs, 365) As Single
    Private FlushProp(maxyrs, 365) As Single

    Private MowTmt(maxyrs, 365) As Integer
    Private MowHeight(maxyrs, 365) As Single

    Private BioCutDay(5) As Short
    Private HbcideDay(5) As Short
    Private BurnTrDay(5) As Short

    Private CNPPDaySpp(5) As Single
    Private CNPPYrSpp(5) As Single
    Private CANPPYrSpp(5) As Single

    ''' <summary>
    ''' Slots 1 to 475 hold parameter file rows in file order; slot 0 is unused.
    ''' </summary>
    Private ParaValue(475) As Single

    Private PropBGCNneedAnnTot(5) As Single
    Private PropBGCNneedAnnNum(5) As Integer

    ''' <summary>
    ''' LFA counters 1 to 11 per species, reset yearly in YearInit.
    ''' </summary>
    Private LFASpp(5, 25) As Integer
    Private PIPCsum As Single
    Private PIPNsum As Single
    Private GCPAGlitCsum As Single
    Private GCPAGlitNsum As Single
    Private GCPBGlitCsum As Single
    Private GCPBGlitNsum As Single
    Private GCPINsum As Single
    Private GCPMUCKCsum As Single
    Private GCPMUCKNsum As Single
    Private GCPMSOMCsum As Single
    Private GCPMSOMNsum As Single

    Private LRParaChangeIndex(16) As Short
    Private LRParaChangeName(16) As String
    ''' <summary>
    ''' Up to 250 batch subsets, each with up to 15 changed values.
    ''' </summary>
    Private LRParaChangeVals(250, 16) As Single
    Private nLRParaChangVars As Short
    Private LitNminGCPDay As Single
    Private MSOMNminGCPDay As Single
    Private MUCKNminGCPDay As Single
    Private NitrifDay As Single
    Private NDntrDay As Single
    Private CtoMSOMDay As Single
    Private CtoMUCKDay As Single
    Private CHetRespDay As Single
    Private ErrCount As Integer
    Private ErrLast As Short
    Private firstErr13 As Boolean
    Private LTfloodtally As Integer

    ''' <summary>
    ''' Annual N and C tallies are per unit area; daily flows are divided by GridArea before adding.
    ''' </summary>
    Private NtransYr As Single
    Private NH4NhydexpYr As Single
    Private NO3NhydexpYr As Single
    Private NH4NUptakeYr As Single
    Private NO3NUptakeYr As Single
    Private NH4NinfluxYr As Single
    Private NO3NinfluxYr As Single
    Private NinfluxLandYr As Single
    Private NdetexpYr As Single
    Private NAGltrfallYr As Single
    Private NBGltrfallYr As Single
    Private NAGltrfallDay As Single
    Private NBGLtrfallDay As Single
    Private LitNminYr As Single
    Private MSOMNminYr As Single
    Private MUCKNminYr As Single
    Private NitrifYr As Single
    Private NDntrYr As Single
    Private CNPPYr As Single
    Private CNEPYr As Single
    Private CHetRespYr As Single
    Private CAGgrowthYr As Single
    Private CBGallocYr As Single
    Private CAGltrfallYr As Single
    Private CBGltrfallYr As Single
    Private CAGltrfallDay As Single
    Private CBGLtrfallDay As Single
    Private CdetExpYr As Single
    Private CtoMSOMYr As Single
    Private CtoMUCKYr As Single

    '*** Miscellaneous model parameters ***

    Public CIDistCostParm As Single
    Public BGpersist As Short
    Private LgtCompPrintDay As Short
    Private LTflooddepth As Single
    Private FlushPropMult As Single
    Private DetExpProp As Single
    Private kMSOM As Single
    Private kMUCK As Single
    Private LitAnmod As Single
    Private MuckAnmod As Single
    Private MSOMAnmod As Single
    Private kBioturb As Single
    Private GCPhumProp As Single
    Private LitCritCNRat As Single
    Private HumifCNrat As Single
    Private TeffLitOMparm As Single
    Private bdAGL As Single
    Private bdBGL As Single
    Private bdMUCK As Single
    Private bdMSOM As Single
    Private cconcMUCK As Single
    Private cconcMSOM As Single
    Private cconcTissue As Single
    Private AGLThicknessSum As Single
    Private AGLThicknessAvg As Single
    Private MUCKThicknessSum As Single
    Private MUCKThicknessAvg As Single
    Private BGLspread As Single
    Private MSOMdepth As Single
    Private NitrifParm As Single
    Private DntrParm As Single
    Private AZdepth As Single
    Private HetRespBench As Single

    Public myIntfcMain As New frmIntfcMain
    Public myInitial As New frmInitial
    Public myEndMsg As New frmEndMsg
    Public myProgress As New frmProgress
    Public myLRSProgress As New frmLRSProgress

    '*** Scenario flag variable declarations ***

    Public Runyears As Short
    Public LitSuppressVR As Boolean
    Public LitSpatDistr As Short
    Public TeffOM As Boolean
    Public TeffLitOM As Boolean
    Public LgtComp As Boolean
    Public FloodMortality As Boolean  'MFM pvr5: flag for shutting off flood mortality.
    Public ClonalBranching As Boolean  'MFM pvr5: flag for setting clonal branching rate to zero.
    Public PTNSN As Boolean  'MFM pvr5: flag for shutting off parent transfer with no S+N.

    '*** User-specified 1st year parameters ***

    Public Baseyear As Short 'Declare in frmInitial
    Private NH4NinflowMult As Single
    Private NO3NinflowMult As Single
    Private NH4NinputPpt As Single
    Private NO3NinputPpt As Single

    '*** Parameters for yearly changeable Scenarios ***

    Private TambAnnAvgStart As Single
    Private TambAnnAvgEnd As Single
    Private TambMaxDev As Single
    Private TdayAir As Single
    Private TdayWater As Single
    Private WaterlvlDay As Single
    Private TrailAvgWlvl As Single  'trailing avg of 5 previous days 
    Private GSstart As Short
    Private GSend As Short
    Private GSeas As Boolean

    Private BioCutStartYr As Short
    Private BioCutEndYr As Short
    Private BioCutHeight As Single
    Private BioCut As Boolean
    Private BioCutRemoval As Short

    Private HbcideStartYr As Short
    Private HbcideEndYr As Short
    Private HbcidePen As Single
    Private Hbcide As Boolean

    Private BurnTrStartYr As Short
    Private BurnTrEndYr As Short
    Private BurnTrLitSev As Single
    Private BurnTrNVol As Single
    Private BurnTrLiveEff As Single
    Private BurnTr As Boolean
    Private BurnTrHeight As Single

    '*** User Input Variable declarations *** 

    Public nStochasticRuns As Short
    Public LargeRunSet As Boolean
    Public ninsubset As Short  'number of runs with different parameters
    Private sppcomb As Short  'species combination number from the seed input file
    Public Printvars As Short
    Public PrintSuppress As Boolean
    Public Graphvars As Short
    Public GraphBackColor As Short

    Public outfile11 As String  'Set in frmIntfcMain.SetOutput
    Public outfile12 As String  'Set in frmIntfcMain.SetOutput
    Public outfile13 As String  'Set in frmIntfcMain.SetOutput
    Public outfile14 As String  'Set in frmIntfcMain.SetOutput
    Public outfile15 As String  'Set in frmIntfcMain.SetOutput
    Public outfile16 As String  'Set in frmIntfcMain.SetOutput
    Public parafile As String
    Public seedfile As String
    Public scenariofile As String
    Public batchfile As String
    Public outputfolder As String

    Private OutputComments(16) As String

    '*** Species Arrays ***

    Public SppInitNum(5) As Short
    Public SppInitYr(5) As Short
    Public SppInitCohorts(5) As Short 'number of cohorts
    Public SppInitInterval(5) As Short 'yrs between initial cohorts
    Public SppBckgndNum(5) As Single

    '******************************
    '*** Main Program Subroutine 
    '
    Public Sub MondrianMain()

        ' MondrianMain relies on ReadInputs having run first, because ninsubset, ParaValue, the
        ' seed arrays and the daily scenario arrays are only filled there. The outfile names must
        ' also be set before SetRunsInit opens them.
        SetRunsInit()  'open files, initialize some vars to zero. 

        For laRunSubset = 1 To ninsubset

            If LargeRunSet = True Then ParaRevise(laRunSubset)  'Revise parameter values
            ' ParaAssign must follow ParaRevise so the batch values reach the derived variables.
            ' It must also precede RunInit, because RunInit sizes the ramet arrays from maxindivs
            ' and the grid from GridixMax, both set here.
            ParaAssign()

            For lrun = 1 To nStochasticRuns

                ' RunInit reallocates every ramet array and the grid, so each stochastic run
                ' starts empty. Genet numbering and the mass-balance tallies also restart.
                RunInit(lrun, laRunSubset)  'Initialize some vars used in a model run and estab number and size of grid

                For iyr = 1 To Runyears

                    YearInit(iyr)
                    DistrInit(iyr)  'Distribute initial population to grid, distribute background population to grid
                    '  Define day variables:

                    For iday = 1 To 365

                        DayInit(iyr, iday)
                        NutrientInputs(iyr, iday) 'Nutrient Inputs: Hydrologic, Landscape, Fixation
                        NutrientTrans() 'Nutrient Transport between soils and water 
                        '***  Plant Litterfall.  Litter falls to soil and can be moved around grid, 
                        '***  partially decomposed while on surface.  
                        Litterfall(iyr, iday) '(chgs for litterfall effic function)				
                        DetritalDyn(iyr, iday)  'Detritus becomes MSOM pool. Decomp, conservative transport in MUCK. 
                        'Change for distribution to MUCKsoilsub and MSOMsoilsub. 
                        '***  Growing season processes and plant physiology.  
                        If GSeas = True Then

                            BGNUptake()  'Allocate N to plants based on light, calculate N taken up by each plant
                            ' Stem establishment runs only on days of the year divisible by 5
                            ' inside the growing season. The end-of-season no-stem counter in
                            ' AGStemEstablish depends on this spacing.
                            If iday Mod 5 = 0 Then AGStemEstablish(iday) 'Establish new aboveground stems if possible
                            AGPlantGrowth(iday)  'Grow current plant bio based on C/N ratio, Calculate C allocation  
                            ' Rhizome reproduction runs every 8th day counted from GSstart, e.g.
                            ' GSstart 100 gives days 100, 108, 116 and so on.
                            If (iday - GSstart) Mod 8 = 0 Then BGRhizRepro()  'Belowground rhizome reproduction, raw transfer
                            If FloodMortality Then FloodingMortality(iyr, iday)   'MFM pvr4

                        End If 'end of growing season portion of day

                        ' GSeas is False on day GSend + 1, so senescence sits outside the
                        ' growing-season block. If GSend is 365 this day never comes.
                        If iday = GSend + 1 Then Senescence()  'Plant senescence day after last growing season day

                        ' Long-term flooding is checked every day of the year, not only in the
                        ' growing season, so the consecutive-day tally sees winter water levels
                        ' too.
                        If FloodMortality Then FloodingMortality2(iyr, iday)  'MFM pvr6

                        NutrientExport(iyr, iday)  'Transport nutrients leaving the catchment
                        ' Adds today's litterfall into the yearly totals. It must run before
                        ' Printout so the day-365 row includes the last day.
                        DayEndCalcs()  'note:  Do not skip

                        If iday = 365 Then
                            ' AgeIncrement and YearEndCalcs run on day 365 before Sums and
                            ' Printout, so the printed mass balance and ages are for the year just
                            ' ended.
                            AgeIncrement()  'Increment age counter on all living ramets at end of year
                            YearEndCalcs()
                        End If

                        Sums()  'note:  Do not skip

                        ' Printout is called daily but writes header comments only on day 1 of the
                        ' first run and data rows only on day 365.
                        Printout(laRunSubset, lrun, iyr, iday)  'print all vars at end of yr

                    Next iday 'iday

                Next iyr 'iyr

            Next lrun 'Total number of stochastic runs

        Next laRunSubset 'LR subset loop

        FileClose(11)
        FileClose(13)
        FileClose(15)
        FileClose(16)
        If LargeRunSet = True Then
            myLRSProgress.Close()
        Else
            myProgress.Close()
        End If
        myEndMsg.Show()

    End Sub
    '***  End main program subroutine

    '*************************************
    '*** General Callable Subs:
    '*************************************

    '*** Distribution of Initial Population
    Private Sub DistrInit(ByVal iyr As Short)
        '***Distributes the initial population and assigns parameters. 

        Dim istart As Short

        ' Cohort k of a species is placed in year SppInitYr + (k - 1) × SppInitInterval. Example:
        ' year 1, interval 3 and 3 cohorts give years 1, 4 and 7.
        For isp = 1 To 5
            '*** Distribute initial population first
            If SppInitNum(isp) > 0 Then
                For ick = 1 To SppInitCohorts(isp) 'number of cohorts of the initial pop
                    '**distribute in first year of each cohort, for year-specific cohorts & number of rams
                    If SppInitYr(isp) + (ick - 1) * SppInitInterval(isp) = iyr Then
                        ' New genets are numbered after the last one issued for the species.
                        istart = igenmax(isp) + 1
                        DistrRandom(isp, SppInitNum(isp), istart)
                    End If
                Next ick
            End If

            '*** Distribute background population on grid.    ***
            'Background population now compatible with initial population (mfmod10p3)
            '*** Read and compare to year-specific algorithm for initial cohorts ***
            If SppBckgndNum(isp) > 0 Then
                ' Background recruitment starts the year after the last cohort, e.g. year 8 in the
                ' example above.
                If iyr > SppInitYr(isp) + SppInitInterval(isp) * (SppInitCohorts(isp) - 1) Then
                    istart = igenmax(isp) + 1
                    ' A background value below 1 is the chance of one ramet per year. Randomize
                    ' without an argument reseeds from the system timer.
                    If SppBckgndNum(isp) < 1 Then
                        Randomize()
                        If SppBckgndNum(isp) > Rnd() Then DistrRandom(isp, 1, istart)
                        '*** to distribute the initial plant ramets of each species on grid 
                    Else
                        Dim ibkg As Short
                        ' Values of 1 or more are rounded to a whole count of ramets.
                        ibkg = SppBckgndNum(isp)
                        DistrRandom(isp, ibkg, istart)
                    End If

                End If
            End If

        Next isp

    End Sub

    '*******************************************************************************
    '*** Distribution of Plant Ramets on Landscape 

    Private Sub DistrRandom(ByVal isp As Short, ByVal inumb As Short, ByVal igen As Short)
        '***passed, inumb=number of ramets, igen=first genet number
        Dim iind As Short
        Dim ixy As Short

        '**make random 
        Dim initsd As Long
        Select Case isp
            Case 1 : initsd = 829385
            Case 2 : initsd = 730932
            Case 3 : initsd = 610098
            Case 4 : initsd = 189409
            Case 5 : initsd = 389457
        End Select
        Randomize(initsd)

        ' The whole batch is skipped if its last genet would pass maxgenets; none are created.
        ' Example: start 96 with 6 ramets ends at 101 > 100.
        If igen + inumb - 1 > maxgenets Then
            MsgBox("Mondrian tried to create more than " & maxgenets & " genets in species " & isp & ". The genets were not created and an error was logged.")
            ErrCount = ErrCount + 1
            ErrLast = 18
            Exit Sub
        End If

        For iind = 1 To inumb
            Dim NRdist As Single
            Dim iCRam As Single

            '***find new spot or guess the max number of individuals left
            Dim openspot As Boolean
            openspot = False
            ixy = 0
            ' Each ramet scans for a free slot from slot 1. If none is found the ramet is skipped
            ' and Findiind logs the error.
            Call Findiind(isp, openspot, ixy)

            If openspot = True Then

                '*** distribute ramets of each species randomly on grid. 
                pil(isp, ixy, 1) = s * GridixMax * Rnd()
                pil(isp, ixy, 2) = s * GridiyMax * Rnd()
                '*** Distribute plant C per ramet mfmod10p8:
                NRdist = NormDist()
                ' The start size is a fraction of maximum C with a standard deviation of 25% of
                ' initRamC, clamped to 0 to 1. Example: 0.5 with a deviate of 1 gives 0.625.
                iCRam = (1 + 0.25 * NRdist) * initRamC(isp)  'mfmod10p9.  Sd=25% of avg.
                If iCRam > 1 Then iCRam = 1
                If iCRam < 0 Then iCRam = 0
                Dim AGCRam As Single
                AGCRam = iCRam * maxPlantAGC(isp) 'initial ag plant C in each ramet varies
                PIP(isp, ixy, 1) = AGCRam
                'BGCRam assumes init ramet is at avg rhizome depth.
                Dim BGCRam As Single
                BGCRam = iCRam * maxPlantBGC(isp)
                PIP(isp, ixy, 3) = BGCRam
                PIP(isp, ixy, 5) = 0
                'For model balance, add initial plant C to the EcosystemC variable in the massbal:
                EcosCinout = EcosCinout + AGCRam + BGCRam
                ' New plant C is added to the balance tally so the year-end check does not see it
                ' as unexplained.
                Dim AGNRam As Single
                ' Example: 0.6 × 0.5 × 10 / 20 = 0.15 AG N with resorbProp 0.4 and C:N 20.
                AGNRam = (1 - resorbProp(isp)) * iCRam * maxPlantAGC(isp) / initAGCNrat(isp) 'initial AG plant N content in each ramet varies   
                PIP(isp, ixy, 2) = AGNRam
                Dim BGNRam As Single
                BGNRam = iCRam * maxPlantBGC(isp) / initBGCNrat(isp)
                PIP(isp, ixy, 4) = BGNRam
                EcosNinout = EcosNinout + AGNRam + BGNRam
                'initial genet number for each ramet. Must be unique 
                pgr(isp, ixy, 1) = igen + iind - 1
                igenmax(isp) = pgr(isp, ixy, 1)
                ' Slot 3 starts at 0, marking a terminal node. Age is then drawn as 0 to maxLongev
                ' - 1, e.g. 0 to 4 for 5.
                pgr(isp, ixy, 3) = 0
                'age of initial ramet set randomly between 0 and max age
                pgr(isp, ixy, 4) = Int(Rnd() * maxLongev(isp))
                'parent individual's index, cid =0 for initial ramet
                pgr(isp, ixy, 5) = 0
                pgr(isp, ixy, 6) = 0
                pgr(isp, ixy, 7) = 0
                pgr(isp, ixy, 8) = 0
                pgr(isp, ixy, 9) = 0
                pgr(isp, ixy, 10) = 0
                '*** Assign ramet orientation angle to each ramet. mfmod10p3.
                ' The heading is in radians in 0 to 6.28; rhizome steps turn from this angle.
                pga(isp, ixy) = 6.28 * Rnd()
            End If

        Next iind

    End Sub

    '*** Standard normal random deviate (polar method).
    Private Function NormDist() As Single

        Dim rsq As Single = 1
        Dim v1 As Single
        Dim v2 As Single
        ' rsq starts at 1 to force at least one draw. Points outside the unit circle are redrawn,
        ' and only one of the two possible deviates is returned.
        Do Until rsq < 1
            v1 = 2 * Rnd() - 1
            v2 = 2 * Rnd() - 1
            rsq = v1 ^ 2 + v2 ^ 2
        Loop
        NormDist = v1 * Math.Sqrt(-2 * Math.Log(rsq) / rsq)

    End Function

    Private Sub DayEndCalcs()

        'Perform these calcs on bulk variables each day.
        CAGltrfallYr = CAGltrfallYr + CAGltrfallDay
        CBGltrfallYr = CBGltrfallYr + CBGLtrfallDay
        NAGltrfallYr = NAGltrfallYr + NAGltrfallDay
        NBGltrfallYr = NBGltrfallYr + NBGLtrfallDay

    End Sub

    '*** Perform year-end calcs on bulk variable results for year. 
    Private Sub YearEndCalcs()

        Dim ix As Short
        Dim iy As Short

        EcosystemC = 0
        EcosystemN = 0

        '*** Calculate total C in system at end of yr.
        Dim PlantC As Single
        Dim PlantN As Single
        Dim ispp As Short
        Dim iindmaxyr As Short
        Dim iind As Short

        PlantC = 0
        PlantN = 0
        For ispp = 1 To 5
            iindmaxyr = iindmax(ispp)
            For iind = 1 To iindmaxyr
                ' Plant C includes the internode cost and standing dead; plant N includes standing
                ' dead.
                PlantC = PlantC + PIP(ispp, iind, 1) + PIP(ispp, iind, 3) + PIP(ispp, iind, 5) + PIP(ispp, iind, 6)
                PlantN = PlantN + PIP(ispp, iind, 2) + PIP(ispp, iind, 4) + PIP(ispp, iind, 7)
            Next iind
        Next ispp
        EcosystemC = EcosystemC + PlantC
        EcosystemN = EcosystemN + PlantN

        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax
                ' Grid C pools are 1, 5, 7 and 9. N pools are 2, 3, 4, 6, 8 and 10, with the water
                ' pool added below.
                EcosystemC = EcosystemC + GCP(ix, iy, 1) + GCP(ix, iy, 5) + GCP(ix, iy, 7) + GCP(ix, iy, 9)
                EcosystemN = EcosystemN + GCP(ix, iy, 2) + GCP(ix, iy, 3) + GCP(ix, iy, 4) + GCP(ix, iy, 6) + GCP(ix, iy, 8) + GCP(ix, iy, 10)
            Next iy
        Next ix
        'add in the exogenous N pools at end of yr
        EcosystemN = EcosystemN + RNP(1) + RNP(2)
        'Calculate mass balance at end of yr.
        Cmassbal = EcosystemC - EcosCinout
        Nmassbal = EcosystemN - EcosNinout

        'Check that pil and pgr values were zeroed out in unoccupied slots.
        For ispp = 1 To 5
            ' Slots above iindmax should be empty; leftovers are logged as error 17.
            For iind = iindmax(ispp) + 1 To maxindivs
                If PIP(ispp, iind, 1) > 0 Or PIP(ispp, iind, 3) > 0 Or pil(ispp, iind, 1) > 0 Or pil(ispp, iind, 2) > 0 Then
                    ErrCount = ErrCount + 1
                    ErrLast = 17
                End If
            Next iind
        Next ispp

        '*** Calculate NEP.
        CNEPYr = CNPPYr - CHetRespYr

    End Sub

    '*** Increment ramet age each year. mfmod10p3: ramets incremental in year born.
    Private Sub AgeIncrement()

        Dim iind As Short
        For ispp = 1 To 5
            For iind = 1 To iindmax(ispp)
                ' Only ramets with BG C age.
                If PIP(ispp, iind, 3) > 0 Then pgr(ispp, iind, 4) = pgr(ispp, iind, 4) + 1
            Next iind
        Next ispp

    End Sub

    '*** Ramet mortality 
    Private Sub AGMortality(ByVal jspp As Short, ByVal jind As Short)
        'Emulates AG portion of Call 1.
        'Moves all live AG C and N of the ramet to its standing dead pools.

        PIP(jspp, jind, 6) = PIP(jspp, jind, 6) + PIP(jspp, jind, 1)
        ' Rhizome and slot stay untouched.
        PIP(jspp, jind, 1) = 0
        PIP(jspp, jind, 7) = PIP(jspp, jind, 7) + PIP(jspp, jind, 2)
        PIP(jspp, jind, 2) = 0

    End Sub

    Private Sub BGMortality(ByVal jspp As Short, ByVal jind As Short)
        'Emulates BG portion of Call 1.
        Dim iloc As Short
        Dim jloc As Short
        'Update nutrient-dependent litter characteristics accordingly.
        Dim CBGLitterRam As Single
        Dim NBGLitterRam As Single

        '*** First place plant and dead plant's nutrients into the GCP array.
        iloc = Int(pil(jspp, jind, 1) / s) + 1
        jloc = Int(pil(jspp, jind, 2) / s) + 1
        ' Internode cost C goes to BG litter with the rhizome; it carries no N of its own.
        CBGLitterRam = PIP(jspp, jind, 3) + PIP(jspp, jind, 5)
        NBGLitterRam = PIP(jspp, jind, 4)
        GCP(iloc, jloc, 7) = GCP(iloc, jloc, 7) + CBGLitterRam
        GCP(iloc, jloc, 8) = GCP(iloc, jloc, 8) + NBGLitterRam

        '*** Zero out plant variables.
        PIP(jspp, jind, 3) = 0
        PIP(jspp, jind, 4) = 0
        PIP(jspp, jind, 5) = 0
        ' Live AG tissue should already be gone; callers move it to standing dead first.
        If PIP(jspp, jind, 1) > 0 Then
            ErrCount = ErrCount + 1
            ErrLast = 14
        End If
        If PIP(jspp, jind, 2) > 0 Then
            If PIP(jspp, jind, 2) < 0.000001 Then
                PIP(jspp, jind, 2) = 0
            Else
                ErrCount = ErrCount + 1
                ErrLast = 14
            End If
        End If

        '*** Zero out mortality tallies. 
        pil(jspp, jind, 1) = 0
        ' Clearing the position frees the slot only once any standing dead C has also fallen.
        ' iindmax is not lowered.
        pil(jspp, jind, 2) = 0
        For ipar = 1 To 10
            pgr(jspp, jind, ipar) = 0
        Next ipar

        '*** Add to bulk tallies
        CBGLtrfallDay += CBGLitterRam / GridArea
        NBGLtrfallDay = NBGLtrfallDay + NBGLitterRam / GridArea

    End Sub

    '******************************************************
    '*** Model Initialization and Data Switching (Nov 2016):

    '*** Set Runs Initialization:  open main output files.
    Private Sub SetRunsInit()

        ' Resetting this allows one full-array message per set of runs.
        firstErr13 = False
        'mfmod10p18: Open file 23 after sens analysis input file read in ReadInputs.
        FileOpen(11, outfile11, OpenMode.Output)  'Open main output file; Printout subroutine.
        ' Large run sets write only file 11. PrintSuppress keeps Printout away from files 13, 15
        ' and 16, which are not opened then.
        If LargeRunSet = True Then
            PrintSuppress = True
        Else
            FileOpen(13, outfile13, OpenMode.Output)  'Open secondary plant output file.
            FileOpen(15, outfile15, OpenMode.Output)  'Open secondary initial output file.
            FileOpen(16, outfile16, OpenMode.Output)  'Open logical flow analysis output file.
        End If

    End Sub

    '*******************************************************************
    '*** Run Initialization: initialize some variables in each new run.

    Private Sub RunInit(ByVal irun As Object, ByVal iinsubset As Object)
        Dim ix As Short
        Dim iy As Short
        'mfmod10p18:  Announce new run in large runset progress bar pop-up.
        If LargeRunSet = False Then
            myProgress.ProgressBar1.Minimum = 0
            myProgress.ProgressBar1.Maximum = Runyears
            myProgress.Show()
        Else
            If irun = 1 And iinsubset = 1 Then 'Start Lg Runset progress bar
                myLRSProgress.ProgressBar1.Minimum = 0
                myLRSProgress.ProgressBar1.Maximum = ninsubset * nStochasticRuns
                myLRSProgress.ProgressBar1.Step = 1
                myLRSProgress.Show()
            End If
            myLRSProgress.ProgressBar1.PerformStep()
            myLRSProgress.lblUpdate2.Text = "Mondrian is currently on run number " & iinsubset & " out of " & ninsubset
            myLRSProgress.Refresh()
        End If
        'mfmod10p18 end.

        'Initialize variables that should be zero at the start of each run.

        pil = New Single(5, maxindivs, 2) {}
        pgr = New Short(5, maxindivs, 10) {}
        pga = New Single(5, maxindivs) {}
        PIP = New Single(5, maxindivs, 7) {}
        Phgt = New Single(5, maxindivs) {}
        Pdsubmerged = New Short(5, maxindivs) {}
        GCP = New Single(25, 25, 10) {}
        iindmax = New Short(5) {}
        igenmax = New Short(5) {}
        AGLvertdim = New Single(2) {}
        BGLvertdim = New Single(2) {}
        MUCKvertdim = New Single(2) {}
        MSOMvertdim = New Single(2) {}

        ' The balance tallies restart per run, so year-end Cmassbal also includes the starting
        ' pools.
        EcosCinout = 0
        EcosNinout = 0
        ErrCount = 0
        ErrLast = 0
        LTfloodtally = 0

        MSOMdepth = -0.3
        'Initial nutrient amount in hydrologic pool, per m2 times grid area
        RNP(1) = ParaValue(331) * GridArea  'This is NH4
        ' Initial water-pool N per unit area scaled to the whole grid.
        RNP(2) = ParaValue(332) * GridArea  'This is NO3

        ' The active zone may not extend below the MSOM bottom.
        If AZdepth < MSOMdepth Then AZdepth = MSOMdepth  'MFM pvr4 bug ck
        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax
                ' Per-unit-area start values become cell amounts. Example: 20 with s = 0.5 gives 5
                ' per cell.
                GCP(ix, iy, 1) = GCPinit(1) * (s ^ 2)  'C & N in litter on surface pool 
                GCP(ix, iy, 2) = GCPinit(2) * (s ^ 2)
                GCP(ix, iy, 3) = GCPinit(3) * (s ^ 2)  'C & N in inorganic dissolved pool (NH4)
                GCP(ix, iy, 4) = GCPinit(4) * (s ^ 2)
                GCP(ix, iy, 5) = GCPinit(5) * (s ^ 2)
                GCP(ix, iy, 6) = GCPinit(6) * (s ^ 2)
                GCP(ix, iy, 7) = GCPinit(7) * (s ^ 2)
                GCP(ix, iy, 8) = GCPinit(8) * (s ^ 2)
                GCP(ix, iy, 9) = GCPinit(9) * (s ^ 2)  'MUCK, labile component (conservative)
                GCP(ix, iy, 10) = GCPinit(10) * (s ^ 2)
            Next iy
        Next ix

        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax
                ' kL holds species 1's rate until the day before the first growing season.
                kL(ix, iy) = kLit(1)  'set to first species if not recalculated in 1st day
            Next iy
        Next ix

    End Sub

    '*******************************************
    '*** Read All Input Files 

    Public Sub ReadInputs()
        ' ***
        'mfmod10p14: REVISED FOR NEW SCENARIO INPUT STRUCTURES 
        ' ***

        Dim iindex(475) As Short
        Dim sParaNames(475) As String
        Dim parainputdesired As Boolean
        Dim paraoutfile As String = ""
        Dim batchoutfile As String = ""
        Dim idummy As Short

        ' Parameter file layout: 2 comment lines, then 475 rows of index, name and value. Values
        ' are stored by row position; the index column is only echoed to file 21.
        FileOpen(20, parafile, OpenMode.Input)
        parainputdesired = True
        If parainputdesired = True Then paraoutfile = outputfolder & "\MondrianParaOut.txt"
        FileOpen(21, paraoutfile, OpenMode.Output)  'Output print file.
        FileOpen(22, seedfile, OpenMode.Input)
        '***  Read all input parameters from Sheet 1 & 3, and assign.
        'mfmod10p14: Change and simplify user comments in input file and read as such.
        Input(20, OutputComments(6))
        Input(20, OutputComments(7))

        For i = 1 To (ParaValue.Count - 1)
            Input(20, iindex(i))
            Input(20, sParaNames(i))
            Input(20, ParaValue(i))
            If parainputdesired = True Then PrintLine(21, i, iindex(i), " ", sParaNames(i), " ", ParaValue(i))
        Next i
        Input(22, OutputComments(3))
        Input(22, OutputComments(4))
        ' Seed file layout: 2 comments, sppcomb, then 5 species blocks of 8 fields each.
        Input(22, sppcomb)
        '*** Read species plant parameters from second spreadsheet, mfm.pvr4-5 April 2014.
        For i = 1 To 5
            Input(22, idummy)  'dummy species number index
            Input(22, SppName(i))
            Dim ikeep As Short
            Input(22, ikeep)  'Plant parameter read-in flag.
            ' A keep flag of 0 still reads the count so later fields stay aligned, but places no
            ' initial ramets.
            If ikeep = 0 Then
                Input(22, idummy)  'read in dummy initial species pop size.
                SppInitNum(i) = 0
            Else
                Input(22, SppInitNum(i))  'init species pop size 
            End If
            Input(22, SppInitYr(i))  'year of introduction
            Input(22, SppInitCohorts(i))  'can be different number of cohorts for each species
            Input(22, SppInitInterval(i)) 'year interval between cohorts
            Input(22, SppBckgndNum(i))  'background species density
        Next i

        '*** Open scenario input file, read in daily water levels, inputs and flushing.
        FileOpen(25, scenariofile, OpenMode.Input)
        ' Scenario file layout: 2 comments, then exactly 100 × 365 rows whatever Runyears is.
        Input(25, OutputComments(12))
        Input(25, OutputComments(13))
        For iyr = 1 To maxyrs
            For iday = 1 To 365
                ' These inputs overwrite the loop counters, so rows must run in order from year 1
                ' day 1 onward.
                Input(25, iyr)  'dummy year index
                Input(25, iday)  'dummy day index
                Input(25, Waterlvl(iyr, iday))
                Input(25, NH4NinputLand(iyr, iday))
                Input(25, NO3NinputLand(iyr, iday))
                Input(25, FlushProp(iyr, iday))
            Next iday
        Next iyr
        FileClose(25)

        Dim RowLabel As Short

        If LargeRunSet = True Then
            '*** New read-in procedure for Large Run Set Batch input file, mfmod10p18.
            ' *** This was read in Initial Consolidated input file, pmfgui2p3.
            FileOpen(23, batchfile, OpenMode.Input)
            Input(23, OutputComments(9))
            Input(23, OutputComments(10))
            If parainputdesired = True Then batchoutfile = outputfolder & "\MondrianBatchOut.txt"
            FileOpen(24, batchoutfile, OpenMode.Output)  'Output print file.
            ' Batch layout: 2 comments, ninsubset (at most 250), 15 parameter indices, a number
            ' plus 15 names, then per subset a number plus 15 values.
            Input(23, ninsubset)
            nLRParaChangVars = 15
            For i = 1 To 15
                Input(23, LRParaChangeIndex(i))
                ' The first zero index ends the list; with no zero, all 15 are used.
                If LRParaChangeIndex(i) = 0 And nLRParaChangVars = 15 Then nLRParaChangVars = i - 1
            Next i
            'Print out LRS Parameters Change Index numbers
            If parainputdesired = True Then
                Print(24, ninsubset)
                Print(24, " ")
                For i = 1 To 15
                    Print(24, LRParaChangeIndex(i))
                    Print(24, " ")
                Next i
                PrintLine(24)
            End If  'end print out the Change Index numbers
            'Read-in LRS Parameters Change Names
            Input(23, RowLabel)
            For i = 1 To 15
                Input(23, LRParaChangeName(i))
            Next i
            'Print out LRS Parameters Change Names
            If parainputdesired = True Then
                Print(24, RowLabel)
                Print(24, " ")
                For i = 1 To 15
                    Print(24, LRParaChangeName(i))
                    Print(24, " ")
                Next i
                PrintLine(24)
            End If  'end print out the Change Names
            'Read-in LRS Parameters Change Values
            For iinsubset = 1 To ninsubset  'loop through LRS Batch values
                Input(23, RowLabel)
                For i = 1 To 15  'loop through change variables for one insubset
                    Input(23, LRParaChangeVals(iinsubset, i))
                Next i
            Next iinsubset
            'Print out LRS Parameters Change Values
            If parainputdesired = True Then
                For iinsubset = 1 To ninsubset  'loop through LRS Batch values
                    Print(24, iinsubset)
                    Print(24, " ")
                    For i = 1 To 15  'loop through change variables for one insubset
                        Print(24, LRParaChangeVals(iinsubset, i))
                        Print(24, " ")
                    Next i
                    PrintLine(24, " ")
                Next iinsubset
            End If  'end print out the Change Values.
            FileClose(23)
            FileClose(24)
        Else  'if Small Run Set for a testing purpose, one insubset
            ' Without a batch file the subset loop runs once with file values.
            ninsubset = 1
        End If
        FileClose(20)
        FileClose(21)
        FileClose(22)
        'mfmod10p18 end of revision.

    End Sub

    '*** Revise ParaValue array for a specific run insubset number in LRS subsets, mfmod10p18.
    Private Sub ParaRevise(ByVal iinsubset As Short)
        Dim ix As Short

        For ialt = 1 To 475
            For ix = 1 To nLRParaChangVars
                ' Every subset changes the same parameters, so no earlier subset's value carries
                ' over. Unlisted parameters keep their file values.
                If LRParaChangeIndex(ix) = ialt Then ParaValue(ialt) = LRParaChangeVals(iinsubset, ix)
            Next ix
        Next ialt

    End Sub

    '*** Assign Parameter Values to user-defined variables
    '*** mfmod10p14: reorganized, eliminated some old parameters and variables
    '*** Also made global many subsequently called variables in their own subs.

    Private Sub ParaAssign()

        ncells = ParaValue(1)
        s = ParaValue(2)
        nStochasticRuns = ParaValue(3)
        maxindivs = ParaValue(4)
        maxgenets = ParaValue(5)

        ' ncells should be a perfect square of at most 625. Example: 400 gives a 20 × 20 grid.
        GridixMax = Math.Sqrt(ncells)
        GridiyMax = GridixMax
        ' Example: 20 cells of side 0.5 give GridArea 100.
        GridArea = (GridixMax * s) ^ 2

        '*** Assign plant parameters: 
        'Species plant C litterfall as a proportion of total annual plant NPP, index=1, array 11= SppParamA.
        PlantLitProp(1) = ParaValue(11) 'default=0.5
        PlantLitProp(2) = ParaValue(12)
        PlantLitProp(3) = ParaValue(13)
        PlantLitProp(4) = ParaValue(14)
        PlantLitProp(5) = ParaValue(15)
        kLit(1) = ParaValue(21)
        kLit(2) = ParaValue(22)
        kLit(3) = ParaValue(23)
        kLit(4) = ParaValue(24)
        kLit(5) = ParaValue(25)
        relGrate(1) = ParaValue(31)
        relGrate(2) = ParaValue(32)
        relGrate(3) = ParaValue(33)
        relGrate(4) = ParaValue(34)
        relGrate(5) = ParaValue(35)
        PlantType(1) = ParaValue(41)
        PlantType(2) = ParaValue(42)
        PlantType(3) = ParaValue(43)
        PlantType(4) = ParaValue(44)
        PlantType(5) = ParaValue(45)
        initRamC(1) = ParaValue(51)
        initRamC(2) = ParaValue(52)
        initRamC(3) = ParaValue(53)
        initRamC(4) = ParaValue(54)
        initRamC(5) = ParaValue(55)
        initBGCNrat(1) = ParaValue(61)
        initBGCNrat(2) = ParaValue(62)
        initBGCNrat(3) = ParaValue(63)
        initBGCNrat(4) = ParaValue(64)
        initBGCNrat(5) = ParaValue(65)
        initAGCNrat(1) = ParaValue(71)
        initAGCNrat(2) = ParaValue(72)
        initAGCNrat(3) = ParaValue(73)
        initAGCNrat(4) = ParaValue(74)
        initAGCNrat(5) = ParaValue(75)
        maxPlantBGC(1) = ParaValue(81)
        maxPlantBGC(2) = ParaValue(82)
        maxPlantBGC(3) = ParaValue(83)
        maxPlantBGC(4) = ParaValue(84)
        maxPlantBGC(5) = ParaValue(85)
        maxPlantAGC(1) = ParaValue(91)
        maxPlantAGC(2) = ParaValue(92)
        maxPlantAGC(3) = ParaValue(93)
        maxPlantAGC(4) = ParaValue(94)
        maxPlantAGC(5) = ParaValue(95)
        resorbProp(1) = ParaValue(101)
        resorbProp(2) = ParaValue(102)
        resorbProp(3) = ParaValue(103)
        resorbProp(4) = ParaValue(104)
        resorbProp(5) = ParaValue(105)
        rhizRetCProp(1) = ParaValue(111)
        rhizRetCProp(2) = ParaValue(112)
        rhizRetCProp(3) = ParaValue(113)
        rhizRetCProp(4) = ParaValue(114)
        rhizRetCProp(5) = ParaValue(115)
        rhizAllocCProp(1) = ParaValue(121)
        rhizAllocCProp(2) = ParaValue(122)
        rhizAllocCProp(3) = ParaValue(123)
        rhizAllocCProp(4) = ParaValue(124)
        rhizAllocCProp(5) = ParaValue(125)
        maxLongev(1) = ParaValue(131)
        maxLongev(2) = ParaValue(132)
        maxLongev(3) = ParaValue(133)
        maxLongev(4) = ParaValue(134)
        maxLongev(5) = ParaValue(135)
        AGEstparmA(1) = ParaValue(141)
        AGEstparmA(2) = ParaValue(142)
        AGEstparmA(3) = ParaValue(143)
        AGEstparmA(4) = ParaValue(144)
        AGEstparmA(5) = ParaValue(145)
        CallocBGprop(1) = ParaValue(151)
        CallocBGprop(2) = ParaValue(152)
        CallocBGprop(3) = ParaValue(153)
        CallocBGprop(4) = ParaValue(154)
        CallocBGprop(5) = ParaValue(155)
        ' Degrees to radians, e.g. 30 gives about 0.523.
        MaxVRangle(1) = (6.28 / 360) * ParaValue(161)
        MaxVRangle(2) = (6.28 / 360) * ParaValue(162)
        MaxVRangle(3) = (6.28 / 360) * ParaValue(163)
        MaxVRangle(4) = (6.28 / 360) * ParaValue(164)
        MaxVRangle(5) = (6.28 / 360) * ParaValue(165)
        cidist(1) = ParaValue(171)
        cidist(2) = ParaValue(172)
        cidist(3) = ParaValue(173)
        cidist(4) = ParaValue(174)
        cidist(5) = ParaValue(175)
        PBGCNNmin(1) = ParaValue(181)
        PBGCNNmin(2) = ParaValue(182)
        PBGCNNmin(3) = ParaValue(183)
        PBGCNNmin(4) = ParaValue(184)
        PBGCNNmin(5) = ParaValue(185)
        SubsidyPar(1) = ParaValue(191)
        SubsidyPar(2) = ParaValue(192)
        SubsidyPar(3) = ParaValue(193)
        SubsidyPar(4) = ParaValue(194)
        SubsidyPar(5) = ParaValue(195)
        AlloBioHgtA(1) = ParaValue(201)
        AlloBioHgtA(2) = ParaValue(202)
        AlloBioHgtA(3) = ParaValue(203)
        AlloBioHgtA(4) = ParaValue(204)
        AlloBioHgtA(5) = ParaValue(205)
        AlloBioHgtB(1) = ParaValue(211)
        AlloBioHgtB(2) = ParaValue(212)
        AlloBioHgtB(3) = ParaValue(213)
        AlloBioHgtB(4) = ParaValue(214)
        AlloBioHgtB(5) = ParaValue(215)
        LgtExtCurveA(1) = ParaValue(221)
        LgtExtCurveA(2) = ParaValue(222)
        LgtExtCurveA(3) = ParaValue(223)
        LgtExtCurveA(4) = ParaValue(224)
        LgtExtCurveA(5) = ParaValue(225)
        LgtExtCurveB(1) = ParaValue(231)
        LgtExtCurveB(2) = ParaValue(232)
        LgtExtCurveB(3) = ParaValue(233)
        LgtExtCurveB(4) = ParaValue(234)
        LgtExtCurveB(5) = ParaValue(235)
        LgtExtCurveC(1) = ParaValue(241)
        LgtExtCurveC(2) = ParaValue(242)
        LgtExtCurveC(3) = ParaValue(243)
        LgtExtCurveC(4) = ParaValue(244)
        LgtExtCurveC(5) = ParaValue(245)
        LgtEHeight(1) = ParaValue(251)
        LgtEHeight(2) = ParaValue(252)
        LgtEHeight(3) = ParaValue(253)
        LgtEHeight(4) = ParaValue(254)
        LgtEHeight(5) = ParaValue(255)
        BioFullShade(1) = ParaValue(261)
        BioFullShade(2) = ParaValue(262)
        BioFullShade(3) = ParaValue(263)
        BioFullShade(4) = ParaValue(264)
        BioFullShade(5) = ParaValue(265)
        FloodMortDays(1) = ParaValue(271)
        FloodMortDays(2) = ParaValue(272)
        FloodMortDays(3) = ParaValue(273)
        FloodMortDays(4) = ParaValue(274)
        FloodMortDays(5) = ParaValue(275)
        TbranchProb(1) = ParaValue(281)
        TbranchProb(2) = ParaValue(282)
        TbranchProb(3) = ParaValue(283)
        TbranchProb(4) = ParaValue(284)
        TbranchProb(5) = ParaValue(285)
        LbranchProb(1) = ParaValue(291)
        LbranchProb(2) = ParaValue(292)
        LbranchProb(3) = ParaValue(293)
        LbranchProb(4) = ParaValue(294)
        LbranchProb(5) = ParaValue(295)
        CIDistCostParm = ParaValue(301)
        BGpersist = ParaValue(302)
        LgtCompPrintDay = ParaValue(304)
        LTflooddepth = ParaValue(305)

        '*** New Grid Initial Conditions. mfmod10p8
        '*** for litter on surface. Was 40 grams/m2 but reduced to eliminate unconstrained litter in an earlier model version.
        GCPinit(1) = ParaValue(321)  'C & N in litter pool
        GCPinit(2) = ParaValue(322)
        GCPinit(3) = ParaValue(323)  'C & N in inorganic dissolved pool (NH4)  
        GCPinit(4) = ParaValue(324)
        GCPinit(5) = ParaValue(325)
        GCPinit(6) = ParaValue(326)
        GCPinit(7) = ParaValue(327)
        GCPinit(8) = ParaValue(328)
        GCPinit(9) = ParaValue(329) 'MUCK total conservative C & N values: GCP9+10
        GCPinit(10) = ParaValue(330)

        '*** Define miscellaneous parameters (X) with floats:
        FlushPropMult = ParaValue(351)
        DetExpProp = ParaValue(352)
        kMSOM = ParaValue(353)
        GCPhumProp = ParaValue(354)
        LitCritCNRat = ParaValue(355)
        HumifCNrat = ParaValue(356)
        TeffLitOMparm = ParaValue(358)  'MFM pvr4-5
        kMUCK = ParaValue(359)
        kBioturb = ParaValue(360)
        bdAGL = ParaValue(361)
        bdBGL = ParaValue(362)
        bdMUCK = ParaValue(363)  'MFM pvr4-5
        bdMSOM = ParaValue(364)  'MFM pvr4-5
        cconcMUCK = ParaValue(365)
        cconcMSOM = ParaValue(366) 'MFM pvr4-5
        cconcTissue = ParaValue(367)  'MFM pvr4-5
        BGLspread = ParaValue(368)
        LitAnmod = ParaValue(369)
        MuckAnmod = ParaValue(370)
        MSOMAnmod = ParaValue(371) 'MFM pvr4-5
        NitrifParm = ParaValue(372)
        ' Both rates are daily fractions of a pool, so they are clamped to 0 to 1.
        If NitrifParm < 0 Then NitrifParm = 0 'MFM pvr4-5 bug check
        If NitrifParm > 1 Then NitrifParm = 1
        AZdepth = ParaValue(373)
        DntrParm = ParaValue(374)
        If DntrParm < 0 Then DntrParm = 0 'MFM pvr4-5 bug check
        If DntrParm > 1 Then DntrParm = 1
        HetRespBench = ParaValue(375)

        '***Assign Input Parameter 3 values
        Baseyear = ParaValue(381)
        ' Runyears must not exceed maxyrs, the size of the scenario arrays.
        Runyears = ParaValue(382)
        'mfmod10p8: Replaced variables based on year 1.
        TambAnnAvgStart = ParaValue(383)
        TambAnnAvgEnd = ParaValue(384)
        TambMaxDev = ParaValue(385)
        NH4NinputPpt = ParaValue(387)
        NO3NinputPpt = ParaValue(388)
        GSstart = ParaValue(389)
        GSend = ParaValue(390)
        NH4NinflowMult = ParaValue(391)
        NO3NinflowMult = ParaValue(392)   'yp2.
        BioCutStartYr = ParaValue(401)
        BioCutEndYr = ParaValue(402)
        BioCutDay(1) = ParaValue(403)
        BioCutDay(2) = ParaValue(404)
        BioCutDay(3) = ParaValue(405)
        BioCutDay(4) = ParaValue(406)
        BioCutDay(5) = ParaValue(407)
        BioCutHeight = ParaValue(408)
        BioCutRemoval = ParaValue(409)  'yp4. MFM pvr4-5
        HbcideStartYr = ParaValue(411)
        HbcideEndYr = ParaValue(412)
        HbcideDay(1) = ParaValue(413)
        HbcideDay(2) = ParaValue(414)
        HbcideDay(3) = ParaValue(415)
        HbcideDay(4) = ParaValue(416)
        HbcideDay(5) = ParaValue(417)
        HbcidePen = ParaValue(418)
        BurnTrStartYr = ParaValue(421)
        BurnTrEndYr = ParaValue(422)
        BurnTrDay(1) = ParaValue(423)
        BurnTrDay(2) = ParaValue(424)
        BurnTrDay(3) = ParaValue(425)
        BurnTrDay(4) = ParaValue(426)
        BurnTrDay(5) = ParaValue(427)
        BurnTrLitSev = ParaValue(428)
        If BurnTrLitSev > 0.99 Then BurnTrLitSev = 0.99   'yp7. to avoid div by zero.
        BurnTrNVol = ParaValue(429)
        BurnTrLiveEff = ParaValue(430)

        '*** Scenario flags:
        'Assume nothing is toggled on, just to be safe:
        LitSuppressVR = False
        ' A flag is on only when its value rounds to 1.
        If CShort(ParaValue(451)) = 1 Then LitSuppressVR = True
        LitSpatDistr = ParaValue(452)
        TeffOM = False
        If CShort(ParaValue(454)) = 1 Then TeffOM = True
        TeffLitOM = False
        If CShort(ParaValue(455)) = 1 Then TeffLitOM = True
        LgtComp = False
        If CShort(ParaValue(458)) = 1 Then LgtComp = True
        FloodMortality = False
        If CShort(ParaValue(459)) = 1 Then FloodMortality = True
        ClonalBranching = False
        If CShort(ParaValue(460)) = 1 Then ClonalBranching = True
        PTNSN = False
        If CShort(ParaValue(461)) = 1 Then PTNSN = True

    End Sub

    '****************************************
    '*** Year Initialization: 

    Private Sub YearInit(ByVal iyr As Short)

        Dim ispp As Short
        Dim iind As Short
        Dim ix As Short
        Dim iy As Short

        If LargeRunSet = True Then
            myLRSProgress.Refresh()
        Else
            myProgress.ProgressBar1.Value = iyr
            myProgress.lblYear.Text = "Year = " & iyr
            myProgress.Refresh()
        End If

        'set specific variables equal to zero for next year
        NtransYr = 0
        ' Yearly tallies restart so each printed row covers one year.
        NH4NhydexpYr = 0
        NO3NhydexpYr = 0
        NH4NUptakeYr = 0
        NO3NUptakeYr = 0
        NH4NinfluxYr = 0
        NO3NinfluxYr = 0
        NinfluxLandYr = 0
        NdetexpYr = 0
        NAGltrfallYr = 0
        NBGltrfallYr = 0
        LitNminYr = 0
        MSOMNminYr = 0
        MUCKNminYr = 0
        NitrifYr = 0
        NDntrYr = 0
        CdetExpYr = 0
        CNPPYr = 0
        CNEPYr = 0
        CHetRespYr = 0
        CAGgrowthYr = 0
        CBGallocYr = 0
        CAGltrfallYr = 0
        CBGltrfallYr = 0
        CtoMSOMYr = 0
        CtoMUCKYr = 0
        '*** Initialize species level variables
        For ispp = 1 To 5
            CNPPYrSpp(ispp) = 0
            CANPPYrSpp(ispp) = 0
        Next ispp
        For ispp = 1 To 5
            For ix = 1 To 25
                LFASpp(ispp, ix) = 0
            Next ix
        Next ispp 'mfmod10p15.

        ' The printed error count and last error cover the current year only.
        ErrCount = 0  'zero out error count at beginning of each year, mfmod10p9.
        ErrLast = 0

        For ispp = 1 To 5
            PropBGCNneedAnnTot(ispp) = 0
            PropBGCNneedAnnNum(ispp) = 0
            RGRLgtModSum(ispp) = 0
            RGRLgtModNum(ispp) = 0
        Next ispp

        '*** set specific variables equal to zero for next year
        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax
                gckcalcs(ix, iy, 1) = 0 ' Sum litter C falling onto grid cell each yr
                gckcalcs(ix, iy, 2) = 0 ' Sum litter N falling onto grid cell each yr
            Next iy
        Next ix

        '*** Reset submerged-day counters each year
        For ispp = 1 To 5  'mfmod10p13
            ' Submergence counts restart each year.
            For iind = 1 To iindmax(ispp)
                Pdsubmerged(ispp, iind) = 0
            Next iind
        Next ispp

    End Sub

    '*** Daily Initialization: 

    Private Sub DayInit(ByVal iyr As Integer, ByVal iday As Integer)
        'Done every day for the year. 
        '*** First define global values of variables every day 
        'Refer to Input Parameter 3 for definitions. 

        For i = 1 To 5
            ' Daily tallies restart before any process runs today.
            CNPPDaySpp(i) = 0  'mfmod10p15.
        Next i

        '*** set specific variables equal to zero for next day
        CAGltrfallDay = 0
        CBGLtrfallDay = 0
        NAGltrfallDay = 0
        NBGLtrfallDay = 0

        MSOMNminGCPDay = 0
        MUCKNminGCPDay = 0
        LitNminGCPDay = 0
        CtoMSOMDay = 0
        CtoMUCKDay = 0
        CHetRespDay = 0
        NitrifDay = 0
        NDntrDay = 0

        Dim Tambiyr As Single
        ' Mean temperature moves linearly from start to end over the run, and year 1 already takes
        ' one step. Example: 10 to 12 over 10 years gives 10.2 in year 1 and 12 in year 10.
        Tambiyr = TambAnnAvgStart + (TambAnnAvgEnd - TambAnnAvgStart) * iyr / Runyears
        ' Air temperature peaks on day 202. 0.01721 × 365 is about 6.28, so there is one cycle per
        ' year. Example: mean 12 and deviation 10 give 22 on day 202.
        TdayAir = Tambiyr + TambMaxDev * Math.Cos((iday - 202) * 0.01721)  'mfmod10p8
        If TdayAir > 0 Then
            ' Example: air 20 gives water 3.4 + 15.7 = 19.1. Water never goes below 3.4.
            TdayWater = 3.4 + 0.785 * TdayAir 'mfmod10p2
        Else
            TdayWater = 3.4
        End If

        'sets the day's water level and the trailing average
        WaterlvlDay = Waterlvl(iyr, iday)
        ' WaterLvlCalc must run daily in order, because its trailing buffer assumes consecutive
        ' days.
        WaterLvlCalc(iyr, iday)

        'sets GSeas
        If iday >= GSstart And iday <= GSend Then
            GSeas = True
        Else
            GSeas = False
        End If

        'sets vegetation scenario flags:
        BioCut = False
        ' A treatment applies on any of its 5 listed days within its year window.
        If iyr >= BioCutStartYr And iyr <= BioCutEndYr Then
            For ix = 1 To 5
                If BioCutDay(ix) = iday Then BioCut = True
            Next ix
        End If
        ' A start year of 0 turns the treatment off whatever days are listed.
        If BioCutStartYr = 0 Then BioCut = False  'zero condition
        Hbcide = False
        If iyr >= HbcideStartYr And iyr <= HbcideEndYr Then
            For ix = 1 To 5
                If HbcideDay(ix) = iday Then Hbcide = True
            Next ix
        End If
        If HbcideStartYr = 0 Then Hbcide = False  'zero condition
        BurnTr = False
        If iyr >= BurnTrStartYr And iyr <= BurnTrEndYr Then
            For ix = 1 To 5
                If BurnTrDay(ix) = iday Then BurnTr = True
            Next ix
        End If
        If BurnTrStartYr = 0 Then BurnTr = False  'zero condition

    End Sub

    '************************************************************
    '*** Nutrient Inputs:  Hydrologic, Landscape, Fixation 

    Private Sub NutrientInputs(ByVal iyr As Integer, ByVal iday As Integer)

        Dim Ninputnow As Single
        Dim Ninputyrfromland As Single
        Dim Ninputpptnow As Single
        Dim Ninputpptyr As Single
        Dim NinputtoECOS As Single
        Dim NinputtoECOSyr As Single

        '*** first account for N coming in from adjacent agricultural land (daily)
        Ninputnow = NH4NinputLand(iyr, iday) * NH4NinflowMult * GridArea
        ' Land inputs are daily per-unit-area values scaled to the whole grid. NH4 goes to RNP(1)
        ' and NO3 to RNP(2).
        Ninputyrfromland = NO3NinputLand(iyr, iday) * NO3NinflowMult * GridArea
        '*** also add in Nitrogen inflow from Precip.
        Ninputpptnow = NH4NinputPpt * GridArea / 365
        ' Precipitation N is an annual per-unit-area value spread evenly over 365 days. Example: 1
        ' × 100 / 365 is about 0.274 per day.
        Ninputpptyr = NO3NinputPpt * GridArea / 365

        RNP(1) = RNP(1) + Ninputnow + Ninputpptnow  'NH4
        RNP(2) = RNP(2) + Ninputyrfromland + Ninputpptyr  'NO3

        NinputtoECOS = Ninputnow + Ninputpptnow
        NinputtoECOSyr = Ninputyrfromland + Ninputpptyr

        NH4NinfluxYr = NH4NinfluxYr + NinputtoECOS / GridArea
        NO3NinfluxYr = NO3NinfluxYr + NinputtoECOSyr / GridArea
        ' NinfluxLandYr counts only the land inputs. Printout's NRetLand uses it; NRetAll uses all
        ' influx.
        NinfluxLandYr = NinfluxLandYr + (Ninputnow + Ninputyrfromland) / GridArea  'to get total from landscape influx

        'add N bulk input to ecosystem N total
        EcosNinout = EcosNinout + NinputtoECOS + NinputtoECOSyr

    End Sub

    '*** Transport of N between In-Soil Water and Surface Diss. Inorg.  
    Private Sub NutrientTrans()

        Dim ix As Short  'ram grid discretization term
        Dim iy As Short
        Dim RNPinit(2) As Double  'Available nutrient N inside grid cell: 1=NH4; 2= NO3
        Dim N1 As Double
        Dim N2 As Double
        Dim Ndif1 As Double  'prop dif between the two nutrient pools
        Dim Ndif2 As Double
        Dim Nadd1 As Double
        Dim Nadd2 As Double
        Dim Ntotaladded As Double

        ' The grid-wide water pool concentration is frozen at the start of the day, so every cell
        ' is compared with the same value regardless of loop order.
        RNPinit(1) = RNP(1) / GridArea  'initialize amounts of NH4 and NO3.
        RNPinit(2) = RNP(2) / GridArea

        ' Ntotaladded collects every cell-to-pool move. After the loop, RNP must differ from its
        ' starting total by exactly that amount within 0.0005, otherwise error 2 is logged; the
        ' zero clamps below are what can break it.
        Ntotaladded = 0
        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax

                N1 = GCP(ix, iy, 3) / s ^ 2
                N2 = GCP(ix, iy, 4) / s ^ 2
                Ndif1 = N1 - RNPinit(1)  'NH4
                Ndif2 = N2 - RNPinit(2)  'NO3

                ' Each cell moves half of its concentration difference with the pool, scaled by
                ' cell area. Example: cell NH4 4 and pool 2 per unit area with s² = 0.25 moves
                ' 0.25 out of the cell. A negative value moves N into the cell.
                Nadd1 = Ndif1 * s ^ 2 / 2
                GCP(ix, iy, 3) = GCP(ix, iy, 3) - Nadd1
                RNP(1) = RNP(1) + Nadd1
                Nadd2 = Ndif2 * s ^ 2 / 2
                GCP(ix, iy, 4) = GCP(ix, iy, 4) - Nadd2
                RNP(2) = RNP(2) + Nadd2
                Ntotaladded = Ntotaladded + Nadd1 + Nadd2

                '** more error checks than elsewhere because earlier versions drove some vars < 0
                'mfmod10p9
                If RNP(1) < 0 Then
                    ' Pools slightly below zero from rounding are zeroed silently. Below -0.00002
                    ' they are also counted as errors.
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
        'Add mass balance check:
        If Math.Abs(RNP(1) + RNP(2) - (RNPinit(1) + RNPinit(2)) * GridArea - Ntotaladded) > 0.0005 Then
            ErrCount = ErrCount + 1
            ErrLast = 2
        End If

        'mfmod10p7.
        NtransYr = NtransYr + Ntotaladded / GridArea

    End Sub

    '*** Nutrient Export. 
    'mfmod10p18: Bring this in to alter sens analysis switches to normal by solving for readin final day.
    Private Sub NutrientExport(ByVal iyr As Object, ByVal iday As Object)

        'Export all nutrients at chosen flush rate -
        Dim Nflushed1 As Single
        Dim Nflushed2 As Single

        ' FlushProp × FlushPropMult is the share of each pool leaving today and should stay within
        ' 0 to 1. Example: 0.02 × 1.5 flushes 3%.
        Nflushed1 = RNP(1) * FlushProp(iyr, iday) * FlushPropMult 'NH4
        RNP(1) = RNP(1) - Nflushed1
        Nflushed2 = RNP(2) * FlushProp(iyr, iday) * FlushPropMult 'NO3
        RNP(2) = RNP(2) - Nflushed2

        'add flushed N to total export for the year
        NH4NhydexpYr = NH4NhydexpYr + Nflushed1 / GridArea
        NO3NhydexpYr = NO3NhydexpYr + Nflushed2 / GridArea

        'mfm.pvr5: add nutrients leaving ecosystem to annual balance
        EcosNinout = EcosNinout - Nflushed1 - Nflushed2

    End Sub

    '*******************************************************************************
    '*** Plant physiology and growth calculation subroutines:
    '*******************************************************************************

    '*** Belowground Nutrient Uptake 
    Private Sub BGNUptake()

        Dim ix As Short
        Dim iy As Short
        Dim ispp As Short
        Dim iind As Short
        Dim NH4uptakeTot As Single
        Dim NO3uptakeTot As Single
        Dim BGNadd1 As Single
        Dim BGNadd2 As Single
        ' Pass 1 below fills this per-ramet demand and pass 2 reads it for the same cell. It is
        ' reallocated each call with the current maxindivs.
        Dim BGNgrateimmob(5, maxindivs) As Single 'new ragged array for belowground N demand
        Dim BGNImobile As Single
        Dim FracNH4 As Single
        Dim AdjIFac As Single

        NH4uptakeTot = 0  '  Uptake sums for NH4
        NO3uptakeTot = 0  '  Uptake sums for NO3
        Dim BGNgrate As Single
        Dim ramCimmob As Single
        Dim BGCnow As Single
        Dim BGNnow As Single
        ' Every ramet is tested against every cell, so work grows as cells × ramets.
        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax

                '  Initialize sum of N demand in the grid cell
                BGNImobile = 0
                '  1st do nutrient demand for immature and established mature plants 
                For ispp = 1 To 5
                    For iind = 1 To iindmax(ispp)

                        ' Pass 1 sums the N demand of all live ramets whose position falls in this
                        ' cell.
                        BGCnow = PIP(ispp, iind, 3)
                        BGNnow = PIP(ispp, iind, 4)
                        If BGCnow > 0 Then
                            If Int(pil(ispp, iind, 1) / s) + 1 = ix And Int(pil(ispp, iind, 2) / s) + 1 = iy Then
                                ' Demand is BG C × relGrate converted to N at the initial BG C:N.
                                ' Example: BG C 2, relGrate 0.05, ratio 40 gives 0.0025.
                                BGNgrate = BGCnow * relGrate(ispp) / initBGCNrat(ispp)
                                ' Demand is trimmed so BG N would not pass maxPlantBGC /
                                ' initBGCNrat. Example: a 4 / 40 = 0.1 cap with 0.099 already held
                                ' leaves 0.001.
                                If BGNgrate + BGNnow > maxPlantBGC(ispp) / initBGCNrat(ispp) Then
                                    BGNgrate = maxPlantBGC(ispp) / initBGCNrat(ispp) - BGNnow
                                End If
                                BGNImobile = BGNImobile + BGNgrate
                                BGNgrateimmob(ispp, iind) = BGNgrate  'start ragged uptake array here.

                            End If 'if ramet is in this grid cell
                        End If 'if PIP(ispp, iind, 3) > 0
                    Next iind
                Next ispp
                '  Then calculate frac of NH4 or NO3 free N avail to plants. 
                ramCimmob = GCP(ix, iy, 3) + GCP(ix, iy, 4)  'total free inorganic N in grid cell
                ' Uptake is split between NH4 and NO3 by their shares of the cell's free inorganic
                ' N.
                FracNH4 = GCP(ix, iy, 3) / (GCP(ix, iy, 3) + GCP(ix, iy, 4))  'proportion of free inorg N that is NH4
                ' Total uptake may take at most 90% of the cell's free N. Example: demand 5 and
                ' free N 4 give a factor of 0.72, so 3.6 is taken.
                If BGNImobile > 0.9 * ramCimmob Then
                    AdjIFac = 0.9 * ramCimmob / BGNImobile 'Adjust uptake to leave at least 10% in the cell
                Else
                    AdjIFac = 1
                End If
                '  Next do BG N uptake of NH4 and NO3 from GCP, proportional to concn 
                For ispp = 1 To 5
                    For iind = 1 To iindmax(ispp)

                        BGCnow = PIP(ispp, iind, 3)
                        BGNnow = PIP(ispp, iind, 4)
                        If BGCnow > 0 Then
                            If Int(pil(ispp, iind, 1) / s) + 1 = ix And Int(pil(ispp, iind, 2) / s) + 1 = iy Then
                                'But keep the uptake functions separate for now, in case we modify this:
                                BGNadd1 = AdjIFac * FracNH4 * BGNgrateimmob(ispp, iind)  '(add avail inorganic N to plant, NH4)
                                If GCP(ix, iy, 3) < 0 Then
                                    If GCP(ix, iy, 3) < -0.00001 Then
                                        ErrCount = ErrCount + 1
                                        ErrLast = 3
                                    End If
                                    GCP(ix, iy, 3) = 0
                                End If
                                ' A single ramet never takes more than 90% of what is left in the
                                ' pool at its turn, so ramets visited later can get less.
                                If BGNadd1 > GCP(ix, iy, 3) Then BGNadd1 = 0.9 * GCP(ix, iy, 3)  'mfmod10p8 bug check
                                PIP(ispp, iind, 4) = PIP(ispp, iind, 4) + BGNadd1
                                GCP(ix, iy, 3) = GCP(ix, iy, 3) - BGNadd1
                                If GCP(ix, iy, 3) < 0 Then  'mfmod10p9 error check
                                    ErrCount = ErrCount + 1
                                    ErrLast = 3  'mfmod10p8
                                End If
                                BGNadd2 = AdjIFac * (1 - FracNH4) * BGNgrateimmob(ispp, iind)  '(add inorganic N to plant, NO3)
                                If GCP(ix, iy, 4) < 0 Then
                                    If GCP(ix, iy, 4) < -0.00001 Then
                                        ErrCount = ErrCount + 1
                                        ErrLast = 3
                                    End If
                                    GCP(ix, iy, 4) = 0
                                End If
                                If BGNadd2 > GCP(ix, iy, 4) Then BGNadd2 = 0.9 * GCP(ix, iy, 4)  'mfmod10p8 bug check
                                PIP(ispp, iind, 4) = PIP(ispp, iind, 4) + BGNadd2
                                GCP(ix, iy, 4) = GCP(ix, iy, 4) - BGNadd2
                                If GCP(ix, iy, 4) < 0 Then  'mfmod10p8 error check
                                    ErrCount = ErrCount + 1
                                    ErrLast = 3
                                End If
                                'Increment counter of LFA to tally of limited N uptake. mfmod10p15.
                                If AdjIFac < 1 Then LFASpp(ispp, 1) += 1

                                'tally the BG uptake to daily sums
                                NH4uptakeTot += BGNadd1 / GridArea
                                NO3uptakeTot += BGNadd2 / GridArea
                            End If 'ramet in grid cell
                        End If 'if PIP(ispp, iind, 3) > 0
                    Next iind
                Next ispp
            Next iy
        Next ix

        'add the day's uptake to the yearly totals
        NH4NUptakeYr += NH4uptakeTot
        NO3NUptakeYr += NO3uptakeTot
    End Sub

    '*** Aboveground Stem Establishment from Parent Transfer
    Private Sub AGStemEstablish(ByVal iday As Short)
        'New version includes C & N subsidy from parent ramet. For daily frequency, MFM pvr3.
        'Removed annual frequency and mobile N uptake. mfmod10p6.
        Dim ispp As Short
        Dim iind As Short
        Dim iloc As Short
        Dim jloc As Short
        Dim iparent(5) As Short
        Dim PropBGCNneed As Single
        Dim AGEstCTest As Boolean
        Dim AGEstNTest As Boolean

        ' Candidates have BG C but no live AG C and no standing dead. Standing dead must fall
        ' first, so a ramet killed above ground cannot regrow until its dead stem has dropped.
        For ispp = 1 To 5
            For iind = 1 To iindmax(ispp)

                '*** if current ramet has BG tissue, no AG stem, and no standing dead tissue -
                'mfmod10p13.  Do not allow for any new AG stems from dead AG parent ramets.
                If PIP(ispp, iind, 3) > 0 And PIP(ispp, iind, 1) = 0 And PIP(ispp, iind, 6) = 0 Then

                    '*** Find current ramet x-y grid location.
                    iloc = Int(pil(ispp, iind, 1) / s) + 1
                    jloc = Int(pil(ispp, iind, 2) / s) + 1
                    iparent(1) = pgr(ispp, iind, 6)
                    iparent(2) = pgr(ispp, iind, 7)
                    iparent(3) = pgr(ispp, iind, 8)
                    iparent(4) = pgr(ispp, iind, 9)
                    iparent(5) = pgr(ispp, iind, 10)

                    '*** Establish minimum BGCNratio needed for new AG stem establishment.
                    'Reduced GCP1 constraint of C need for new AG stem if LFA is off (mfmod10p13). 
                    If LitSuppressVR = True Then
                        ' With LitSuppressVR, the C share needed for a stem rises with surface
                        ' litter per unit area, bounded by PBGCNNmin below and 0.9 above. Example:
                        ' 100 litter C per unit area × AGEstparmA 0.005 gives 0.5.
                        PropBGCNneed = GCP(iloc, jloc, 1) * AGEstparmA(ispp) / (s ^ 2)
                        If PropBGCNneed < PBGCNNmin(ispp) Then
                            PropBGCNneed = PBGCNNmin(ispp)
                        Else : If PropBGCNneed > 0.9 Then PropBGCNneed = 0.9  'mfmod10p16
                        End If
                    Else
                        PropBGCNneed = PBGCNNmin(ispp)
                    End If

                    'MFMod10p16: record and count the PBGCNneed variables.
                    PropBGCNneedAnnTot(ispp) += PropBGCNneed
                    PropBGCNneedAnnNum(ispp) += 1

                    'First, attempt to establish AG stem on own resources, without parent transfer.
                    AGStemEstabTest(ispp, iind, PropBGCNneed, AGEstCTest, AGEstNTest)

                    'If entire amount structural and nonstructural N is sufficient, then create new AG stem.
                    If AGEstCTest = True And AGEstNTest = True Then
                        ' The ramet first tries on its own BG reserves. Ancestors are only drawn
                        ' on if that fails.
                        AGStemCreate(ispp, iind, PropBGCNneed)

                    Else

                        '***  Check for total BG system C and N subsidy from parent ramet. 
                        'If at least level 1 allows C & N subsidy from parent, and parent still alive, Obtain C & N.
                        'Set levels of parent subsidy ability, and attempt to establish AG stem.
                        If SubsidyPar(ispp) >= 1 Then
                            ' Ancestors are tried in order: parent, then parent's parent, up to
                            ' SubsidyPar levels. Each must still have BG C and either a live stem
                            ' or PTNSN set.
                            If pgr(ispp, iind, 6) > 0 Then
                                If PIP(ispp, iparent(1), 3) > 0 Then
                                    If PIP(ispp, iparent(1), 1) > 0 Or PTNSN = True Then

                                        ' ParentSubsidy moves C and N even when the following test
                                        ' still fails. The transfer is not returned, and the next
                                        ' ancestor adds to what the child already holds.
                                        ParentSubsidy(ispp, iind, iparent(1))

                                        AGStemEstabTest(ispp, iind, PropBGCNneed, AGEstCTest, AGEstNTest)

                                        If AGEstCTest = True And AGEstNTest = True Then
                                            AGStemCreate(ispp, iind, PropBGCNneed)

                                        Else
                                            If SubsidyPar(ispp) >= 2 Then
                                                If pgr(ispp, iind, 7) > 0 Then
                                                    If PIP(ispp, iparent(2), 3) > 0 Then
                                                        If PIP(ispp, iparent(2), 1) > 0 Or PTNSN = True Then

                                                            ParentSubsidy(ispp, iind, iparent(2))

                                                            AGStemEstabTest(ispp, iind, PropBGCNneed, AGEstCTest, AGEstNTest)

                                                            If AGEstCTest = True And AGEstNTest = True Then
                                                                AGStemCreate(ispp, iind, PropBGCNneed)

                                                            Else

                                                                If SubsidyPar(ispp) >= 3 Then
                                                                    If pgr(ispp, iind, 8) > 0 Then
                                                                        If PIP(ispp, iparent(3), 3) > 0 Then
                                                                            If PIP(ispp, iparent(3), 1) > 0 Or PTNSN = True Then

                                                                                ParentSubsidy(ispp, iind, iparent(3))

                                                                                AGStemEstabTest(ispp, iind, PropBGCNneed, AGEstCTest, AGEstNTest)

                                                                                If AGEstCTest = True And AGEstNTest = True Then
                                                                                    AGStemCreate(ispp, iind, PropBGCNneed)

                                                                                Else
                                                                                    If SubsidyPar(ispp) >= 4 Then
                                                                                        If pgr(ispp, iind, 9) > 0 Then
                                                                                            If PIP(ispp, iparent(4), 3) > 0 Then
                                                                                                If PIP(ispp, iparent(4), 1) > 0 Or PTNSN = True Then

                                                                                                    ParentSubsidy(ispp, iind, iparent(4))

                                                                                                    AGStemEstabTest(ispp, iind, PropBGCNneed, AGEstCTest, AGEstNTest)

                                                                                                    If AGEstCTest = True And AGEstNTest = True Then
                                                                                                        AGStemCreate(ispp, iind, PropBGCNneed)

                                                                                                    Else
                                                                                                        If SubsidyPar(ispp) >= 5 Then
                                                                                                            If pgr(ispp, iind, 10) > 0 Then
                                                                                                                If PIP(ispp, iparent(5), 3) > 0 Then
                                                                                                                    If PIP(ispp, iparent(5), 1) > 0 Or PTNSN = True Then

                                                                                                                        ParentSubsidy(ispp, iind, iparent(5))

                                                                                                                        AGStemEstabTest(ispp, iind, PropBGCNneed, AGEstCTest, AGEstNTest)

                                                                                                                        If AGEstCTest = True And AGEstNTest = True Then
                                                                                                                            AGStemCreate(ispp, iind, PropBGCNneed)

                                                                                                                        End If 'end of 5 resrc 5
                                                                                                                    End If 'end 5 parent's parent plant alive
                                                                                                                End If 'end C 5 parent's parent plant availability test
                                                                                                            End If 'end 5 parent's parent had shoots
                                                                                                        End If 'end more than 4 resrc layers
                                                                                                    End If 'end 5 parent's parent AG stem tests
                                                                                                End If 'end 5 parent's parent plant alive
                                                                                            End If 'end C 4 parent's parent plant availability test
                                                                                        End If 'end 4 parent's parent had shoots
                                                                                    End If 'end more than 3 resrc layers
                                                                                End If 'end 4 parent's parent test
                                                                            End If 'end 4 parent's parent plant alive
                                                                        End If 'end C 3 parent's parent plant availability test
                                                                    End If 'end 3 parent's parent had shoots
                                                                End If 'end more than 2 resrc layers
                                                            End If 'end 3 parent's parent test
                                                        End If 'end 3 parent's parent plant alive
                                                    End If 'end C 2 parent's parent plant availability test
                                                End If 'end 2 parent's parent had shoots
                                            End If 'end more than 1 resrc layers
                                        End If 'end 2 parent's parent test
                                    End If 'end parent ramet alive
                                End If 'end parent C availability test
                            End If 'end parent had shoots
                        End If 'end more than 0 resrc layers
                    End If 'end parent test

                    'Count days without AG stem at the end of the growing season:
                    If PIP(ispp, iind, 1) = 0 And iday > GSend - 5 Then
                        ' Only the last five days of the season qualify, and this sub only runs on
                        ' multiples of 5. So the counter gains 1 per year, on whichever of those
                        ' days is a multiple of 5.
                        pgr(ispp, iind, 5) = pgr(ispp, iind, 5) + 1
                        ' BG death happens when the counter equals BGpersist exactly. pgr slot 5
                        ' is reset only in BGRhizEstab, when this ramet makes a daughter.
                        If pgr(ispp, iind, 5) = BGpersist Then
                            BGMortality(ispp, iind)
                        End If
                    End If
                End If

            Next iind
        Next ispp

    End Sub 'end AGStemEstablish and Parent Subsidy

    '*******************************************************************************

    '*** Aboveground Stem Establishment Subroutines 

    'mfmod10p16: Subroutine to test for AG stem establishment.
    Private Sub AGStemEstabTest(ByVal ispp As Short, ByVal iind As Short, ByVal PropBGCNneed As Single, ByRef AGEstCTest As Boolean, ByRef AGEstNTest As Boolean)
        'Record which test fails. If both fail, don't record.
        AGEstCTest = False
        AGEstNTest = False
        ' The C test needs the stem C (PropBGCNneed × maxPlantAGC) plus 10% of maxPlantBGC left in
        ' the rhizome. Example: 0.5 × 10 + 0.1 × 20 = 7.
        If PIP(ispp, iind, 3) >= (PropBGCNneed * maxPlantAGC(ispp) + 0.1 * maxPlantBGC(ispp)) Then AGEstCTest = True
        ' The N test mirrors the C test at the AG and BG initial C:N ratios. Example: 5 / 25 + 2 /
        ' 40 = 0.25.
        If PIP(ispp, iind, 4) >= (PropBGCNneed * maxPlantAGC(ispp) / initAGCNrat(ispp) + 0.1 * maxPlantBGC(ispp) / initBGCNrat(ispp)) Then AGEstNTest = True
        'add counters for Logical Flow Analysis. mfmod10p15.
        If AGEstCTest = True And AGEstNTest = False Then
            ' Counters 2 and 3 record which single test failed. A ramet failing both is not
            ' counted.
            LFASpp(ispp, 2) += 1
        Else : If AGEstCTest = False And AGEstNTest = True Then
                LFASpp(ispp, 3) += 1
            End If
        End If

    End Sub

    'mfmod10p16: Subroutine to create new stem when C and N needed are sufficient.
    Private Sub AGStemCreate(ByVal ispp As Short, ByVal iind As Short, ByVal PropBGCNneed As Single)

        Dim CAG As Single
        Dim NAG As Single

        ' The new stem's C and N are taken out of the rhizome, so BG C and N drop by the same
        ' amounts that AG gains.
        CAG = PropBGCNneed * maxPlantAGC(ispp)
        PIP(ispp, iind, 1) = CAG
        PIP(ispp, iind, 3) = PIP(ispp, iind, 3) - CAG
        NAG = CAG / initAGCNrat(ispp)
        ' Live AG N should already be zero here. Residue under 0.000001 is discarded, and larger
        ' amounts are counted as error 5 before being overwritten.
        If PIP(ispp, iind, 2) > 0 Then
            If PIP(ispp, iind, 2) < 0.000001 Then
                PIP(ispp, iind, 2) = 0 '***Bug check mfvb6r3
            Else
                ErrCount = ErrCount + 1
                ErrLast = 5
            End If
        End If
        PIP(ispp, iind, 2) = NAG
        PIP(ispp, iind, 4) = PIP(ispp, iind, 4) - NAG
        LFASpp(ispp, 4) += 1

    End Sub

    'mfmod10p16:  Subs to transfer C & N from parent ramet to new child ramet.
    Private Sub ParentSubsidy(ByVal ispp As Short, ByVal iind As Short, ByVal iindp As Short)
        'mfmod10p6: Daily parent tranfer.
        'mfmod10p15.  Partial parent transfer based on parent rhizome C amount.
        'The parent keeps its retained rhizome C and N; the excess goes to the child.

        Dim CAGtoNew As Single
        Dim NAGtoNew As Single

        ' The ancestor keeps rhizRetCProp × maxPlantBGC of C and the matching N; only the excess
        ' moves. Example: BG C 12, 0.3 × 20 = 6 retained, so 6 moves. C and N move independently,
        ' and only when the excess is positive.
        CAGtoNew = PIP(ispp, iindp, 3) - rhizRetCProp(ispp) * maxPlantBGC(ispp)
        NAGtoNew = PIP(ispp, iindp, 4) - rhizRetCProp(ispp) * maxPlantBGC(ispp) / initBGCNrat(ispp)

        If CAGtoNew > 0 Then
            PIP(ispp, iindp, 3) = PIP(ispp, iindp, 3) - CAGtoNew
            PIP(ispp, iind, 3) = PIP(ispp, iind, 3) + CAGtoNew
        End If
        If NAGtoNew > 0 Then
            PIP(ispp, iindp, 4) = PIP(ispp, iindp, 4) - NAGtoNew
            PIP(ispp, iind, 4) = PIP(ispp, iind, 4) + NAGtoNew
        End If

    End Sub

    '*** Aboveground Plant Growth
    Private Sub AGPlantGrowth(ByVal iday As Short)
        'Grows each live AG stem at relGrate, reduced by light competition (LgtComp) and limited
        'by the N its rhizome can send up. CallocBGprop of the new C goes to the rhizome.
        'The new C is fixed from the air, so it enters the C mass balance here.
        Dim ispp As Short
        Dim iind As Short
        Dim jspp As Short
        Dim jind As Short
        Dim iloc As Short
        Dim jloc As Short
        Dim LgtMod As Single
        Dim BioAbove As Single
        Dim GrowC As Single
        Dim AGgrowC As Single
        Dim BGallocC As Single
        Dim AGgrowN As Single
        Dim BGNavail As Single
        Dim CfixedDay As Single

        'Heights first, so stems established today are seen at their height.
        For ispp = 1 To 5
            For iind = 1 To iindmax(ispp)
                If PIP(ispp, iind, 1) > 0 Then AGHeightCalc(ispp, iind)
            Next iind
        Next ispp

        CfixedDay = 0
        For ispp = 1 To 5
            For iind = 1 To iindmax(ispp)
                If PIP(ispp, iind, 1) > 0 And PIP(ispp, iind, 3) > 0 Then

                    '*** Light modifier from the biomass of taller stems in the same grid cell;
                    'LgtEHeight is the share of their biomass layered above this stem.
                    LgtMod = 1
                    If LgtComp = True Then
                        iloc = Int(pil(ispp, iind, 1) / s) + 1
                        jloc = Int(pil(ispp, iind, 2) / s) + 1
                        BioAbove = 0
                        For jspp = 1 To 5
                            For jind = 1 To iindmax(jspp)
                                If PIP(jspp, jind, 1) > 0 And Phgt(jspp, jind) > Phgt(ispp, iind) Then
                                    If Int(pil(jspp, jind, 1) / s) + 1 = iloc And Int(pil(jspp, jind, 2) / s) + 1 = jloc Then
                                        BioAbove = BioAbove + (PIP(jspp, jind, 1) + PIP(jspp, jind, 6)) / cconcTissue
                                    End If
                                End If
                            Next jind
                        Next jspp
                        BioAbove = LgtEHeight(ispp) * BioAbove / (s ^ 2)  'g biomass/m2 above this stem
                        If BioAbove >= BioFullShade(ispp) Then
                            LgtMod = 0
                        Else
                            LgtMod = LgtExtCurveA(ispp) + LgtExtCurveB(ispp) * Math.Exp(-LgtExtCurveC(ispp) * BioAbove)
                            If LgtMod > 1 Then LgtMod = 1
                            If LgtMod < 0 Then LgtMod = 0
                        End If
                    End If
                    RGRLgtModSum(ispp) += LgtMod
                    RGRLgtModNum(ispp) += 1

                    '*** Potential growth, split between AG tissue and rhizome, each up to its maximum.
                    GrowC = PIP(ispp, iind, 1) * relGrate(ispp) * LgtMod
                    AGgrowC = GrowC * (1 - CallocBGprop(ispp))
                    BGallocC = GrowC * CallocBGprop(ispp)
                    If AGgrowC > maxPlantAGC(ispp) - PIP(ispp, iind, 1) Then AGgrowC = maxPlantAGC(ispp) - PIP(ispp, iind, 1)
                    If AGgrowC < 0 Then AGgrowC = 0
                    If BGallocC > maxPlantBGC(ispp) - PIP(ispp, iind, 3) Then BGallocC = maxPlantBGC(ispp) - PIP(ispp, iind, 3)
                    If BGallocC < 0 Then BGallocC = 0

                    '*** N for new AG tissue comes from the rhizome N above what its own C holds.
                    AGgrowN = AGgrowC / initAGCNrat(ispp)
                    BGNavail = PIP(ispp, iind, 4) - PIP(ispp, iind, 3) / initBGCNrat(ispp)
                    If BGNavail < 0 Then BGNavail = 0
                    If AGgrowN > BGNavail Then
                        'AG growth limited because not enough N is in the BG part to send up.
                        LFASpp(ispp, 5) += 1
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

                    '*** Tally NPP per m2 of grid.
                    CNPPDaySpp(ispp) += (AGgrowC + BGallocC) / GridArea
                    CNPPYrSpp(ispp) += (AGgrowC + BGallocC) / GridArea
                    CANPPYrSpp(ispp) += AGgrowC / GridArea
                    CNPPYr += (AGgrowC + BGallocC) / GridArea
                    CAGgrowthYr += AGgrowC / GridArea
                    CBGallocYr += BGallocC / GridArea
                    CfixedDay = CfixedDay + AGgrowC + BGallocC
                End If
            Next iind
        Next ispp

        'Photosynthetic C enters the ecosystem.
        EcosCinout = EcosCinout + CfixedDay

    End Sub

    '*** Calculate AG Height for Live Stems 
    Private Sub AGHeightCalc(ByVal ispp As Int32, ByVal iind As Int32)

        Dim iAGC As Double  'Live AG C of current individual
        Dim SDC As Single   'standing dead AG C

        iAGC = PIP(ispp, iind, 1)
        SDC = PIP(ispp, iind, 6)
        Phgt(ispp, iind) = AlloBioHgtA(ispp) * ((iAGC + SDC) / cconcTissue) ^ AlloBioHgtB(ispp)  'mfmod10p8 coefficient
        'Add approximate maximum height:
        If Phgt(ispp, iind) > 4.0 Then Phgt(ispp, iind) = 4.0

    End Sub

    '*** AG Management Bio Cut
    Private Sub MgmtBioCut(ByVal ispp As Int32, ByVal iind As Int32, ByRef BioCutLitAGC As Single, ByRef BioCutLitSDC As Single, ByRef BioCutLitAGN As Single, ByRef BioCutLitSDN As Single)
        'Purpose is for removal of plant tissue due to AG management bio cutting.
        'BioCutLitAGC & BioCutLitSDC pass back to caller, to integrate to LitterfallSpat.
        Dim Phgty As Single

        Phgty = Phgt(ispp, iind)
        If BioCutHeight < Phgty Then
            BioCutLitAGC = PIP(ispp, iind, 1) * (1 - BioCutHeight / Phgty)
            BioCutLitSDC = PIP(ispp, iind, 6) * (1 - BioCutHeight / Phgty)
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
            BioCutLitSDN = 0  'nothing cut, plant below height threshold.
        End If

    End Sub

    '*** Belowground Rhizome Reproduction 
    Private Sub BGRhizRepro()
        'Done every 8 days of the growing season for each plant

        Dim ispp As Short
        Dim iind As Short
        Dim iAGC As Single
        Dim iBGC As Single
        Dim iBGN As Single
        Dim ixynew As Short
        Dim CtranstoNew As Single
        Dim NtranstoNew As Single
        Dim CCostInternode As Single
        Dim openspot As Boolean

        'Update for new functional algorithm. mfmod10p5.
        For ispp = 1 To 5
            ' Only PlantType 1 reproduces; any other type logs error 12 on every call.
            If PlantType(ispp) = 1 Then
                ' The loop bound is fixed when the loop starts, so ramets created in this pass are
                ' not visited until the next call.
                For iind = 1 To iindmax(ispp)
                    iAGC = PIP(ispp, iind, 1)
                    If iAGC > 0 Then '  If ramet has ag part, continue
                        iBGC = PIP(ispp, iind, 3)
                        iBGN = PIP(ispp, iind, 4)
                        'calculate transfer of C & N, and effect on ramet N status
                        CtranstoNew = rhizAllocCProp(ispp) * maxPlantBGC(ispp)
                        NtranstoNew = rhizAllocCProp(ispp) * maxPlantBGC(ispp) / initBGCNrat(ispp)
                        CCostInternode = CIDistCostParm * maxPlantBGC(ispp) * cidist(ispp)
                        'Only create new ramet if Parent does not fall below its retained C or N.
                        If iBGC - CtranstoNew - CCostInternode > (maxPlantBGC(ispp) * rhizRetCProp(ispp)) And _
                        iBGN - NtranstoNew > (maxPlantBGC(ispp) / initBGCNrat(ispp)) * rhizRetCProp(ispp) Then
                            '*** if new daughter stem not yet established:
                            If pgr(ispp, iind, 3) = 0 Then
                                '*** find new spot or guess the max number of individuals left
                                ixynew = 0
                                ' pgr slot 3 = 0 marks a terminal node with no daughter yet. It
                                ' gets one daughter and may branch again with TbranchProb. Nodes
                                ' that already have a daughter branch laterally with LbranchProb.
                                openspot = False
                                Call Findiind(ispp, openspot, ixynew)
                                If openspot = True Then
                                    BGRhizEstab(ispp, iind, ixynew, CtranstoNew, NtranstoNew, CCostInternode)
                                End If
                                'mfmod10p15. LFA counter for new BG primary branch.  Counter 9.
                                LFASpp(ispp, 9) += 1
                                ' Counter 9 is incremented whether or not Findiind found a free
                                ' slot.
                                Randomize()
                                If ClonalBranching = True And Rnd() < TbranchProb(ispp) Then
                                    'Check parent availability:
                                    iBGC = PIP(ispp, iind, 3)
                                    ' Reserves are read again because BGRhizEstab has just reduced
                                    ' them.
                                    iBGN = PIP(ispp, iind, 4)
                                    If iBGC - CtranstoNew - CCostInternode > (maxPlantBGC(ispp) * rhizRetCProp(ispp)) And _
                                    iBGN - NtranstoNew > (maxPlantBGC(ispp) / initBGCNrat(ispp)) * rhizRetCProp(ispp) Then
                                        'Find new spot.
                                        ixynew = 0
                                        openspot = False
                                        Call Findiind(ispp, openspot, ixynew)
                                        If openspot = True Then
                                            BGRhizEstab(ispp, iind, ixynew, CtranstoNew, NtranstoNew, CCostInternode)
                                        End If
                                        'mfmod10p15. LFA counter for new BG terminal branch.  Counter 10.
                                        LFASpp(ispp, 10) += 1
                                    End If
                                End If
                            Else
                                'Test new clonal branching:
                                If ClonalBranching = True And Rnd() < LbranchProb(ispp) Then
                                    'Check parent availability:
                                    iBGC = PIP(ispp, iind, 3)
                                    iBGN = PIP(ispp, iind, 4)
                                    If iBGC - CtranstoNew - CCostInternode > (maxPlantBGC(ispp) * rhizRetCProp(ispp)) And _
                                    iBGN - NtranstoNew > (maxPlantBGC(ispp) / initBGCNrat(ispp)) * rhizRetCProp(ispp) Then
                                        'Find new spot.
                                        ixynew = 0
                                        openspot = False
                                        Call Findiind(ispp, openspot, ixynew)
                                        If openspot = True Then
                                            BGRhizEstab(ispp, iind, ixynew, CtranstoNew, NtranstoNew, CCostInternode)
                                        End If
                                        'mfmod10p15. LFA counter for new BG lateral branch.  Counter 11.
                                        LFASpp(ispp, 11) += 1
                                    End If
                                End If
                            End If
                        End If  'end of do only if rhiz transfer enough for ramet with cost of new internode
                    End If 'end of search iAGC > 0

                Next iind
            Else
                ErrCount = ErrCount + 1
                ErrLast = 12
            End If
        Next ispp

    End Sub

    '*** End rhizome repro loop 

    Private Sub BGRhizEstab(ByVal ispp As Short, ByVal iind As Short, ByVal iindnew As Short, ByVal CtranstoNew As Single, _
    ByVal NtranstoNew As Single, ByVal CCostInternode As Single)

        Dim sign As Short
        Dim stepangle As Single
        Dim stepx As Single
        Dim stepy As Single

        ' The parent's internode cost is kept in its PIP slot 5. It is counted as BG C and goes to
        ' BG litter when the ramet dies.
        PIP(ispp, iind, 3) = PIP(ispp, iind, 3) - CtranstoNew - CCostInternode
        PIP(ispp, iindnew, 3) = CtranstoNew
        PIP(ispp, iind, 4) = PIP(ispp, iind, 4) - NtranstoNew
        PIP(ispp, iindnew, 4) = NtranstoNew
        PIP(ispp, iind, 5) = PIP(ispp, iind, 5) + CCostInternode
        ' Error check mfmod10p15.
        If PIP(ispp, iind, 3) < 0 Then
            ErrCount = ErrCount + 1
            ErrLast = 15
        End If
        'transfer genet number to new ramet, reset ages:
        '*** Calcs for new ramet:
        '*** Calculate new internode orientation angle for new ramet.  mfmod10p3.
        'These are offsets from the parent's angle, can be neg.
        sign = 1
        Randomize()
        If Rnd() < 0.5 Then sign = -1
        ' The daughter's heading is the parent's angle plus a uniform offset within ±MaxVRangle.
        ' The angle is not reduced to 0..2π, which cos and sin do not need.
        stepangle = sign * MaxVRangle(ispp) * Rnd()
        Dim ia_new As Single
        ia_new = pga(ispp, iind) + stepangle
        pga(ispp, iindnew) = ia_new
        'Orientation obtained, now obtain new plant x, y coord based on distance cidist away. 
        stepx = cidist(ispp) * Math.Cos(ia_new)
        stepy = cidist(ispp) * Math.Sin(ia_new)
        Dim temGCPx As Single
        Dim temGCPy As Single
        Dim temGCPxdif As Single
        Dim temGCPydif As Single
        temGCPx = pil(ispp, iind, 1) + stepx
        temGCPy = pil(ispp, iind, 2) + stepy
        ' Positions wrap around the grid edges as a torus. Example: width 10 turns x 10.3 into 0.3
        ' and x -0.3 into 9.7. This assumes cidist is shorter than the grid width.
        temGCPxdif = temGCPx - GridixMax * s
        If temGCPx < 0 Then
            temGCPx = GridixMax * s + temGCPx
        Else : If temGCPxdif > 0 Then temGCPx = temGCPxdif
        End If
        temGCPydif = temGCPy - GridiyMax * s
        If temGCPy < 0 Then
            temGCPy = GridiyMax * s + temGCPy
        Else : If temGCPydif > 0 Then temGCPy = temGCPydif
        End If
        pil(ispp, iindnew, 1) = temGCPx
        pil(ispp, iindnew, 2) = temGCPy
        'Transfer genet number to new ramet. 9/19/12.
        pgr(ispp, iindnew, 1) = pgr(ispp, iind, 1)
        'Set daughter flags.  mfmod10p15.
        pgr(ispp, iindnew, 3) = 0
        ' The parent now has a daughter and stops being a terminal node. The daughter starts as
        ' terminal.
        pgr(ispp, iind, 3) = 1
        'Set age and age transfer to initial:
        pgr(ispp, iind, 4) = 0
        pgr(ispp, iind, 5) = 0
        'Set parent transfer nos:
        pgr(ispp, iindnew, 6) = iind
        ' The ancestor chain shifts down one level, so the daughter records up to 5 ancestors and
        ' the oldest is dropped.
        pgr(ispp, iindnew, 7) = pgr(ispp, iind, 6)
        pgr(ispp, iindnew, 8) = pgr(ispp, iind, 7)
        pgr(ispp, iindnew, 9) = pgr(ispp, iind, 8)
        pgr(ispp, iindnew, 10) = pgr(ispp, iind, 9)

    End Sub

    '*** Find Open Spots and Individuals in Read Arrays 
    Private Sub Findiind(ByVal ispp As Short, ByRef openspot As Boolean, ByRef iindnew As Short)

        ' Scans upward from the slot after iindnew. Callers pass 0 to search from slot 1.
        Do While openspot = False And iindnew <> maxindivs
            iindnew = iindnew + 1
            ' A slot is free only when its x position is 0 and no standing dead C remains. A ramet
            ' killed below ground therefore blocks its slot until its dead stem has fallen.
            If pil(ispp, iindnew, 1) = 0 And PIP(ispp, iindnew, 6) = 0 Then  'slot is free if no location and no standing dead C
                openspot = True
            End If
        Loop

        If openspot = True Then
            'Check that pip values are (close to) zero in unoccupied slots. mfmod10p5.
            If PIP(ispp, iindnew, 3) > 0 Or PIP(ispp, iindnew, 4) > 0 Then
                ErrCount = ErrCount + 1
                ErrLast = 11  'mfmod10p5, among highest err num now.
            End If

            ' iindmax only ever rises during a run. Loops over 1..iindmax skip empty slots by
            ' testing the pools.
            If iindnew > iindmax(ispp) Then iindmax(ispp) = iindnew
        Else
            ErrCount = ErrCount + 1
            ErrLast = 13  'increased by 2 since Nov 2010 since now new bio ramets also added mfmod10p3.
            ' The full-array message is shown once per set of runs; firstErr13 is only reset in
            ' SetRunsInit. Later failures are only counted.
            If firstErr13 = False Then  'mfmod10p4.
                MsgBox("The model tried to create a new ramet for species " & ispp & " but there was already " & maxindivs _
                & " individuals; no space in storage array for another.")
                firstErr13 = True
            End If
        End If

    End Sub

    '*******************************************************************************
    '*** Detrital Pool Loss:  Litterfall, Decomposition  
    Private Sub Litterfall(ByVal iyr As Short, ByVal iday As Short)
        'The main source of Csoil in a year.

        Dim hgtmax As Single
        Dim Clitterfall As Single
        Dim Nlitterfall As Single
        Dim ratio As Single
        Dim NSs As Single
        Dim BioCutLitAGC As Single
        Dim BioCutLitSDC As Single
        Dim BioCutLitAGN As Single
        Dim BioCutLitSDN As Single
        Dim BurnStemHgt As Single
        Dim Htreduc As Single
        Dim LivingBioHold As Single
        Dim CReduc As Single
        Dim LOMCLoss As Single
        Dim BurnLitN As Single
        Dim NGL As Single
        Dim NSL As Single
        Dim CGL As Single
        Dim CSL As Single

        'Find the tallest plant for the herbicide scenario:
        If Hbcide = True Then
            hgtmax = 0  'in meters
            For ispp = 1 To 5
                For iind = 1 To iindmax(ispp)
                    If Phgt(ispp, iind) > hgtmax Then hgtmax = Phgt(ispp, iind)
                Next iind
            Next ispp
        End If

        'Determine BurnTrHeight from the litter thickness of the previous day:
        If BurnTr = True Then
            ' Litter thickness comes from the previous day, because DetritalDyn runs after
            ' Litterfall. Standing water raises the burn line. Example: litter 0.1 and severity
            ' 0.6 give 0.04; with MUCK 0.02 and water 0.1 the line becomes 0.08.
            BurnTrHeight = AGLThicknessAvg * (1 - BurnTrLitSev)
            If Waterlvl(iyr, iday) > BurnTrHeight + MUCKThicknessAvg Then BurnTrHeight = Waterlvl(iyr, iday) - MUCKThicknessAvg
        End If

        For ispp = 1 To 5
            If PlantType(ispp) = 1 Then
                '*** First do litterfall of standing dead before the Growing Season.
                If iday >= 60 And iday < GSstart Then  'litterfall between day 60 and the start of the growing season
                    ' Standing dead falls only between day 60 and the day before GSstart, so
                    ' nothing falls if GSstart is 60 or earlier.
                    For iind = 1 To iindmax(ispp)
                        If PIP(ispp, iind, 6) > 0 Then
                            If PIP(ispp, iind, 7) > 0 Then
                                ratio = PIP(ispp, iind, 6) / PIP(ispp, iind, 7)
                            Else
                                ratio = 0
                                If PIP(ispp, iind, 7) = 0 Then
                                    ErrCount = ErrCount + 1
                                    ErrLast = 7
                                Else : If PIP(ispp, iind, 7) < 0 Then
                                        If PIP(ispp, iind, 7) < -0.00001 Then
                                            ErrCount = ErrCount + 1
                                            ErrLast = 6
                                        End If
                                        PIP(ispp, iind, 7) = 0
                                    End If
                                End If
                            End If

                            'Bug fix mfmod10p4.
                            Clitterfall = PIP(ispp, iind, 6) * PlantLitProp(ispp) / 45
                            ' Each day PlantLitProp / 45 of what remains falls, e.g. 0.5 / 45 is
                            ' about 1.1% per day. N falls at the stem's current C:N; a stem with
                            ' no N drops none.
                            If ratio > 0 Then Nlitterfall = Clitterfall / ratio Else Nlitterfall = 0

                            '*** Bug fix mfm.pvr4: extra fix 10p4.
                            If (PIP(ispp, iind, 6) - Clitterfall < 0.1) Or (iday = GSstart - 1) Then  'make sure all standing dead falls before growing season
                                ' mfmod10p4 Change from 1.
                                Clitterfall = PIP(ispp, iind, 6)
                                ' Everything left falls once under 0.1 C would remain, or on the
                                ' day before GSstart, so the season starts with no standing dead.
                                Nlitterfall = PIP(ispp, iind, 7)
                            End If
                            PIP(ispp, iind, 6) = PIP(ispp, iind, 6) - Clitterfall
                            PIP(ispp, iind, 7) = PIP(ispp, iind, 7) - Nlitterfall

                            '  Next, distribute the subtracted bio on to the surface and to GCPs. Then update calcs. 
                            'mfmod10p15
                            LitterfallSpat((Clitterfall), (Nlitterfall), ispp, iind)

                            'Add daily tallies here.
                            CAGltrfallDay += Clitterfall / GridArea
                            NAGltrfallDay += Nlitterfall / GridArea
                            AGHeightCalc(ispp, iind)
                        End If
                    Next iind
                ElseIf iday = GSstart Then 'At start of growing season, remove ramets at maximum age.
                    ' Ramets whose age equals maxLongev die at season start. Ages only grow for
                    ' ramets with BG C.
                    For iind = 1 To iindmax(ispp)
                        If pgr(ispp, iind, 4) = maxLongev(ispp) Then BGMortality(ispp, iind)
                    Next iind
                End If
                '*** Second, if Bio Cutting Scenario: 
                If BioCut = True Then
                    For iind = 1 To iindmax(ispp)
                        If PIP(ispp, iind, 1) + PIP(ispp, iind, 6) > 0 Then
                            MgmtBioCut(ispp, iind, BioCutLitAGC, BioCutLitSDC, BioCutLitAGN, BioCutLitSDN)
                            'mfmod10p5: if BioCutRemoval=0 then put cut bio into litterfall
                            'if BioCutRemoval = 1 then make the cut bio exit the ecosystem
                            '*aboveground live tissue:
                            If BioCutRemoval = 0 Then
                                ' BioCutRemoval 0 returns cut tissue to surface litter. Any other
                                ' value removes it from the ecosystem and debits the balance
                                ' tallies.
                                LitterfallSpat(BioCutLitAGC, BioCutLitAGN, ispp, iind)
                            Else : EcosCinout = EcosCinout - BioCutLitAGC
                                EcosNinout = EcosNinout - BioCutLitAGN
                            End If
                            PIP(ispp, iind, 1) = PIP(ispp, iind, 1) - BioCutLitAGC
                            PIP(ispp, iind, 2) = PIP(ispp, iind, 2) - BioCutLitAGN

                            '*aboveground dead tissue:
                            If BioCutRemoval = 0 Then
                                LitterfallSpat(BioCutLitSDC, BioCutLitSDN, ispp, iind)
                            Else : EcosCinout = EcosCinout - BioCutLitSDC
                                EcosNinout = EcosNinout - BioCutLitSDN
                            End If
                            PIP(ispp, iind, 6) = PIP(ispp, iind, 6) - BioCutLitSDC
                            PIP(ispp, iind, 7) = PIP(ispp, iind, 7) - BioCutLitSDN
                            If BioCutRemoval = 0 Then
                                CAGltrfallDay = CAGltrfallDay + BioCutLitAGC / GridArea + BioCutLitSDC / GridArea
                                NAGltrfallDay = NAGltrfallDay + BioCutLitAGN / GridArea + BioCutLitSDN / GridArea
                            End If
                            AGHeightCalc(ispp, iind)
                        End If
                    Next iind
                End If

                '*** Third, if Herbicide scenario. Trying simple substitute here:
                If Hbcide = True Then
                    For iind = 1 To iindmax(ispp)
                        ' The herbicide kills ramets taller than (tallest - HbcidePen) / 0.9.
                        ' Example: tallest 1.0 and HbcidePen 0.28 give 0.8. The stem becomes
                        ' standing dead and the rhizome becomes BG litter.
                        If Phgt(ispp, iind) > (hgtmax - HbcidePen) / 0.9 Then
                            PIP(ispp, iind, 6) = PIP(ispp, iind, 6) + PIP(ispp, iind, 1)
                            PIP(ispp, iind, 1) = 0
                            PIP(ispp, iind, 7) = PIP(ispp, iind, 7) + PIP(ispp, iind, 2)
                            PIP(ispp, iind, 2) = 0
                            BGMortality(ispp, iind)
                        End If
                    Next iind
                End If

                '*** Fourth, if Burn Scenario:
                If BurnTr = True Then
                    For iind = 1 To iindmax(ispp)
                        '***First modify values of single ramet in parallel to BioCut process.  
                        BurnStemHgt = Phgt(ispp, iind)
                        LivingBioHold = PIP(ispp, iind, 1)
                        NSs = PIP(ispp, iind, 2)
                        If LivingBioHold > 0 Then
                            If BurnStemHgt > BurnTrHeight Then
                                Htreduc = (BurnStemHgt - BurnTrHeight) / BurnStemHgt
                            Else : Htreduc = 0  'No transfer, plant below burn height
                            End If
                            If Htreduc > 1 Then
                                Htreduc = 1
                                If Htreduc < 0 Then Htreduc = 0
                            End If
                            '*** Split burnt living biomass into combusted C and C entering litter
                            If BurnTrLiveEff <= 1 And BurnTrLiveEff >= 0 Then
                                ' BurnTrLiveEff splits the burnt share into combusted C (CGL) and
                                ' C dropped as litter (CSL). Example: 10 C × 0.6 with efficiency
                                ' 0.8 gives 4.8 combusted and 1.2 to litter.
                                CReduc = BurnTrLiveEff * Htreduc
                                LOMCLoss = (1 - BurnTrLiveEff) * Htreduc
                            Else
                                ErrCount = ErrCount + 1
                                ErrLast = 38
                                CReduc = 1
                                LOMCLoss = 0
                            End If
                            CGL = CReduc * LivingBioHold
                            CSL = LOMCLoss * LivingBioHold
                            ' Of the N in combusted tissue, BurnTrNVol leaves as gas and the rest
                            ' returns as NH4. Example: with N/C 0.02 and BurnTrNVol 0.5, 0.048
                            ' goes each way, and the 1.2 C of litter carries 0.024 N.
                            NGL = BurnTrNVol * CGL * NSs / LivingBioHold 'N volatilized
                            NSL = (1 - BurnTrNVol) * CGL * NSs / LivingBioHold 'N returned to soil
                            Try
                                BurnLitN = CSL * NSs / LivingBioHold 'N in unburnt litter
                            Catch ex As Exception
                                ErrCount = ErrCount + 1
                                ErrLast = 45
                            End Try
                            If CSL > 0 Then
                                If BurnLitN > 0 Then
                                    LitterfallSpat(CSL, BurnLitN, ispp, iind)
                                Else
                                    ErrCount = ErrCount + 1
                                    ErrLast = 44
                                End If
                            End If
                            PIP(ispp, iind, 1) = PIP(ispp, iind, 1) - CGL - CSL
                            PIP(ispp, iind, 2) = PIP(ispp, iind, 2) - NGL - NSL - BurnLitN
                            'Add daily tallies here.
                            CAGltrfallDay += CSL / GridArea
                            NAGltrfallDay += BurnLitN / GridArea
                        Else : If PIP(ispp, iind, 6) > 0 Then  'standing dead only
                                If BurnStemHgt > BurnTrHeight Then
                                    Htreduc = (BurnStemHgt - BurnTrHeight) / BurnStemHgt
                                Else
                                    Htreduc = 0
                                End If
                                If Htreduc > 1 Then
                                    Htreduc = 1
                                    If Htreduc < 0 Then Htreduc = 0 'mfmod10p4.
                                End If
                                CReduc = Htreduc
                                CGL = CReduc * PIP(ispp, iind, 6)
                                NGL = BurnTrNVol * CGL * PIP(ispp, iind, 7) / PIP(ispp, iind, 6)
                                NSL = (1 - BurnTrNVol) * CGL * PIP(ispp, iind, 7) / PIP(ispp, iind, 6)
                                PIP(ispp, iind, 6) = PIP(ispp, iind, 6) - CGL
                                PIP(ispp, iind, 7) = PIP(ispp, iind, 7) - NGL - NSL
                            Else : NSL = 0
                                CGL = 0
                                NGL = 0
                            End If
                        End If
                        '*** Apply sums to bulk tally vars.  
                        'N returned to soil goes to the NH4 pool.
                        RNP(1) = RNP(1) + NSL
                        ' Returned N goes to the grid-wide water pool, not a cell. Only combusted
                        ' C and volatilized N leave the balance.
                        LitNminGCPDay = LitNminGCPDay + NSL / GridArea
                        EcosCinout -= CGL
                        EcosNinout -= NGL
                    Next iind
                End If  'end fourth scenario, BurnTr
            Else
                ErrCount = ErrCount + 1
                ErrLast = 8
            End If
        Next ispp

    End Sub

    Private Sub LitterfallSpat(ByVal CShootLit As Single, ByVal NShootLit As Single, ByVal ispp As Int32, ByVal iind As Int32)
        Dim kloop As Short
        Dim j As Short
        Dim ifill As Short
        Dim jfill As Short

        Select Case LitSpatDistr
            Case 1  '***Uniform distribution option.
                For kloop = 1 To GridixMax
                    For j = 1 To GridiyMax
                        ' Option 1 spreads litter evenly over ncells cells.
                        GCP(kloop, j, 1) += CShootLit / ncells
                        GCP(kloop, j, 2) += NShootLit / ncells
                        '*** Start daily calc of litterfall dispersal kL for future decomp.  mfmod10p5.
                        gckcalcs(kloop, j, 1) += CShootLit / ncells  'total C added to grid cell in day
                        gckcalcs(kloop, j, 2) += (CShootLit / ncells) * kLit(ispp)
                    Next j
                Next kloop
            Case 2  '***Draw a moderate circle around the ramet for C & N litterfall dispersal.   
                '***  7/16 goes to the ramet's own cell and 1/16 to each of the 9 cells around and including it.
                ifill = Int(pil(ispp, iind, 1) / s) + 1
                jfill = Int(pil(ispp, iind, 2) / s) + 1
                ' Option 2 gives the ramet's own cell 7/16 plus 1/16 from the 3 × 3 loop, so 8/16
                ' in total, and each of the 8 neighbours gets 1/16.
                GCP(ifill, jfill, 1) = GCP(ifill, jfill, 1) + CShootLit * 7 / 16
                GCP(ifill, jfill, 2) = GCP(ifill, jfill, 2) + NShootLit * 7 / 16
                '*** Start daily calc of litterfall dispersal kL for future decomp.  mfmod10p5.
                gckcalcs(ifill, jfill, 1) += (CShootLit * 7 / 16)
                gckcalcs(ifill, jfill, 2) += (CShootLit * 7 / 16) * kLit(ispp)

                Dim ifilltc As Short
                Dim ifillt1 As Short
                Dim jfilltc As Short
                Dim jfillt1 As Short

                ifilltc = ifill - 1
                ifillt1 = ifill + 1
                For kloop = ifilltc To ifillt1
                    jfilltc = jfill - 1
                    jfillt1 = jfill + 1
                    For j = jfilltc To jfillt1
                        Dim k As Short
                        Dim jp As Short
                        k = kloop
                        jp = j
                        ' Neighbours across an edge wrap to the opposite side, matching the
                        ' rhizome wrap in BGRhizEstab.
                        If k < 1 Then k = GridixMax  'wrap around grid edges.
                        If k > GridixMax Then k = 1
                        If jp < 1 Then jp = GridiyMax
                        If jp > GridiyMax Then jp = 1
                        GCP(k, jp, 1) = GCP(k, jp, 1) + (CShootLit / 16)
                        GCP(k, jp, 2) = GCP(k, jp, 2) + (NShootLit / 16)
                        gckcalcs(k, jp, 1) += (CShootLit / 16)
                        gckcalcs(k, jp, 2) += (CShootLit / 16) * kLit(ispp)
                    Next j
                Next kloop
            Case Else

        End Select

    End Sub

    '*** Senescence:  AG Nutrient Resorption 
    Private Sub Senescence()
        'Resorb AG N to belowground, then move all live AG tissue to standing dead, mfm.pvr4.
        Dim iresorb As Single
        'mfmod10p16

        For ispp = 1 To 5
            If PlantType(ispp) = 1 Then
                For iind = 1 To iindmax(ispp)
                    If PIP(ispp, iind, 1) > 0 Then
                        ' resorbProp of live AG N moves to the rhizome before the stem becomes
                        ' standing dead. Example: 0.4 × 0.2 = 0.08 N.
                        iresorb = resorbProp(ispp) * PIP(ispp, iind, 2)
                        PIP(ispp, iind, 2) = PIP(ispp, iind, 2) - iresorb
                        PIP(ispp, iind, 4) = PIP(ispp, iind, 4) + iresorb

                        'Move all live AG bio to standing dead.
                        PIP(ispp, iind, 6) = PIP(ispp, iind, 6) + PIP(ispp, iind, 1)
                        PIP(ispp, iind, 1) = 0
                        PIP(ispp, iind, 7) = PIP(ispp, iind, 7) + PIP(ispp, iind, 2)
                        PIP(ispp, iind, 2) = 0
                    End If
                Next iind
            Else
                ErrCount = ErrCount + 1
                ErrLast = 10
            End If
        Next ispp

    End Sub

    '*** Detritus decomposition centered process stubs:
    ' 1.  Setup of distributions of vertical dimension parameters
    ' 2.  Decomposition. 
    ' Litter (AGL), BG litter, MSOM soil pool until depth (0.3 m initially), MUCK soils.

    'mfm pvr4:  Major revision of DetritDyn and decomposition at this stage:
    Private Sub VertDimCalcs(ByVal ix As Short, ByVal iy As Short)
        '***Vertical dimension control volume calcs.

        'MFM pvr4-5.  Treat MSOM as conserved C pool with fixed bdensity and fixed thickness.
        MSOMvertdim(1) = 0.0
        ' Depths are measured from the MUCK/MSOM boundary at 0, positive upward. MSOM is fixed at
        ' 0 to MSOMdepth.
        MSOMvertdim(2) = MSOMdepth  'MSOMdepth is -0.3 m
        'MUCK thickness calc
        MUCKvertdim(1) = (GCP(ix, iy, 9) / ((s ^ 2) * (bdMUCK * cconcMUCK * 1000000)))
        ' MUCK thickness is its C per unit area over bulk density × C concentration × 1,000,000.
        ' Example: 20000 with 0.1 and 0.4 gives 0.5.
        MUCKvertdim(2) = 0

        ' Surface litter sits on top of MUCK, and its thickness comes from the same density
        ' formula.
        AGLvertdim(2) = MUCKvertdim(1)
        AGLvertdim(1) = AGLvertdim(2) + (GCP(ix, iy, 1) / ((s ^ 2) * (bdAGL * cconcTissue * 1000000)))
        BGLvertdim(1) = MUCKvertdim(1)
        ' BG litter hangs down from the MUCK top, stretched by BGLspread, and never reaches below
        ' MSOMdepth.
        BGLvertdim(2) = BGLvertdim(1) - (GCP(ix, iy, 7) * BGLspread / ((s ^ 2) * (bdBGL * cconcTissue * 1000000)))
        If BGLvertdim(2) < MSOMdepth Then BGLvertdim(2) = MSOMdepth

        'Calculate NH4-N, NO3-N pool aerobic layer thickness.
        If AGLvertdim(1) - AGLvertdim(2) > 0.05 Then
            ' The NH4 active layer starts at most 0.05 into the litter and extends down to
            ' AZdepth.
            NH4vertdim(1) = AGLvertdim(2) + 0.05
        Else
            NH4vertdim(1) = AGLvertdim(1)
        End If
        NH4vertdim(2) = AZdepth  'From column input sheet
        NO3vertdim(1) = MUCKvertdim(1)
        NO3vertdim(2) = AZdepth  'From column input sheet

    End Sub

    '*** Detrital Dynamic Subroutine 

    Private Sub DetritalDyn(ByVal iyr As Short, ByVal iday As Short)
        'MFM pvr4.  Detrital layer model with control volumes and numbered mass transfer coefficients.

        'Update mfmod10p12.

        '*** Conduct Detrital Export process:
        Call DetritalExport()

        'Update AGLThicknessAvg, MUCKThicknessAvg.
        Dim ix As Short
        Dim iy As Short
        Dim Htreduc As Single
        Dim LitHeight As Single
        Dim CReduc As Single
        Dim NVolat As Single
        Dim NSoilLoss As Single
        ' Export happens before decomposition, and litter burning happens after it, so burning
        ' uses today's decomposed pools.
        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax
                DetritalDynCell(ix, iy, iday)
            Next iy
        Next ix
        ' The averages divide by ncells, which must equal GridixMax × GridiyMax for a true mean.
        AGLThicknessAvg = AGLThicknessSum / ncells
        MUCKThicknessAvg = MUCKThicknessSum / ncells

        'Burn of surface litter.
        If BurnTr Then
            'Recalc VertDimCalcs again with adjusted grid cell values.
            For ix = 1 To GridixMax
                For iy = 1 To GridiyMax
                    Call VertDimCalcs(ix, iy)
                    LitHeight = AGLvertdim(1) - AGLvertdim(2)
                    If BurnTrHeight < LitHeight And LitHeight > 0 Then
                        Htreduc = (LitHeight - BurnTrHeight) / LitHeight
                    Else
                        Htreduc = 0
                    End If
                    If Htreduc > 1 Then Htreduc = 1
                    CReduc = Htreduc * GCP(ix, iy, 1)
                    If GCP(ix, iy, 1) > 0 Then
                        NVolat = BurnTrNVol * CReduc * GCP(ix, iy, 2) / GCP(ix, iy, 1)
                        NSoilLoss = (1 - BurnTrNVol) * CReduc * GCP(ix, iy, 2) / GCP(ix, iy, 1)
                    Else
                        NVolat = 0
                        NSoilLoss = 0
                    End If
                    RNP(1) += NSoilLoss
                    GCP(ix, iy, 1) -= CReduc
                    GCP(ix, iy, 2) = GCP(ix, iy, 2) - NVolat - NSoilLoss
                    If GCP(ix, iy, 2) < 0 Then
                        If GCP(ix, iy, 2) > -0.000001 Then
                            GCP(ix, iy, 2) = 0
                        Else
                            ErrCount = ErrCount + 1
                            ErrLast = 40
                        End If
                    End If
                    LitNminGCPDay += NSoilLoss / GridArea
                    EcosCinout -= CReduc
                    EcosNinout -= NVolat

                Next iy
            Next ix
        End If 'end of If BurnTr Then

        'add up day variables to year-tallies of bulk variables
        LitNminYr = LitNminYr + LitNminGCPDay
        MSOMNminYr = MSOMNminYr + MSOMNminGCPDay
        MUCKNminYr = MUCKNminYr + MUCKNminGCPDay
        NitrifYr = NitrifYr + NitrifDay
        NDntrYr = NDntrYr + NDntrDay
        CtoMSOMYr = CtoMSOMYr + CtoMSOMDay
        CtoMUCKYr = CtoMUCKYr + CtoMUCKDay
        CHetRespYr = CHetRespYr + CHetRespDay

        'System-level imbalance:
        EcosNinout = EcosNinout - (NDntrDay * GridArea)  'day total
        ' The daily tallies are per unit area, so they are scaled back up by GridArea for the
        ' whole-grid balance.
        EcosCinout = EcosCinout - (CHetRespDay * GridArea)  'day total

    End Sub

    '*** Detritus Decomposition and Mass Transport Subroutine
    Private Sub DetritalDynCell(ByVal ix As Short, ByVal iy As Short, ByVal iday As Short)
        '*** This is centered at multiple pools and is a FORTRAN mod-like sequential event sim.
        Dim MSOMCdecomp As Single   'MSOM C decay
        Dim MUCKCdecomp As Single   'MUCK C decay
        Dim MSOMNmin As Single
        Dim MUCKNmin As Single
        Dim AGLqaD As Single
        Dim BGLqaD As Single
        Dim AGLqaA As Single
        Dim BGLqaA As Single
        Dim CLitLossD As Single
        Dim NLitLossD As Single
        Dim AGLmf As Single
        Dim BGLmf As Single
        Dim NAGmf As Single
        Dim NBGmf As Single
        Dim CconP As Single
        Dim NconP As Single
        Dim CconL As Single
        Dim NconL As Single
        Dim CconM As Single
        Dim NconM As Single
        Dim CBioturb As Single
        Dim NBioturb As Single
        Dim ExcessLN As Single
        Dim ExcessMN As Single
        Dim ExcessL As Single
        Dim ExcessM As Single
        Dim BGLAboveProp As Single
        Dim AGLAnFrac As Single
        Dim BGLAnFrac As Single
        Dim MUCKAnFrac As Single
        Dim MSOMAnFrac As Single

        ' VertDimCalcs overwrites the shared vertical-dimension arrays. Every layer depth used
        ' below is for this cell only.
        VertDimCalcs(ix, iy)
        ' The thickness sums are reset when cell (1,1) is reached. This depends on DetritalDyn
        ' visiting that cell first each day.
        If ix = 1 And iy = 1 Then
            AGLThicknessSum = 0
            MUCKThicknessSum = 0
        End If
        AGLThicknessSum += AGLvertdim(1) - AGLvertdim(2) 'Thickness calcs for A-Graph

        MUCKThicknessSum += MUCKvertdim(1)

        'Top-of-soil fraction calc.
        If BGLvertdim(2) >= 0 Then
            ' BGLAboveProp is the share of the BG litter layer lying above 0, the MUCK/MSOM boundary.
            ' Example: top 0.1 and bottom -0.1 give 0.1 / 0.2 = 0.5.
            BGLAboveProp = 1
        Else
            BGLAboveProp = BGLvertdim(1) / (BGLvertdim(1) - BGLvertdim(2))
        End If
        If BGLAboveProp > 1 Or BGLAboveProp < 0 Then
            ErrLast = 20
            ErrCount = ErrCount + 1
        End If

        'calc agl and bgl avg litter temps. mfmod10p8.
        Dim AGLFlood As Single
        Dim BGLFlood As Single
        Dim MUCKFlood As Single
        Dim MSOMFlood As Single
        Dim TAGL As Single
        Dim TBGL As Single
        Dim TMUCK As Single
        Dim TMSOM As Single
        ' Each Flood value is the share of a layer below today's water level; that share takes
        ' water temperature and the rest takes air temperature. Example: litter from 0.2 to 0.3
        ' with water at 0.25 gives 0.5, so the surface temperature is halfway between air and
        ' water.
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
        TAGL = (1 - AGLFlood) * TdayAir + (AGLFlood * TdayWater)
        TBGL = (1 - BGLFlood) * TdayAir + (BGLFlood * TdayWater)
        TMUCK = (1 - MUCKFlood) * TdayAir + (MUCKFlood * TdayWater)
        TMSOM = (1 - MSOMFlood) * TdayAir + (MSOMFlood * TdayWater)

        'add litter shading effect on soil temperature during the growing season. mfmod10p14:
        If TeffLitOM = True Then
            If GSeas = True Then
                ' Litter shading lowers the MUCK and MSOM temperatures by TeffLitOMparm per unit
                ' of surface litter C per unit area. This applies only in the growing season.
                TMUCK = TMUCK - TeffLitOMparm * (GCP(ix, iy, 1) / (s ^ 2))
                TMSOM = TMSOM - TeffLitOMparm * (GCP(ix, iy, 1) / (s ^ 2))
            End If
        End If

        Dim TfactAGL As Single
        Dim TfactBGL As Single
        ' The rate multiplier is 1 at 20 degrees and doubles for each 10 degrees, since 0.06931 ×
        ' 10 is about ln 2. Example: 30 degrees gives 2.0 and 10 degrees gives 0.5.
        TfactAGL = Math.Exp(0.06931 * (TAGL - 20))
        TfactBGL = Math.Exp(0.06931 * (TBGL - 20))
        Dim TfactMUCK As Single
        Dim TfactMSOM As Single
        If TeffOM = True Then
            ' With TeffOM off, MUCK and MSOM decay run at their base rate whatever the
            ' temperature.
            TfactMUCK = Math.Exp(0.06931 * (TMUCK - 20))
            TfactMSOM = Math.Exp(0.06931 * (TMSOM - 20))
        Else
            TfactMUCK = 1
            TfactMSOM = 1
        End If

        'CtoN calculations.
        Dim MSOMCNrat As Single
        If GCP(ix, iy, 6) > 0 Then
            MSOMCNrat = GCP(ix, iy, 5) / GCP(ix, iy, 6)
        Else
            MSOMCNrat = 1000
            ErrCount = ErrCount + 1
            ErrLast = 39
        End If

        'calc OM decay of MUCK and MSOM.
        MUCKCdecomp = GCP(ix, iy, 9) * TfactMUCK * (1 - Math.Exp(-kMUCK / 365))
        ' Annual rate constants become daily fractions as 1 - exp(-k / 365). Example: k = 0.365
        ' removes about 0.1% of the pool per day.
        MSOMCdecomp = GCP(ix, iy, 5) * TfactMSOM * (1 - Math.Exp(-kMSOM / 365))
        ' TrailAvgWlvl above 0 means water stands in the MUCK layer. MUCKAnFrac is the flooded share
        ' of its thickness, and decay is blended toward MuckAnmod. Example: half flooded with
        ' MuckAnmod 0.2 gives 0.5 × 0.2 + 0.5 = 0.6 of the aerobic rate.
        If TrailAvgWlvl > 0 Then  'anaerobic effect on MUCK decay when flooded
            MUCKAnFrac = TrailAvgWlvl / MUCKvertdim(1)
            If MUCKAnFrac > 1 Then MUCKAnFrac = 1
            MUCKCdecomp *= MUCKAnFrac * MuckAnmod + (1 - MUCKAnFrac)
        End If
        ' MSOM gets the full anaerobic factor once water reaches the MUCK/MSOM boundary at 0, and
        ' none below MSOMdepth. Example: a trailing level of -0.15 gives MSOMAnFrac = 1 - (-0.15 /
        ' -0.3) = 0.5.
        If TrailAvgWlvl >= 0 Then
            MSOMAnFrac = 1 'Apply complete anaerobic effect to C & N flux in MSOM soil layer.
        Else
            If TrailAvgWlvl > MSOMvertdim(2) Then
                MSOMAnFrac = 1 - (TrailAvgWlvl / MSOMvertdim(2))
            Else
                MSOMAnFrac = 0
            End If
        End If
        MSOMCdecomp *= MSOMAnFrac * MSOMAnmod + (1 - MSOMAnFrac)
        ' MUCK and MSOM lose N at their current pool C:N, so decay does not change either pool's
        ' ratio.
        If GCP(ix, iy, 9) > 0 Then MUCKNmin = MUCKCdecomp * GCP(ix, iy, 10) / GCP(ix, iy, 9) Else MUCKNmin = 0
        If GCP(ix, iy, 5) > 0 Then MSOMNmin = MSOMCdecomp * GCP(ix, iy, 6) / GCP(ix, iy, 5) Else MSOMNmin = 0

        'Litter decay rate from the past year's litterfall, set the day before the growing season.
        If iday = GSstart - 1 Then
            ' kL becomes the litter-C-weighted mean kLit of last year's litterfall in this cell.
            ' It is set the day before the growing season and held for the year. Example: 3 C at
            ' 0.5 and 1 C at 1.0 give 2.5 / 4 = 0.625. A cell that received no litter falls back
            ' to species 1.
            If gckcalcs(ix, iy, 1) > 0 Then
                kL(ix, iy) = gckcalcs(ix, iy, 2) / gckcalcs(ix, iy, 1)
            Else
                kL(ix, iy) = kLit(1)
            End If
        End If
        ' AGL decay uses the AGL temperature; BGL decay uses the BGL temperature. Both
        ' use the cell's single kL.
        AGLqaD = GCP(ix, iy, 1) * TfactAGL * (1 - Math.Exp(-kL(ix, iy) / 365)) 'AGL decay
        BGLqaD = GCP(ix, iy, 7) * TfactBGL * (1 - Math.Exp(-kL(ix, iy) / 365))  'BGL decay

        'Anaerobic effect on AGL litter decomp
        If TrailAvgWlvl > AGLvertdim(2) Then
            ' The decay withheld by flooding is not respired; CLitLossD and its N move from
            ' surface litter into MUCK further down. Example: AGLqaD 1, fully flooded, LitAnmod
            ' 0.3 respires 0.3 and sends 0.7 to MUCK.
            AGLAnFrac = (TrailAvgWlvl - AGLvertdim(2)) / (AGLvertdim(1) - AGLvertdim(2))
            If AGLAnFrac > 1 Then AGLAnFrac = 1
            AGLqaA = AGLqaD * (AGLAnFrac * LitAnmod + (1 - AGLAnFrac))
            CLitLossD = AGLqaD - AGLqaA
            NLitLossD = CLitLossD * GCP(ix, iy, 2) / GCP(ix, iy, 1)
        Else
            AGLqaA = AGLqaD
        End If
        'Anaerobic effect on BGL litter decomp
        If TrailAvgWlvl > BGLvertdim(2) Then
            BGLAnFrac = (TrailAvgWlvl - BGLvertdim(2)) / (BGLvertdim(1) - BGLvertdim(2))
            If BGLAnFrac > 1 Then BGLAnFrac = 1
            BGLqaA = BGLqaD * (BGLAnFrac * LitAnmod + (1 - BGLAnFrac))
            ' For BG litter, the withheld decay is split by BGLAboveProp. The part above 0 goes to MUCK
            ' (AGLmf) and the part below goes to MSOM (BGLmf).
            AGLmf = BGLAboveProp * (BGLqaD - BGLqaA)
            BGLmf = (1 - BGLAboveProp) * (BGLqaD - BGLqaA)
            NAGmf = AGLmf * GCP(ix, iy, 8) / GCP(ix, iy, 7)
            NBGmf = BGLmf * GCP(ix, iy, 8) / GCP(ix, iy, 7)
        Else
            BGLqaA = BGLqaD
        End If
        If NBGmf < 0 Or NAGmf < 0 Then
            ErrLast = 31
            ErrCount = ErrCount + 1
        End If

        'Humification of litter.
        If GCP(ix, iy, 1) / GCP(ix, iy, 2) <= HumifCNrat Then
            ' Humification only happens when litter C:N is at or below HumifCNrat. It removes an
            ' extra GCPhumProp times the decayed C on top of the decay, with N at HumifCNrat.
            ' Example: 1 C decayed, GCPhumProp 0.2, HumifCNrat 20 gives 0.2 C and 0.01 N to MUCK.
            CconP = AGLqaA * GCPhumProp
            NconP = CconP / HumifCNrat
        Else
            CconP = 0
            NconP = 0
        End If
        If GCP(ix, iy, 7) / GCP(ix, iy, 8) <= HumifCNrat Then
            ' BG litter humification is split by BGLAboveProp: the part above 0 goes to MUCK (CconL) and
            ' the part below to MSOM (CconM).
            CconL = BGLqaA * GCPhumProp * BGLAboveProp
            CconM = BGLqaA * GCPhumProp * (1 - BGLAboveProp)
            NconL = CconL / HumifCNrat
            NconM = CconM / HumifCNrat
        Else
            CconL = 0
            NconL = 0
            CconM = 0
            NconM = 0
        End If

        'calc bioturbation on MUCK layers.
        Try
            ' Bioturbation moves MUCK C and N into MSOM at the daily fraction of kBioturb.
            CBioturb = GCP(ix, iy, 9) * (1 - Math.Exp(-kBioturb / 365))
        Catch ex As Exception
            ErrCount = ErrCount + 1
            ErrLast = 41
        End Try
        If GCP(ix, iy, 9) > 0 Then
            Try
                NBioturb = CBioturb * GCP(ix, iy, 10) / GCP(ix, iy, 9)
            Catch ex As Exception
                ErrCount = ErrCount + 1
                ErrLast = 42
            End Try
        Else
            NBioturb = 0
        End If

        'Subtract a unit of lit N for every critical C/N ratio unit of lit C; the excess N is mineralized.
        ExcessLN = GCP(ix, iy, 2) - NconP - (GCP(ix, iy, 1) - AGLqaA - CconP) / LitCritCNRat
        ' Litter keeps one unit of N per LitCritCNRat units of the C left after today's losses;
        ' any N beyond that is mineralized. Example: 100 C and 3 N, 1 C decayed, ratio 40 leaves
        ' 99 / 40 = 2.475 N, so 0.525 is released. ExcessL stays 0 when nothing exceeds.
        If ExcessLN > 0 Then
            ExcessL = ExcessLN
        End If
        ExcessMN = GCP(ix, iy, 8) - NconM - NconL - (GCP(ix, iy, 7) - BGLqaA - CconM - CconL) / LitCritCNRat
        If ExcessMN > 0 Then
            ExcessM = ExcessMN
        End If
        ' Add min checks here mfmod10p8
        GCP(ix, iy, 1) = GCP(ix, iy, 1) - AGLqaA - CconP - CLitLossD
        GCP(ix, iy, 7) = GCP(ix, iy, 7) - BGLqaA - CconL - CconM - AGLmf - BGLmf
        GCP(ix, iy, 2) = GCP(ix, iy, 2) - NconP - NLitLossD

        ' The cap uses the pool after today's humification and flood losses and leaves at least
        ' 0.0001 N in the litter.
        If ExcessL > GCP(ix, iy, 2) Then
            If GCP(ix, iy, 2) > 0.0001 Then
                ExcessL = GCP(ix, iy, 2) - 0.0001
            Else
                ExcessL = 0
            End If
        End If

        GCP(ix, iy, 8) = GCP(ix, iy, 8) - NconM - NconL - NBGmf - NAGmf

        If ExcessM > GCP(ix, iy, 8) Then
            If GCP(ix, iy, 8) > 0.0001 Then
                ExcessM = GCP(ix, iy, 8) - 0.0001
            Else
                ExcessM = 0
            End If
        End If
        GCP(ix, iy, 2) = GCP(ix, iy, 2) - ExcessL
        GCP(ix, iy, 8) = GCP(ix, iy, 8) - ExcessM


        Try
            GCP(ix, iy, 6) = GCP(ix, iy, 6) - MSOMNmin + NconM + NBGmf + NBioturb
        Catch ex As Exception
            ErrCount = ErrCount + 1
            ErrLast = 42
        End Try

        ' All mineralized N from MUCK, MSOM and both litter pools enters this cell's NH4 pool.
        GCP(ix, iy, 3) = GCP(ix, iy, 3) + MUCKNmin + MSOMNmin + ExcessL + ExcessM 'mineralized N to NH4
        ' MSOM gains BG-litter humus, the BGL flood share and bioturbated MUCK. MUCK gains surface
        ' and upper BG humus plus the flood shares.
        GCP(ix, iy, 5) = GCP(ix, iy, 5) - MSOMCdecomp + CconM + BGLmf + CBioturb
        GCP(ix, iy, 9) = GCP(ix, iy, 9) - MUCKCdecomp + CconP + CconL + CLitLossD + AGLmf - CBioturb

        Try
            GCP(ix, iy, 10) = GCP(ix, iy, 10) - MUCKNmin + NconP + NLitLossD + NconL + NAGmf - NBioturb
        Catch ex As Exception
            ErrCount = ErrCount + 1
            ErrLast = 43
        End Try

        'Nitrification in the aerobic layer.
        Dim FracO2 As Single
        ' FracO2 is 1 when the trailing water level is at or below the NH4 layer bottom (AZdepth),
        ' 0 at or above its top, and linear between. Example: top 0.25, bottom -0.05, water 0.1
        ' gives 0.15 / 0.3 = 0.5.
        If TrailAvgWlvl >= NH4vertdim(1) Then
            FracO2 = 0
        Else
            If TrailAvgWlvl <= NH4vertdim(2) Then
                FracO2 = 1
            Else
                FracO2 = (NH4vertdim(1) - TrailAvgWlvl) / (NH4vertdim(1) - NH4vertdim(2))
            End If
        End If

        Dim Nitrif As Single
        ' No nitrification when the MUCK temperature is below 0. The daily amount is capped at the
        ' NH4 pool, which NitrifParm's clamp to 0..1 normally ensures anyway.
        If TMUCK < 0 Then
            Nitrif = 0
        Else
            Nitrif = TfactMUCK * FracO2 * NitrifParm * GCP(ix, iy, 3)
        End If

        If Nitrif > GCP(ix, iy, 3) Then Nitrif = GCP(ix, iy, 3)
        GCP(ix, iy, 3) = GCP(ix, iy, 3) - Nitrif
        GCP(ix, iy, 4) = GCP(ix, iy, 4) + Nitrif 'move Nitrif to NO3 pool in GCP Array

        'Denitrification in the anaerobic layer:
        Dim FracAnaerNDtr As Single
        ' Denitrification uses the opposite fraction over the NO3 layer, from the MUCK top down to
        ' AZdepth.
        If TrailAvgWlvl >= NO3vertdim(1) Then
            FracAnaerNDtr = 1
        Else
            If TrailAvgWlvl <= NO3vertdim(2) Then
                FracAnaerNDtr = 0
            Else
                FracAnaerNDtr = (TrailAvgWlvl - NO3vertdim(2)) / (NO3vertdim(1) - NO3vertdim(2))
            End If
        End If
        Dim NactiveAnaer As Single
        ' Today's decay C per unit area is compared with the daily share of HetRespBench. Example:
        ' HetRespBench 365 and 0.5 C decayed per unit area give a factor of 0.5.
        NactiveAnaer = (MUCKCdecomp + MSOMCdecomp + BGLqaA) / s ^ 2 / (HetRespBench / 365)
        Dim NDtr As Single
        ' No denitrification below 4 degrees MUCK temperature. Denitrified N leaves the system,
        ' and DetritalDyn debits it from EcosNinout.
        If TMUCK < 4 Then
            NDtr = 0
        Else
            'DntrParm is the only denitrification calib param in model.
            NDtr = NactiveAnaer * FracAnaerNDtr * DntrParm * GCP(ix, iy, 4)
        End If
        If NDtr > GCP(ix, iy, 4) Then NDtr = GCP(ix, iy, 4)
        GCP(ix, iy, 4) = GCP(ix, iy, 4) - NDtr
        ' The range checks in GCPEcheck run before the daily tallies, so small negative pools are
        ' zeroed but the tallies still use the unclamped fluxes.
        GCPEcheck(ix, iy)
        If AGLAnFrac < 0 Or AGLAnFrac > 1 Then
            ErrCount = ErrCount + 1
            ErrLast = 19
        End If
        If BGLAnFrac < 0 Or BGLAnFrac > 1 Then
            ErrCount = ErrCount + 1
            ErrLast = 19
        End If
        If MUCKAnFrac < 0 Or MUCKAnFrac > 1 Then
            ErrCount = ErrCount + 1
            ErrLast = 19
        End If
        If MSOMAnFrac < 0 Or MSOMAnFrac > 1 Then
            ErrCount = ErrCount + 1
            ErrLast = 19
        End If
        If AGLqaA < 0 Or BGLqaA < 0 Or MSOMCdecomp < 0 Or MUCKCdecomp < 0 Then
            ErrCount = ErrCount + 1
            ErrLast = 19
        End If
        If FracO2 < 0 Or FracO2 > 1 Or FracAnaerNDtr < 0 Or FracAnaerNDtr > 1 Then
            ErrCount = ErrCount + 1
            ErrLast = 46
        End If
        If AGLFlood < 0 Or AGLFlood > 1 Or BGLFlood < 0 Or BGLFlood > 1 Then
            ErrCount = ErrCount + 1
            ErrLast = 47
        End If
        If MUCKFlood < 0 Or MUCKFlood > 1 Or MSOMFlood < 0 Or MSOMFlood > 1 Then
            ErrCount = ErrCount + 1
            ErrLast = 47
        End If

        'add daily tallies to ecosystem-wide bulk vars:
        LitNminGCPDay += (ExcessL + ExcessM) / GridArea
        MSOMNminGCPDay += MSOMNmin / GridArea
        MUCKNminGCPDay += MUCKNmin / GridArea
        NitrifDay += Nitrif / GridArea
        NDntrDay += NDtr / GridArea
        CtoMSOMDay += CconM / GridArea
        CtoMUCKDay += (CconP + CconL) / GridArea
        ' Heterotrophic respiration counts only the decayed amounts. Humified C and flood-withheld
        ' C stay in the system.
        CHetRespDay += (MUCKCdecomp + MSOMCdecomp + AGLqaA + BGLqaA) / GridArea

    End Sub

    '*** GCP Error Check Sub
    Private Sub GCPEcheck(ByVal ix As Short, ByVal iy As Short)

        'mfmod10p14: assume negligible neg error.
        'Pools slightly below zero are set to zero; larger negative values are logged as errors.

        If GCP(ix, iy, 1) < 0 Then
            ' Pools slightly below zero are zeroed silently. Error codes 21 to 30 match pools 1 to
            ' 10.
            If GCP(ix, iy, 1) < -0.00001 Then
                ErrCount = ErrCount + 1
                ErrLast = 21
            End If
            GCP(ix, iy, 1) = 0
        End If
        If GCP(ix, iy, 2) < 0 Then
            If GCP(ix, iy, 2) < -0.00001 Then
                ErrCount = ErrCount + 1
                ErrLast = 22
            End If
            GCP(ix, iy, 2) = 0
        End If
        If GCP(ix, iy, 3) < 0 Then
            If GCP(ix, iy, 3) < -0.00001 Then
                ErrCount = ErrCount + 1
                ErrLast = 23
            End If
            GCP(ix, iy, 3) = 0
        End If
        If GCP(ix, iy, 4) < 0 Then
            If GCP(ix, iy, 4) < -0.00001 Then
                ErrCount = ErrCount + 1
                ErrLast = 24
            End If
            GCP(ix, iy, 4) = 0
        End If
        If GCP(ix, iy, 5) < 0 Then
            If GCP(ix, iy, 5) < -0.00001 Then
                ErrCount = ErrCount + 1
                ErrLast = 25
            End If
            GCP(ix, iy, 5) = 0
        End If
        If GCP(ix, iy, 6) < 0 Then
            If GCP(ix, iy, 6) < -0.00001 Then
                ErrCount = ErrCount + 1
                ErrLast = 26
            End If
            GCP(ix, iy, 6) = 0
        End If
        If GCP(ix, iy, 7) < 0 Then
            If GCP(ix, iy, 7) < -0.00001 Then
                ErrCount = ErrCount + 1
                ErrLast = 27
            End If
            GCP(ix, iy, 7) = 0
        End If
        If GCP(ix, iy, 8) < 0 Then
            If GCP(ix, iy, 8) < -0.00001 Then
                ErrCount = ErrCount + 1
                ErrLast = 28
            End If
            GCP(ix, iy, 8) = 0
        End If
        If GCP(ix, iy, 9) < 0 Then
            If GCP(ix, iy, 9) < -0.00001 Then
                ErrCount = ErrCount + 1
                ErrLast = 29
            End If
            GCP(ix, iy, 9) = 0
        End If
        If GCP(ix, iy, 10) < 0 Then
            If GCP(ix, iy, 10) < -0.00001 Then
                ErrCount = ErrCount + 1
                ErrLast = 30
            End If
            GCP(ix, iy, 10) = 0
        End If

    End Sub

    '***  End of Detrital Dyn subs.

    '*** Calculate Water Level Changes 
    Private Sub WaterLvlCalc(ByVal iyr As Short, ByVal iday As Short)
        'MFM pvr4-5, mfmod10p13.

        '*** Store today's and the last 4 days' water levels to calculate the trailing avg.

        Dim SumWlvl As Single
        Dim i As Short

        'Rearrange array to store waterlvls of preceding 5 days, and find trailing avg
        i = 4
        ' Slot 1 holds today and slot 5 holds the level four days ago. The trailing average
        ' therefore includes today.
        Do
            WaterlvlLast5days(i + 1) = WaterlvlLast5days(i)
            i = i - 1
        Loop Until i < 1
        WaterlvlLast5days(1) = Waterlvl(iyr, iday)

        ' The buffer is not reset between runs. The first four days of year 1 return 0 so a run
        ' never averages in the previous run's levels.
        If iyr = 1 And iday < 5 Then
            TrailAvgWlvl = 0
        Else
            SumWlvl = 0
            For ip = 1 To 5
                SumWlvl = SumWlvl + WaterlvlLast5days(ip)
            Next ip
            TrailAvgWlvl = SumWlvl / 5
        End If

    End Sub

    '*** Early-Stage Flooding Mortality 
    Private Sub FloodingMortality(ByVal iyr As Short, ByVal iday As Short)

        'MFM pvr4-5, mfmod10p13.

        Dim iloc As Short
        Dim jloc As Short
        Dim ramAGHgt As Single

        'Early flood mortality check and event if ramet underwater > critical period
        For ispp = 1 To 5
            For iind = 1 To iindmax(ispp)
                If PIP(ispp, iind, 1) > 0 Then
                    ' The stem's top is height plus MUCK thickness, on the same scale as the water
                    ' level. This overwrites the shared vertical arrays with this ramet's cell.
                    iloc = Int(pil(ispp, iind, 1) / s) + 1
                    jloc = Int(pil(ispp, iind, 2) / s) + 1
                    VertDimCalcs(iloc, jloc)  'to get MUCK vert depth, needed for next line. mfmod10p13.
                    ramAGHgt = Phgt(ispp, iind) + MUCKvertdim(1)
                    '*** Compare whether AG stem is fully underwater, if so tally consecutive submerge time counter.
                    If ramAGHgt <= Waterlvl(iyr, iday) Then
                        ' Counts consecutive submerged days using today's level, not the trailing
                        ' mean. Emerging resets the count, and YearInit clears it each year.
                        Pdsubmerged(ispp, iind) += 1
                        LFASpp(ispp, 7) += 1  'mfmod10p15.
                    Else
                        Pdsubmerged(ispp, iind) = 0
                    End If

                    'Remove ramet AG bio if counter reaches the species' limit.
                    If Pdsubmerged(ispp, iind) >= FloodMortDays(ispp) Then
                        ' Only the stem dies; the rhizome and slot remain. Example: FloodMortDays
                        ' 3 kills on the third consecutive submerged check.
                        AGMortality(ispp, iind)
                        LFASpp(ispp, 8) += 1  'mfmod10p15.
                    End If
                End If

            Next iind
        Next ispp

    End Sub


    '*** Later long-term flooding mortality:
    'MFM pvr4-5, mfmod10p13.
    Private Sub FloodingMortality2(ByVal iyr As Short, ByVal iday As Short)
        'Simple model of stand dieback under long-term deep flooding.
        'Count consecutive days with water level at or above 1.2 m; after 730 days all plants die.
        'The effect is species-independent.

        If Waterlvl(iyr, iday) >= 1.2 Then
            ' The tally runs across year boundaries and is only reset by RunInit or a day below
            ' 1.2.
            LTfloodtally += 1
        Else
            LTfloodtally = 0
        End If

        ' After 730 consecutive days, every day that stays flooded kills all stems and rhizomes,
        ' including any new ones.
        If LTfloodtally >= 730 Then
            For ispp = 1 To 5
                For iind = 1 To iindmax(ispp)
                    If PIP(ispp, iind, 1) > 0 Then
                        AGMortality(ispp, iind)
                        LFASpp(ispp, 8) += 1
                    End If

                    'Belowground mortality as well.
                    If PIP(ispp, iind, 3) > 0 Then
                        BGMortality(ispp, iind)
                    End If
                Next iind
            Next ispp 'time-spec stand dieback mort											
        End If

    End Sub

    '*******************************************************************************************
    '***  Detrital Dynamics Series of Subroutines
    '*** Detrital Export.  Export a share of surface litter C and N from each grid cell. 
    Private Sub DetritalExport()

        Dim CPexpcons As Single
        Dim NPexpcons As Single
        Dim TotalCExp As Single
        Dim TotalNExp As Single

        '*** Initialize export sums to 0 in order to sum over the cell grid
        TotalCExp = 0
        TotalNExp = 0

        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax
                ' DetExpProp is an annual share applied as a daily fraction of the current pool,
                ' e.g. 0.365 removes 0.1% per day. Exported C and N leave the system.
                CPexpcons = GCP(ix, iy, 1) * DetExpProp / 365 'positive
                NPexpcons = GCP(ix, iy, 2) * DetExpProp / 365
                GCP(ix, iy, 1) = GCP(ix, iy, 1) - CPexpcons
                GCP(ix, iy, 2) = GCP(ix, iy, 2) - NPexpcons

                TotalCExp = TotalCExp + CPexpcons  'Must be positive
                TotalNExp = TotalNExp + NPexpcons
            Next iy
        Next ix
        CdetExpYr = CdetExpYr + TotalCExp / GridArea
        NdetexpYr = NdetexpYr + TotalNExp / GridArea

        'checking mass balance of C & N for whole simulation
        EcosCinout = EcosCinout - TotalCExp
        EcosNinout = EcosNinout - TotalNExp

    End Sub

    '*******************************************************************************************
    '***  Print Subroutines:

    Private Sub Printout(ByVal iinsubset As Short, ByVal irun As Short, ByVal iyr As Short, ByVal iday As Short)
        '*** mfmod10p14: rewrite to streamline and message corrections and improvements.

        Dim ColPrint(99) As Short
        Dim AvgPropBGC(5) As Single
        Dim RGRLgtModAvg(5) As Single

        Dim i As Short

        '*** Assign column placements:
        '   ***first print of comments:
        If irun = 1 And iyr = 1 And iday = 1 And iinsubset = 1 Then
            ' OutputComments slots 3 and 4, 6 and 7, 9 and 10, and 12 and 13 come from the input
            ' files; the labels fill the slots between them.
            OutputComments(1) = "Mondrian model results: date " & DateString & " time " & TimeString
            OutputComments(2) = "*** User comments from the seed input file:"

            OutputComments(5) = "*** User comments from the parameter input file:"
            OutputComments(8) = "*** User comments from the batch input file (large sets of runs only):"
            OutputComments(11) = "*** User comments from the scenario input file:"
            If LargeRunSet = False Then
                OutputComments(9) = "n/a"
                OutputComments(10) = "n/a"
            End If
            OutputComments(14) = ""
            OutputComments(16) = ""
            OutputComments(15) = "This is the master main output file."
            For i = 1 To 16
                PrintLine(11, OutputComments(i))
            Next i
            If PrintSuppress = False Then
                OutputComments(15) = "This output file emphasizes detailed results for species 1, primarily for model testing."
                For i = 1 To 16
                    PrintLine(13, OutputComments(i))
                Next i
                OutputComments(15) = "Genet and ramet info for all individuals with belowground tissue, at end of model run. "
                For i = 1 To 16
                    PrintLine(15, OutputComments(i))
                Next i
                'mfmod10p15.
                OutputComments(15) = "Results of Logical Flow Analysis by Species, each year. "
                For i = 1 To 16
                    PrintLine(16, OutputComments(i))
                Next i
            End If
        End If

        ' TAB column stops: 1, 3, 7, then every 8, e.g. ColPrint(4) = 15 and ColPrint(10) = 63.
        ColPrint(1) = 1
        ColPrint(2) = 3
        ColPrint(3) = 7
        For i = 4 To 99
            ColPrint(i) = 7 + (8 * (i - 3))  'to avoid overlap numbers along column gaps.
        Next

        '*** Then print out of LRS run input variable names, values:
        Dim fileallvars As String
        If LargeRunSet = True Then
            fileallvars = LRParaChangeName(1) & " " & LRParaChangeName(2) & " " & LRParaChangeName(3) & " " & LRParaChangeName(4) _
             & " " & LRParaChangeName(5) & " " & LRParaChangeName(6) & " " & LRParaChangeName(7) & " " & LRParaChangeName(8) & " " _
             & LRParaChangeName(9) & " " & LRParaChangeName(10) & " " & LRParaChangeName(11) & " " & LRParaChangeName(12) & " " _
             & LRParaChangeName(13) & " " & LRParaChangeName(14) & " " & LRParaChangeName(15)
        Else
            fileallvars = "  n/a     n/a     n/a     n/a     n/a     n/a     n/a     n/a     n/a     n/a     n/a     n/a     n/a     n/a     n/a"
        End If

        ' The header is written right before the first data row.
        If irun = 1 And iyr = 1 And iday = 365 And iinsubset = 1 Then
            PrintLine(11, "i yr  density density density density density  ABNPP   ABNPP   ABNPP   ABNPP   ABNPP   ANPP    ANPP    ANPP    ANPP    ANPP    spp1    spp1    spp2    spp2    spp3    spp3    spp4    spp4    spp5    spp5     GCP     GCP     GCP     GCP     GCP     GCP     GCP     GCP     GCP     GCP     GCP     GCP     RNP    Ecos    NH4-N   NO3-N   NH4-N   NO3-N     N       N       N       N       N       N       N     NH4-N   NO3-N    N        N       N       N       C       C       C       C       C       C       C       C       C       C     CBal    NBal    ErrCt  ErrLast sppcomb  iin-   ")
            PrintLine(11, "       spp1    spp2    spp3    spp4    spp5    spp1    spp2    spp3    spp4    spp5    spp1    spp2    spp3    spp4    spp5   PBGCNN   RGRLM  PBGCNN   RGRLM  PBGCNN   RGRLM  PBGCNN   RGRLM  PBGCNN   RGRLM  AGlit C AGlit N AGlit t BGlit C BGlit N BGlit t  MUCK C  MUCK N  MUCK t MSOM C  MSOM N  IN sum    IN     C tot   influx  influx  hydexp  hydexp  detexp min,lit minMUCK minMSOM  nitrif  denitr  trans   uptake  uptake AGlitf  BGlitf  reten,l  reten   ABNPP    NEP   HetResp AGgrow  BGalloc AGlitf  BGlitf  detexp  to MSOM to MUCK                                         subset  " & fileallvars)
            PrintLine(11, "      [n/m2]  [n/m2]  [n/m2]  [n/m2]  [n/m2]  [gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y] [avg]   [avg]   [avg]   [avg]   [avg]   [avg]   [avg]   [avg]   [avg]   [avg]  [gC/m2] [gN/m2]   [m]   [gC/m2] [gN/m2]   [m]   [gC/m2] [gN/m2]   [m]   [gC/m2] [gN/m2] [gN/m2] [gN/m2] [gC/m2] [gN/m2y][gN/m2y][gN/m2y][gN/m2y][gN/m2y][gN/m2y][gN/m2y][gN/m2y][gN/m2y][gN/m2y][gN/m2y][gN/m2y][gN/m2y][gN/m2y][gN/m2y]                [gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y] [g C]   [g N]")
            PrintLine(11, "  === ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= =======")
        End If

        If iday = 365 Then
            For ispp = 1 To 5
                If PropBGCNneedAnnNum(ispp) > 0 Then
                    AvgPropBGC(ispp) = PropBGCNneedAnnTot(ispp) / PropBGCNneedAnnNum(ispp)
                Else
                    AvgPropBGC(ispp) = 0
                End If
                'Calc annual mean LgtMod & RGR. mfmod10p14 new function
                If RGRLgtModNum(ispp) > 0 Then
                    RGRLgtModAvg(ispp) = RGRLgtModSum(ispp) / RGRLgtModNum(ispp)
                Else
                    RGRLgtModAvg(ispp) = 0
                End If
            Next ispp

            Dim NRetLand As Single  'N retention relative to landscape influx
            Dim NRetAll As Single  'N retention relative to total influx, ok even if < 0
            ' Retention against land influx. Example: exports 2 and land influx 8 give 0.75.
            ' Single division by zero does not throw, and the -999 floor also catches -Infinity.
            NRetLand = 1 - ((NH4NhydexpYr + NO3NhydexpYr + NdetexpYr + NDntrYr) / NinfluxLandYr)
            If NRetLand < -999 Then NRetLand = -999  'Make NRetLand readable
            NRetAll = 1 - ((NH4NhydexpYr + NO3NhydexpYr + NdetexpYr + NDntrYr) / (NH4NinfluxYr + NO3NinfluxYr))

            '*** run, year numbers
            Print(11, TAB(ColPrint(1)), Format(irun, "0"))
            Print(11, TAB(ColPrint(2)), Format(iyr, "0"))
            '*** density spp i
            Print(11, TAB(ColPrint(3)), Format(SppRams(1) / GridArea, "0.0"))
            Print(11, TAB(ColPrint(4)), Format(SppRams(2) / GridArea, "0.0"))
            Print(11, TAB(ColPrint(5)), Format(SppRams(3) / GridArea, "0.0"))
            Print(11, TAB(ColPrint(6)), Format(SppRams(4) / GridArea, "0.0"))
            Print(11, TAB(ColPrint(7)), Format(SppRams(5) / GridArea, "0.0"))
            '*** ABNPP spp 1-5
            Print(11, TAB(ColPrint(8)), Format(CNPPYrSpp(1), "0.0"))
            Print(11, TAB(ColPrint(9)), Format(CNPPYrSpp(2), "0.0"))
            Print(11, TAB(ColPrint(10)), Format(CNPPYrSpp(3), "0.0"))
            Print(11, TAB(ColPrint(11)), Format(CNPPYrSpp(4), "0.0"))
            Print(11, TAB(ColPrint(12)), Format(CNPPYrSpp(5), "0.0"))
            '*** ANPP spp 1-5
            Print(11, TAB(ColPrint(13)), Format(CANPPYrSpp(1), "0.0"))
            Print(11, TAB(ColPrint(14)), Format(CANPPYrSpp(2), "0.0"))
            Print(11, TAB(ColPrint(15)), Format(CANPPYrSpp(3), "0.0"))
            Print(11, TAB(ColPrint(16)), Format(CANPPYrSpp(4), "0.0"))
            Print(11, TAB(ColPrint(17)), Format(CANPPYrSpp(5), "0.0"))
            '*** PBGCNN, RGRLM spp 1-5
            Print(11, TAB(ColPrint(18)), Format(AvgPropBGC(1), "0.00"))
            Print(11, TAB(ColPrint(19)), Format(RGRLgtModAvg(1), "0.00"))
            Print(11, TAB(ColPrint(20)), Format(AvgPropBGC(2), "0.00"))
            Print(11, TAB(ColPrint(21)), Format(RGRLgtModAvg(2), "0.00"))
            Print(11, TAB(ColPrint(22)), Format(AvgPropBGC(3), "0.00"))
            Print(11, TAB(ColPrint(23)), Format(RGRLgtModAvg(3), "0.00"))
            Print(11, TAB(ColPrint(24)), Format(AvgPropBGC(4), "0.00"))
            Print(11, TAB(ColPrint(25)), Format(RGRLgtModAvg(4), "0.00"))
            Print(11, TAB(ColPrint(26)), Format(AvgPropBGC(5), "0.00"))
            Print(11, TAB(ColPrint(27)), Format(RGRLgtModAvg(5), "0.00"))
            '*** AG litter C & N, thickness
            Print(11, TAB(ColPrint(28)), Format(GCPAGlitCsum / GridArea, "0.0"))
            Print(11, TAB(ColPrint(29)), Format(GCPAGlitNsum / GridArea, "0.0"))
            ' Thickness columns show the most recently computed cell, not a grid mean.
            Print(11, TAB(ColPrint(30)), Format(AGLvertdim(1) - AGLvertdim(2), "0.000"))
            '*** BG litter C & N, thickness
            Print(11, TAB(ColPrint(31)), Format(GCPBGlitCsum / GridArea, "0.0"))
            Print(11, TAB(ColPrint(32)), Format(GCPBGlitNsum / GridArea, "0.0"))
            Print(11, TAB(ColPrint(33)), Format(BGLvertdim(1) - BGLvertdim(2), "0.000"))
            '*** MUCK C & N, thickness
            Print(11, TAB(ColPrint(34)), Format(GCPMUCKCsum / GridArea, "0.0"))
            Print(11, TAB(ColPrint(35)), Format(GCPMUCKNsum / GridArea, "0.0"))
            Print(11, TAB(ColPrint(36)), Format(MUCKvertdim(1) - MUCKvertdim(2), "0.000"))
            '*** MSOM C & N
            Print(11, TAB(ColPrint(37)), Format(GCPMSOMCsum / GridArea, "0.0"))
            Print(11, TAB(ColPrint(38)), Format(GCPMSOMNsum / GridArea, "0.0"))
            ' inorganic N & C total
            Print(11, TAB(ColPrint(39)), Format(GCPINsum / GridArea, "0.0"))
            Print(11, TAB(ColPrint(40)), Format((RNP(1) + RNP(2)) / GridArea, "0.0"))
            Print(11, TAB(ColPrint(41)), Format(EcosystemC / GridArea, "0.0"))
            '*** NH4 & NO3 influx, hydexp
            Print(11, TAB(ColPrint(42)), Format(NH4NinfluxYr, "0.00"))
            Print(11, TAB(ColPrint(43)), Format(NO3NinfluxYr, "0.00"))
            '***  hyd
            Print(11, TAB(ColPrint(44)), Format(NH4NhydexpYr, "0.00"))
            Print(11, TAB(ColPrint(45)), Format(NO3NhydexpYr, "0.00"))
            Print(11, TAB(ColPrint(46)), Format(NdetexpYr, "0.00"))
            '*** Min lit, MUCK, MSOM
            Print(11, TAB(ColPrint(47)), Format(LitNminYr, "0.00"))
            Print(11, TAB(ColPrint(48)), Format(MUCKNminYr, "0.00"))
            Print(11, TAB(ColPrint(49)), Format(MSOMNminYr, "0.00"))
            '*** Nitrif denitr tran
            Print(11, TAB(ColPrint(50)), Format(NitrifYr, "0.00"))
            Print(11, TAB(ColPrint(51)), Format(NDntrYr, "0.00"))
            Print(11, TAB(ColPrint(52)), Format(NtransYr, "0.00"))
            '*** NH4 NO3 uptake
            Print(11, TAB(ColPrint(53)), Format(NH4NUptakeYr, "0.00"))
            Print(11, TAB(ColPrint(54)), Format(NO3NUptakeYr, "0.00"))
            '*** AGlitfa, BGlitfa
            Print(11, TAB(ColPrint(55)), Format(NAGltrfallYr, "0.00"))
            Print(11, TAB(ColPrint(56)), Format(NBGltrfallYr, "0.00"))
            '*** N retention
            Print(11, TAB(ColPrint(57)), Format(NRetLand, "0.00"))
            Print(11, TAB(ColPrint(58)), Format(NRetAll, "0.00"))
            '*** C tots
            Print(11, TAB(ColPrint(59)), Format(CNPPYr, "0.0"))
            Print(11, TAB(ColPrint(60)), Format(CNEPYr, "0.0"))
            Print(11, TAB(ColPrint(61)), Format(CHetRespYr, "0.0"))
            Print(11, TAB(ColPrint(62)), Format(CAGgrowthYr, "0.0"))
            Print(11, TAB(ColPrint(63)), Format(CBGallocYr, "0.0"))
            Print(11, TAB(ColPrint(64)), Format(CAGltrfallYr, "0.0"))
            Print(11, TAB(ColPrint(65)), Format(CBGltrfallYr, "0.0"))
            Print(11, TAB(ColPrint(66)), Format(CdetExpYr, "0.0"))
            Print(11, TAB(ColPrint(67)), Format(CtoMSOMYr, "0.0"))
            Print(11, TAB(ColPrint(68)), Format(CtoMUCKYr, "0.0"))
            '*** CBalance, NBalance, no. of errors
            Print(11, TAB(ColPrint(69)), Format(Cmassbal, "0"))
            Print(11, TAB(ColPrint(70)), Format(Nmassbal, "0.0"))
            Print(11, TAB(ColPrint(71)), Format(ErrCount, "0"))
            Print(11, TAB(ColPrint(72)), Format(ErrLast, "0"))
            '*** Printout species combination number choice from user
            Print(11, TAB(ColPrint(73)), Format(sppcomb, "0"))
            '*** Printout iinsubset number.
            Print(11, TAB(ColPrint(74)), Format(iinsubset, "0"))
            '*** Print out the changed parameter values of this insubset.
            For i = 1 To 15
                ' Large run sets print the changed values for this subset. Otherwise the array is
                ' all zero.
                Print(11, TAB(ColPrint(74 + i)), LRParaChangeVals(iinsubset, i) & " ")
            Next i
            PrintLine(11, TAB(ColPrint(91)), "")
        End If

        '** Species 1 tallies.
        If PrintSuppress = False Then
            If irun = 1 And iyr = 1 And iday = 365 Then
                PrintLine(13, "i yr       plant sp 1 overall            plant species 1 AG     plant species 1 BG   ")
                PrintLine(13, "      number  C sum   N sum    ABNPP   number  C sum   N sum   number  C sum   N sum")
                PrintLine(13, "              [g C]   [g N]   [gC/m2y]         [g C]   [g N]           [g C]   [g N] ")
                PrintLine(13, "  === ======= ======= ======= ======= ======= ======= ======= ======= ======= =======")
            End If
            If iday = 365 Then
                Print(13, TAB(ColPrint(1)), Format(irun, "0"))
                Print(13, TAB(ColPrint(2)), Format(iyr, "0"))
                Print(13, TAB(ColPrint(3)), Format(SppRams(1), "0"))
                Print(13, TAB(ColPrint(4)), Format(SppCsum(1), "0.0"))
                Print(13, TAB(ColPrint(5)), Format(SppNsum(1), "0.0"))
                Print(13, TAB(ColPrint(6)), Format(CNPPYrSpp(1), "0.0"))
                Print(13, TAB(ColPrint(7)), Format(Sp1AGnumber, "0"))
                Print(13, TAB(ColPrint(8)), Format(Sp1AGCsum, "0.0"))
                Print(13, TAB(ColPrint(9)), Format(Sp1AGNsum, "0.0"))
                Print(13, TAB(ColPrint(10)), Format(Sp1BGnumber, "0"))
                Print(13, TAB(ColPrint(11)), Format(Sp1BGCsum, "0.0"))
                PrintLine(13, TAB(ColPrint(12)), Format(Sp1BGNsum, "0.0"))
            End If
            'End of section to replace old sp1 array collection system with printout in print sub.  mfmod10p9.

            If irun = nStochasticRuns And iyr = Runyears And iday = 365 Then
                ' The individual dump is written only at the end of the last run.
                PrintLine(15, "i yr   day     spp    indiv   genet     veg     age      x       y       x       y       C       N       C       N ")
                PrintLine(15, "              number  number  number   repro    (y)     loc     loc   gridloc gridloc   BG      BG      AG      AG ")
                PrintLine(15, "                                                                                       [g C]   [g N]   [g C]   [g N] ")
                PrintLine(15, "  === ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= =======")
            End If
            'Output format change (Nov 2014) to remove '0' entries.  
            If irun = nStochasticRuns And iyr = Runyears And iday = 365 Then
                For ispp = 1 To 5
                    For iind = 1 To iindmax(ispp)
                        If PIP(ispp, iind, 3) > 0 Or pil(ispp, iind, 1) > 0 Or pil(ispp, iind, 2) > 0 Then
                            Print(15, TAB(ColPrint(1)), Format(irun, "0"))
                            Print(15, TAB(ColPrint(2)), Format(iyr, "0"))
                            Print(15, TAB(ColPrint(3)), Format(iday, "0"))
                            Print(15, TAB(ColPrint(4)), Format(ispp, "0"))
                            Print(15, TAB(ColPrint(5)), Format(iind, "0"))
                            Print(15, TAB(ColPrint(6)), Format(pgr(ispp, iind, 1), "0"))
                            Print(15, TAB(ColPrint(7)), Format(pgr(ispp, iind, 3), "0"))
                            Print(15, TAB(ColPrint(8)), Format(pgr(ispp, iind, 4), "0"))
                            Print(15, TAB(ColPrint(9)), Format(pil(ispp, iind, 1), "0.00"))
                            Print(15, TAB(ColPrint(10)), Format(pil(ispp, iind, 2), "0.00"))
                            Print(15, TAB(ColPrint(11)), Format(Int(pil(ispp, iind, 1) / s) + 1, "0"))
                            Print(15, TAB(ColPrint(12)), Format(Int(pil(ispp, iind, 2) / s) + 1, "0"))
                            ' BG C here includes internode cost.
                            Print(15, TAB(ColPrint(13)), Format(PIP(ispp, iind, 3) + PIP(ispp, iind, 5), "0.000"))
                            Print(15, TAB(ColPrint(14)), Format(PIP(ispp, iind, 4), "0.0000"))
                            Print(15, TAB(ColPrint(15)), Format(PIP(ispp, iind, 1), "0.000"))
                            PrintLine(15, TAB(ColPrint(16)), Format(PIP(ispp, iind, 2), "0.0000"))
                        End If
                    Next iind
                Next ispp
            End If

            'mfmod10p15. Record Logical Flow Analysis counter sets. Print to file by species.
            If irun = 1 And iyr = 1 And iday = 365 Then
                PrintLine(16, "")
                PrintLine(16, " These are counters that represent various aspects of logical flow that can be used")
                PrintLine(16, "to understand the plant physiology, phenology, and competition in the model run.")
                PrintLine(16, " Each counter is incremented every time a condition occurs, for each individual plant")
                PrintLine(16, "each day.  Each counter is zeroed out and restarted at the start of each new year.")
                PrintLine(16, "")
                PrintLine(16, " These counters are defined as follows:")
                PrintLine(16, "1 = uptake N demand was scaled back due to limitation of available inorg N in grid cell.")
                PrintLine(16, "1/ind = counter 1 divided by current number of individuals in the species.")
                PrintLine(16, "")
                PrintLine(16, "2 = there is enough rhiz C, but not enough rhiz N, to est an AG stem without parental subsidy.")
                PrintLine(16, "2/ind = counter 2 divided by current number of individuals in the species.")
                PrintLine(16, "")
                PrintLine(16, "3 = there is enough rhiz N, but not enough rhiz C, to est an AG stem without parental subsidy.")
                PrintLine(16, "3/ind = counter 3 divided by current number of individuals in the species.")
                PrintLine(16, "")
                PrintLine(16, "4 = there is both enough rhiz C and N at same time to estab AG stem, with or without parental subsidy.")
                PrintLine(16, "      (i.e. total number of new aboveground stems created.)")
                PrintLine(16, "4/ind = counter 4 divided by current number of individuals in the species.")
                PrintLine(16, "")
                PrintLine(16, "5 = aboveground growth limited becuase not enough N is in belowground part to send up.")
                PrintLine(16, "5/ind = counter 5 divided by current number of individuals in the species.")
                PrintLine(16, "")
                PrintLine(16, "6 = (not currently used).")
                PrintLine(16, "6/ind = (not currently used).")
                PrintLine(16, "")
                PrintLine(16, "7 = number of individual-days that a living aboveground stem was completely submerged.")
                PrintLine(16, "7/ind = counter 7 divided by current number of individuals in the species.")
                PrintLine(16, "")
                PrintLine(16, "8 = number of times an individual living stem was killed because it was submerged too long.")
                PrintLine(16, "8/ind = counter 8 divided by current number of individuals in the species.")
                PrintLine(16, "")
                PrintLine(16, "9 = number of times a first new daughter rhizome node was created by a terminal node.")
                PrintLine(16, "9/ind = counter 9 divided by current number of individuals in the species.")
                PrintLine(16, "")
                PrintLine(16, "10 = number of times a new terminal branch and daughter rhizome node were created by a terminal node.")
                PrintLine(16, "10/ind = counter 10 divided by current number of individuals in the species.")
                PrintLine(16, "")
                PrintLine(16, "11 = number of times a new lateral branch and daughter rhizome node were created by a non-terminal node.")
                PrintLine(16, "11/ind = counter 11 divided by current number of individuals in the species.")
                PrintLine(16, "")
                PrintLine(16, "i yr  species    LFA counter by species, counter results: ")
                PrintLine(16, "                 1     1/ind     2     2/ind     3     3/ind     4     4/ind     5     5/ind     6     6/ind     7     7/ind     8     8/ind     9     9/ind    10     10/ind   11     11/ind")
                PrintLine(16, "  === ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= =======")
            End If

            If iday = 365 Then
                For ispp = 1 To 5
                    Print(16, TAB(ColPrint(1)), Format(irun, "0"))
                    Print(16, TAB(ColPrint(2)), Format(iyr, "0"))
                    Print(16, TAB(ColPrint(3)), Format(ispp, "0"))
                    ' Rates are per living ramet. A species with none still ends its row with an
                    ' empty PrintLine.
                    If SppRams(ispp) > 0 Then
                        Print(16, TAB(ColPrint(4)), Format(LFASpp(ispp, 1), "0"))
                        Print(16, TAB(ColPrint(5)), Format(LFASpp(ispp, 1) / SppRams(ispp), "0.0"))
                        Print(16, TAB(ColPrint(6)), Format(LFASpp(ispp, 2), "0"))
                        Print(16, TAB(ColPrint(7)), Format(LFASpp(ispp, 2) / SppRams(ispp), "0.0"))
                        Print(16, TAB(ColPrint(8)), Format(LFASpp(ispp, 3), "0"))
                        Print(16, TAB(ColPrint(9)), Format(LFASpp(ispp, 3) / SppRams(ispp), "0.0"))
                        Print(16, TAB(ColPrint(10)), Format(LFASpp(ispp, 4), "0"))
                        Print(16, TAB(ColPrint(11)), Format(LFASpp(ispp, 4) / SppRams(ispp), "0.0"))
                        Print(16, TAB(ColPrint(12)), Format(LFASpp(ispp, 5), "0"))
                        Print(16, TAB(ColPrint(13)), Format(LFASpp(ispp, 5) / SppRams(ispp), "0.0"))
                        Print(16, TAB(ColPrint(14)), Format(LFASpp(ispp, 6), "0"))
                        Print(16, TAB(ColPrint(15)), Format(LFASpp(ispp, 6) / SppRams(ispp), "0.00"))
                        Print(16, TAB(ColPrint(16)), Format(LFASpp(ispp, 7), "0"))
                        Print(16, TAB(ColPrint(17)), Format(LFASpp(ispp, 7) / SppRams(ispp), "0.00"))
                        Print(16, TAB(ColPrint(18)), Format(LFASpp(ispp, 8), "0"))
                        Print(16, TAB(ColPrint(19)), Format(LFASpp(ispp, 8) / SppRams(ispp), "0.00"))
                        Print(16, TAB(ColPrint(20)), Format(LFASpp(ispp, 9), "0"))
                        Print(16, TAB(ColPrint(21)), Format(LFASpp(ispp, 9) / SppRams(ispp), "0.00"))
                        Print(16, TAB(ColPrint(22)), Format(LFASpp(ispp, 10), "0"))
                        Print(16, TAB(ColPrint(23)), Format(LFASpp(ispp, 10) / SppRams(ispp), "0.00"))
                        Print(16, TAB(ColPrint(24)), Format(LFASpp(ispp, 11), "0"))
                        PrintLine(16, TAB(ColPrint(25)), Format(LFASpp(ispp, 11) / SppRams(ispp), "0.00"))
                    Else
                        PrintLine(16, "")
                    End If
                Next ispp
            End If
        End If

    End Sub

    '*** Output Sums 
    Private Sub Sums()
        'Place logical statements for summations in designated sections
        Dim ispp As Short
        ' Sums runs daily after DayEndCalcs so day-365 printing sees current totals.
        Dim iind As Short

        'mfmod10p12 reorder with new var PIPsum as universal total from live AG and BG plant pools.

        'Total AG, BG, and total plant C sum
        PIPCsum = 0
        PIPNsum = 0
        For ispp = 1 To 5
            SppRams(ispp) = 0
            SppCsum(ispp) = 0
            SppNsum(ispp) = 0
            For iind = 1 To iindmax(ispp)
                ' Only ramets with BG C count as individuals, and their AG C is included with
                ' them.
                If PIP(ispp, iind, 3) > 0 Then 'mfmod10p15
                    SppRams(ispp) += 1
                    SppCsum(ispp) = SppCsum(ispp) + PIP(ispp, iind, 1) + PIP(ispp, iind, 3) + PIP(ispp, iind, 5)
                    SppNsum(ispp) = SppNsum(ispp) + PIP(ispp, iind, 2) + PIP(ispp, iind, 4)
                End If
            Next iind
            PIPCsum = PIPCsum + SppCsum(ispp)
            PIPNsum = PIPNsum + SppNsum(ispp)
        Next ispp

        'species 1 detail sums
        ispp = 1
        Sp1AGCsum = 0
        Sp1AGNsum = 0
        Sp1BGCsum = 0
        Sp1BGNsum = 0
        Sp1AGnumber = 0
        Sp1BGnumber = 0
        For iind = 1 To iindmax(ispp)
            Sp1AGCsum = Sp1AGCsum + PIP(ispp, iind, 1)
            If PIP(ispp, iind, 1) > 0 Then Sp1AGnumber = Sp1AGnumber + 1
            Sp1AGNsum = Sp1AGNsum + PIP(ispp, iind, 2)
            Sp1BGCsum = Sp1BGCsum + PIP(ispp, iind, 3) + PIP(ispp, iind, 5)
            If PIP(ispp, iind, 3) > 0 Then Sp1BGnumber = Sp1BGnumber + 1
            Sp1BGNsum = Sp1BGNsum + PIP(ispp, iind, 4)
        Next iind

        GCPAGlitCsum = 0
        GCPAGlitNsum = 0
        GCPBGlitCsum = 0
        GCPBGlitNsum = 0
        GCPINsum = 0
        GCPMUCKCsum = 0
        GCPMUCKNsum = 0
        GCPMSOMCsum = 0
        GCPMSOMNsum = 0

        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax
                GCPAGlitCsum = GCPAGlitCsum + GCP(ix, iy, 1)
                GCPAGlitNsum = GCPAGlitNsum + GCP(ix, iy, 2)
                GCPBGlitCsum = GCPBGlitCsum + GCP(ix, iy, 7)
                GCPBGlitNsum = GCPBGlitNsum + GCP(ix, iy, 8)
                GCPINsum = GCPINsum + GCP(ix, iy, 3) + GCP(ix, iy, 4)
                GCPMUCKCsum = GCPMUCKCsum + GCP(ix, iy, 9)
                GCPMUCKNsum = GCPMUCKNsum + GCP(ix, iy, 10)
                GCPMSOMCsum = GCPMSOMCsum + GCP(ix, iy, 5)
                GCPMSOMNsum = GCPMSOMNsum + GCP(ix, iy, 6)
            Next iy
        Next ix
    End Sub


End Module

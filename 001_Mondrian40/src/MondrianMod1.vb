Partial Module MondrianMod1

    ' === Module declarations ===
    Private Const maxyrs As Short = 100 ' Max number of years run durations in each set of model runs
    Public maxindivs As Short           ' Max number of ramets (individuals) in each individual sppsum matrix
    Public maxgenets As Short           ' Max number of genets per species during a full model run
    Public ncells As Short              ' Number of cells with GCP tracked in the grid
    Public s As Single                  ' x,y dimension of grid cells for GCP tracking [m]
    Public GridixMax As Short           ' Maximum value for x in grid coordinates; varies from 1 to GridixMax
    Public GridiyMax As Short           ' Maximum value for y in grid coordinates; varies from 1 to GridiyMax
    Public GridArea As Single           ' Model area = (GridixMax*s)*(GridiyMax*s) [m2]
    Private EcosystemC As Single        ' Total ecosystem C mass [g C]
    Private EcosCinout As Single        ' Net C added to and removed from the ecosystem, for mass balance checks [g C]
    Private EcosystemN As Single        ' Total ecosystem N mass [g N]
    Private EcosNinout As Single        ' Net N added to and removed from the ecosystem, for mass balance checks [g N]
    Private Cmassbal As Single          ' C mass balance [g C]
    Private Nmassbal As Single          ' N mass balance [g N]
    Private Sp1AGCsum As Single         ' Species 1 aboveground C sum [g C]
    Private Sp1AGNsum As Single         ' Species 1 aboveground N sum [g N]
    Private Sp1BGCsum As Single         ' Species 1 belowground C sum [g C]
    Private Sp1BGNsum As Single         ' Species 1 belowground N sum [g N]
    Private Sp1AGnumber As Single       ' Number of species 1 individuals with live AG tissue
    Private Sp1BGnumber As Single       ' Number of species 1 individuals with live BG tissue
    Public CIDistCostParm As Single     ' A parameter in cidist mass and N cost
    Public BGpersist As Short           ' Number of years that belowground tissue can survive with dead AG tissue
    Private LgtCompPrintDay As Short    ' Day of year that light competition printing starts
    Private LTflooddepth As Single      ' Long-term flooding depth [m]
    Private RNPINexprop As Single       ' Proportion of RNP mineral N that flows out from the system
    Private DetExpProp As Single        ' Proportion of GCP litter detritus that flows out from the system
    Private kMSOM As Single             ' MSOM decomp rate constant
    Private kMUCK As Single             ' MUCK decomp rate constant
    Private LitAnmod As Single          ' Litter anisotropy modifier
    Private MuckAnmod As Single         ' Muck anisotropy modifier
    Private MSOMAnmod As Single         ' MSOM anisotropy modifier
    Private kBioturb As Single          ' Bioturbation rate
    Private GCPhumProp As Single        ' Proportion of GCP litter detritus that is humified
    Private LitCritCNRat As Single      ' Lit critical C:N ratio [gC/gN]
    Private HumifCNrat As Single        ' Value of GCP litter C:N ratio below which humification occurs [gC/gN]
    Private TeffLitOMparm As Single     ' T effect litter-OM parameter value
    Private bdAGL As Single             ' AboveGround Litter bulk density [g/cm3]
    Private bdBGL As Single             ' BelowGround Litter bulk density [g/cm3]
    Private bdMUCK As Single            ' MUCK bulk density [g/cm3]
    Private bdMSOM As Single            ' MSOM bulk density [g/cm3]
    Private cconcMUCK As Single         ' C concentration in the MUCK layer
    Private cconcMSOM As Single         ' C concentration in the MSOM layer
    Private cconcTissue As Single       ' Carbon concentration in plant tissue
    Private AGLThicknessSum As Single   ' Sum of AG litter thickness over all grid cells [m]
    Private AGLThicknessAvg As Single   ' Average AG litter thickness [m]
    Private MUCKThicknessSum As Single  ' Sum of MUCK thickness over all grid cells [m]
    Private MUCKThicknessAvg As Single  ' Average MUCK thickness [m]
    Private BGLspread As Single         ' The spread of BG litter, when mud SOM is not present [m]
    Private MSOMdepth As Single         ' Height of the MSOM peat layer above base layer, continuous in model [m]
    Private TrailAvgWlvl As Single      ' Trailing 5-day average water level [m]
    Public Baseyear As Short            ' Base year for beginning scenario input data [yr]
    Public Runyears As Short            ' Years in each run
    Private NinputLandMult As Single    ' Factor used to multiply the N input value [-]
    Private NinputPpt As Single         ' N input as rainfall [gN/m2 of doc surface/yr]
    Private TambAnnAvgStart As Single   ' Starting average annual Tamb [deg C]
    Private TambAnnAvgEnd As Single     ' Ending average annual Tamb [deg C]
    Private TambMaxDev As Single        ' Maximum deviation from annual avg Tamb using a cosine curve [deg C]
    Private GSstart As Short            ' Day of the year that the GS starts
    Private GSend As Short              ' Day of the year that the GS ends

    Private BioCutStartYr As Short                  ' Start year of experimental biomass cutting treatments [year]
    Private BioCutEndYr As Short                    ' End year of experimental biomass cutting treatments [year]
    Private BioCutHeight As Single                  ' Height above mud SOM that biomass is cut [m]
    Private BioCut As Boolean                       ' Indicates if biomass cut occurs now
    Private BioCutRemoval As Short                  ' Fate of clipped mass: 1 = remove, 0 = add to GCP
    Private HbcideStartYr As Short                  ' Start year of experimental herbicide treatments [year]
    Private HbcideEndYr As Short                    ' End year of experimental herbicide treatments [year]
    Private HbcidePen As Single                     ' Height range of live aboveground tissue that gets killed [m]
    Private Hbcide As Boolean                       ' Indicates if herbicide treatment now
    Private BurnTrStartYr As Short                  ' Start year of experimental biomass burning treatments [year]
    Private BurnTrEndYr As Short                    ' End year of experimental biomass burning treatments [year]
    Private BurnTrLitSev As Single                  ' Burn severity for standing litter: proportional height of AG standing litter that is removed in a fire [fraction]
    Private BurnTrNVol As Single                    ' Proportion of N in aboveground biomass that is volatile and moves to the RNP pool [prop]
    Private BurnTrLiveEff As Single                 ' Fire burn efficiency for green biomass: 0 = no live veg. is killed [0 to 1]
    Private BurnTr As Boolean                       ' Indicates if a burn treatment is happening today
    Private BurnTrHeight As Single                  ' Height of mass to be burned during treatment, in AG green plants and
    ' standing dead plant material; equals average depth of AG litter - BurnTrLitSev * average depth of AG litter. [m]

    Public nStochasticRuns As Short                 ' Number of replicate runs that should be done in a stochastic ensemble
    Public LargeRunSet As Boolean                   ' True if this is a batch set of runs
    Public ninsubset As Short                       ' Number of parameter sets to run in a set of large runs [-]
    Private sppcomb As Short                        ' Species combination index for the large run set (batch) being done [-]
    Public Printvars As Short                       ' Output file verbose options [-]
    Public PrintSuppress As Boolean                 ' Variable to suppress output files
    Public Graphvars As Short                       ' Master index switch for each graph (0 = off; 1 = plot in background) [-]
    Public GraphBackColor As Short                  ' Graph background option; 1 = black bkgnd (default), 2 = white bkgnd [-]
    Public outfile11 As String                      ' Master output file
    Public outfile12 As String                      ' Batch summary output file
    Public outfile13 As String                      ' Species 1 detailed results output file
    Public outfile14 As String                      ' Intermittent BGL accumulation results
    Public outfile15 As String                      ' Genet, ramet and age info for all individuals with BG
    Public outfile16 As String                      ' Counters of LFA conditions, by species, each model yr
    Public parafile As String                       ' Parameter master input file [-]
    Public seedfile As String                       ' Model run seeds file [-]
    Public scenariofile As String                   ' input data for Water levels, N loads [-]
    Public batchfile As String                      ' Batch run input file [-]
    Public outputfolder As String                   ' Output file folder directory [-]
    Private nLRParaChangVars As Short               ' Number of parameters that are changed in a batch set of runs [-]

    Public PlantDistrOpt As Short                   ' Option chosen for initial plant distribution on grid: Option 1 =
    ' design (manual); Option 2 = random placement.
    Private PIPCsum As Single                       ' Total plant individual pool total C mass [g C]
    Private PIPNsum As Single                       ' Total plant individual pool total N mass [g N]

    Private GCPAGlitCsum As Single                  ' GCP aboveground litter C total [g C]
    Private GCPAGlitNsum As Single                  ' GCP aboveground litter N total [g N]
    Private GCPBGlitCsum As Single                  ' GCP belowground litter C total [g C]
    Private GCPBGlitNsum As Single                  ' GCP belowground litter N total [g N]
    Private GCPINsum As Single                      ' GCP inorganic N (dissolved available nutrients) total [g N]
    Private GCPMUCKCsum As Single                   ' GCP MUCK C total [g C]
    Private GCPMUCKNsum As Single                   ' GCP MUCK N total [g N]
    Private GCPMSOMCsum As Single                   ' GCP MSOM C total [g C]
    Private GCPMSOMNsum As Single                   ' GCP MSOM N total [g N]
    Private LitNminGCPDay As Single                 ' N mineralized from litter; goes into GCP [g N/m2]
    Private MSOMNminGCPDay As Single                ' N mineralized from MSOM; goes into GCP [g N/m2 / day]
    Private MUCKNminGCPDay As Single                ' N mineralized from MUCK; goes into GCP [g N/m2 / day]
    Private CtoMSOMDay As Single                    ' Daily litter Carbon transfer to the MSOM layer [g C/m2/d]
    Private CtoMUCKDay As Single                    ' Daily litter Carbon transfer to the MUCK layer [g C/m2/d]
    Private CHetRespDay As Single                   ' Daily heterotrophic respiration value [g C/m2/d]

    'Declaration of error tracking parameters:
    Private ErrCount As Integer                     ' Total count of errors that exceed reasonable error bounds [integer]
    Private ErrLast As Short                        ' Most recent error that exceeded reasonable error bounds [integer]
    Private firstErr13 As Boolean                   ' First pass through the error 13 generator routine [T/F]

    'Year-by-year parameters that will later sum up annually.
    Private LTfloodtally As Short                   ' Tally of the number of consecutive days that a high water level
    ' has persisted [d]
    Private NtransYr As Single                      ' N transferred sum for the year [gN/m2]
    Private NhydexpYr As Single                     ' Hydrologic export of N sum for the year [gN/m2]
    Private NUptakeYr As Single                     ' Total uptake from N available in the GCP pool [gN/m2]
    Private NinfluxYr As Single                     ' N influx sum for the year, including N input both from land and
    ' pptn N [gN/m2]
    Private NinfluxLandYr As Single                 ' N influx sum for the year, from input of N from land runoff only [gN/m2]
    Private NdetexpYr As Single                     ' N exported sum for the year, that is in detrital forms [gN/m2]
    Private NAGltrfallYr As Single                  ' All-plant AG litter N transferred from live to GCP pool [gN/m2]
    Private NBGltrfallYr As Single                  ' All-plant BG litter N transferred from live to GCP pool [gN/m2]
    Private NAGltrfallDay As Single                 ' All-plant AG litter N transferred from live to GCP pool [gN/m2/d]
    Private NBGLtrfallDay As Single                 ' All-plant BG litter N transferred from live to GCP pool [gN/m2/d]
    Private LitNminYr As Single                     ' N mineralized from litter that goes into the GCP pool [gN/m2]
    Private MSOMNminYr As Single                    ' N mineralized from MSOM that goes into the GCP pool [gN/m2]
    Private MUCKNminYr As Single                    ' N mineralized from MUCK that goes into the GCP pool [gN/m2]
    Private CNPPYr As Single                        ' Value of fixed photosynthetic C for the entire model year; cumulative [gC/m2]
    Private CNEPYr As Single                        ' Value of net ecosystem production of C for the entire model year [gC/m2]
    Private CHetRespYr As Single                    ' Annual total of hetero respiration for all landscape elements [gC/m2]
    Private CAGgrowthYr As Single                   ' Total annual vegetation aboveground growth [gC/m2]
    Private CBGallocYr As Single                    ' Total annual vegetation belowground tissue allocation [gC/m2]
    Private CAGltrfallYr As Single                  ' All-plant AG litter C transferred from live to GCP pool [gC/m2]
    Private CBGltrfallYr As Single                  ' All-plant BG litter C transferred from live to GCP pool [gC/m2]
    Private CAGltrfallDay As Single                 ' All-plant AG litter C transferred from live to GCP pool [gC/m2/d]
    Private CBGLtrfallDay As Single                 ' All-plant BG litter C transferred from live to GCP pool [gC/m2/d]
    Private CdetExpYr As Single                     ' C detritus export for the model year [gC/m2/y]
    Private CtoMSOMYr As Single                     ' Annual total value of C added to MSOM layer [gC/m2]
    Private CtoMUCKYr As Single                     ' Annual total value of C added to MUCK layer [gC/m2]

    Public LitSuppressVR As Boolean                 ' Option to suppress litter deposit effect on vert. rhizomes [Y or N]
    Public LitSpatDistr As Short                    ' Type of spatial distribution for litter, 1 to 2 [-]
    Public TeffLit As Boolean                       ' Option to raise litter decomp rate with higher temperatures (T/F)
    Public TeffOM As Boolean                        ' Option to raise MUCK and MSOM decomp rate with higher temperatures (T/F)
    Public TeffLitOM As Boolean                     ' Option to put litter effects on temperature into MUCK and MSOM
    Public TeffSeas As Boolean                      ' Option to vary temperature with the seasons (T/F)
    Public LgtComp As Boolean                       ' Option to create light competition effect (T/F)
    Public FloodMortality As Boolean                ' Option to create flood-related mortality for emergent plants (T/F)

    Public myIntfcMain As New frmIntfcMain           ' Master interface form
    Public myInitial As New frmInitial               ' Model run initialization form
    Public myEndMsg As New frmEndMsg                 ' End-of-run form
    Public myProgress As New frmProgress             ' Model year-by-year form
    Public myLRSProgress As New frmLRSProgress       ' Progress form for large sets of runs

    ' Arrays for plants:
    Public iindmax(5) As Short              ' The maximum individual ("ramet") number used, in each species
    Private igenmax(5) As Short             ' The maximum genet number used, in each species
    ''' <summary>
    ''' These arrays are dimensioned while maxindivs and maxgenets are still 0. RunInit
    ''' re-dimensions them with ReDim after ParaAssign has read the real limits, so they must not be
    ''' indexed before the first RunInit.
    ''' </summary>
    Public pil(5, maxindivs, 2) As Single   ' Individual location on grid cell map [m] (x and y, for each individual in each species 1-5)
    ''' <summary>
    ''' Slot 1 is shared by all ramets of a genet, and slot 2 grows by one per rhizome generation.
    ''' FindParent relies on this pair to find a ramet's parent.
    ''' </summary>
    Public pgr(5, maxindivs, 5) As Short    ' Individual "ramet" group counters (for each individual in each species 1-5)
    ' pgr: 1 = genet group, 2 = cohort (generation) level, 3 = number of lifetime successful daughter rhizomes produced,
    ' 4 = age (age 1 = this is the 1st year of life), 5 = year counter for the number of years the AG part has been all dead.
    Public pga(5, maxgenets) As Single      ' Directional orientation of the genet, in radians
    Public PIP(5, maxindivs, 7) As Single   ' Individually-tracked mass [g] (for each individual in each species 1-5)
    ' PIP: 1 = AG green C, 2 = AG green N, 3 = BG live C, 4 = BG live N, 5 = carbohydrate reserves pool,
    ' 6 = AG senesced (standing dead) C, 7 = AG senesced N.
    Private Phgt(5, maxindivs) As Single        ' Plant AG biomass height [m]
    Private Pdsubmerged(5, maxindivs) As Short  ' Counts the number of consecutive days that the individual has been
    '                                             completely submerged
    ' The remainder of the arrays are for tracking mass (g) and nutrients in grid cells.
    Public GCP(25, 25, 10) As Single            ' Grid Cell Pool mass and nutrient states [g/grid cell]
    Public GCPinit(10) As Single                ' Initial mass values for GCP [g/m2]

    Private SppName(5) As String                ' Name of each plant species
    Private SppCsum(5) As Single                ' Carbon sum for each species [g]
    Private SppNsum(5) As Single                ' Nitrogen sum for each species [g]
    Private SppRams(5) As Short                 ' Total ramet count for the species

    Private gckcalcs(25, 25, 2) As Single       ' Holds intermediate sums for the decay constant calcs for the aggregated
    ' input of litter
    Private kL(25, 25) As Single                ' Decay rate constant for aggr'd litter pool in each cell [yr-1]
    ''' <summary>
    ''' Only RNP(1) is used here. It holds the whole grid's mineral N in g N, so per-m2 values
    ''' divide it by GridArea.
    ''' </summary>
    Private RNP(2) As Single                    ' Mineral N in the system [g N]
    Private initRamC(5) As Single               ' Initial total ramet C mass, as a fraction of the maximum ramet C mass
    Private initBGCNrat(5) As Single            ' Initial belowground plant tissue C:N ratio [g C/g N]
    Private initAGCNrat(5) As Single            ' Initial aboveground plant tissue C:N ratio [g C/g N]
    Private maxPlantAGC(5) As Single            ' Max total aboveground C mass per ramet [g C/ramet]
    Private maxPlantBGC(5) As Single            ' Max total belowground C mass per ramet, live parts only [g C/ramet]
    Private PlantType(5) As Short               ' Plant type of each plant spp
    Private resorbProp(5) As Single             ' Proportion of AG N that is resorbed when senescence occurs [prop]
    Private maxLongev(5) As Short               ' Maximum longevity for each species of individual belowground parts [yr]
    Private PlantLitProp(5) As Single           ' Proportion of standing dead AG biomass that goes to litter each yr [prop/y]
    Private kLit(5) As Single                   ' Decomposition rate factor for litter of each species [y-1]
    Private relGrate(5) As Single               ' Relative growth rate under unlimited N conditions [gC/gC/y]
    Private rhizRetCProp(5) As Single           ' Proportion of max BG C that a rhizome retains [prop]
    Private rhizAllocCProp(5) As Single         ' Proportion of max BG C allocated to a new daughter rhizome [prop]
    Private cidist(5) As Single                 ' Intraclonal distance [m]
    Private AGEstparmA(5) As Single             ' A parameter in proportion of BGC need calc [g/m2]
    Private CallocBGprop(5) As Single           ' Proportion of C maturing annually that goes to growing new belowground tissue
    Private MaxVRangle(5) As Single             ' Max. rhizome elongation angle [rad]
    Private PBGCNNmin(5) As Single              ' Minimum proportion of BG C needed to estab new AG stem
    Private SubsidyPar(5) As Short              ' Parental subsidy generations available for new AG stem establishment 0-5
    Private FloodMortDays(5) As Short           ' Max. # of days that AG stem can be completely submerged before it dies.
    Private AlloBioHgtA(5) As Single            ' A parameter for biomass-height allometric equation (Imhof et al 2006)
    Private AlloBioHgtB(5) As Single            ' B parameter for biomass-height allometric equation
    Private LgtExtCurveA(5) As Single           ' For the equation for light extinction curve
    Private LgtExtCurveB(5) As Single           ' For the equation for light extinction curve
    Private LgtExtCurveC(5) As Single           ' For the equation for light extinction curve
    Private LgtEHeight(5) As Single             ' Layering for light shading effects (Imhof et al 2006) [fraction units, 0 to 1]
    Private BioFullShade(5) As Single           ' AG biomass needed to be 100% shaded [g/m2 of total area]

    ' Arrays for tracking grid cell mass position:
    Private AGLvertdim(2) As Single             ' AboveGround Litter top and bottom in water column [m]
    Private BGLvertdim(2) As Single             ' BelowGround Litter top and bottom in water column [m]
    Private MUCKvertdim(2) As Single            ' MUCK layer top and bottom in water column [m]
    Private MSOMvertdim(2) As Single            ' MSOM layer top and bottom in water column [m]
    ''' <summary>
    ''' Indexed by model run year (1 to Runyears, at most maxyrs = 100) and by day 1 to 365; the
    ''' model has no leap days.
    ''' </summary>
    Private Waterlvl(maxyrs, 365) As Single     ' Water level for the time period being modeled [m]
    Private WaterlvlLast5days(5) As Single      ' Water level in the last 5 days [m]
    Private NinputLand(maxyrs, 365) As Single   ' N input from land runoff [g N/m2/day]
    Private MowTmt(maxyrs, 365) As Integer      ' Treatment code for when mowing occurs. 0 = no treatment.
    Private MowHeight(maxyrs, 365) As Single    ' Mowing height, above mud SOM level [m]
    Private BioCutDay(5) As Short               ' Days when cutting occurs
    Private HbcideDay(5) As Short               ' Days when herbicide treatment occurs
    Private BurnTrDay(5) As Short               ' Days when burn treatment occurs

    Private ParaValue(475) As Single            ' Array of parameter values read in from the parameter input file,
    ' indexed by parameter number.
    Private LRParaChangeIndex(16) As Short      ' Parameter numbers changed in a batch set of runs
    Private LRParaChangeName(16) As String      ' Names of the parameters changed in a batch set of runs
    Private LRParaChangeVals(250, 16) As Single ' Parameter values for each run in a batch set of runs
    Private OutputComments(16) As String        ' Comment lines written at the top of the output files

    Public SppInitNum(5) As Short               ' Number of initial individuals in each cohort
    Public SppInitYr(5) As Short                ' Year that cohorts of new individuals start being created
    Public SppInitCohorts(5) As Short           ' Number of successive cohorts that will be created
    Public SppInitInterval(5) As Short          ' Time interval (in years) between creation of cohorts
    Public SppBckgndNum(5) As Single            ' Number (or chance, if < 1) of background individuals added each year
    ''' <summary>
    ''' Counters 1 to 8 are the logical flow counters described in the header of output file 16.
    ''' YearInit zeroes slots 1 to 25 each year.
    ''' </summary>
    Private LFASpp(5, 25) As Integer            ' Logical flow analysis counters, by species
    Private PropBGCNneedAnnTot(5) As Single     ' Annual sum of the proportion of BG C needed for AG stem establishment
    Private PropBGCNneedAnnNum(5) As Short      ' Annual count of the proportion of BG C needed calcs
    Private RGRLgtModSum(5) As Single           ' Annual sum of the light modifier of the relative growth rate
    Private RGRLgtModNum(5) As Integer          ' Annual count of the light modifier of the relative growth rate
    Private CNPPDaySpp(5) As Single             ' Daily net primary productivity by plant species
    Private CNPPYrSpp(5) As Single              ' Annual net primary productivity by plant species
    Private CANPPYrSpp(5) As Single             ' Annual aboveground net primary productivity by plant species

    '  ====== Following Sub calls the other main subs in order ======
    '  ====== It's the main driver for the Mondrian model.  ======
    Public Sub MondrianMain()
        Dim irun As Short       ' Run index value
        Dim iinsubset As Short  ' Index value for each different run in a batch set
        Dim iyr As Short        ' Year counter [-]
        Dim iday As Short       ' Days in a year counter [d]

        SetRunsInit()
        For iinsubset = 1 To ninsubset
            ' ParaRevise rewrites ParaValue in place, and ParaAssign copies it into the model
            ' variables, including the array limits RunInit uses. Both must therefore run before
            ' RunInit.
            If LargeRunSet Then ParaRevise(iinsubset) ' Get new parameter changes
            ParaAssign()                           ' Put param values into the appropriate model variables
            For irun = 1 To nStochasticRuns        ' Run the model the desired number of times and record results
                RunInit(irun, iinsubset)              ' Initialize some setting before the start of the model run
                For iyr = 1 To Runyears
                    YearInit(iyr)                     ' Zero out some variables at the start of each model run year
                    DistrInit(iyr)                    ' Create initial plant distribution for this year at this model run
                    For iday = 1 To 365
                        DayInit(iyr, iday)            ' Zero out some variables at the start of each day of year
                        NutrientInputs(iyr, iday)   ' Add in nutrient inputs from land surface runoff, and from pptn
                        NutrientTrans()             ' Calculate N transfer between the RNP pool and the GCP
                        Litterfall(iyr, iday)        ' Transfer standing dead AG biomass to the litter GCP pool
                        DetritalDyn(iyr, iday)       ' Includes vert dim, nut cyc, decomp
                        ' The growing season includes both GSstart and GSend.
                        If iday >= GSstart And iday <= GSend Then
                            BGNUptake()               ' Nutrient uptake done with N from the GCP pool
                            ' New stems are tried on days 5, 10, 15 ... of the year that fall
                            ' inside the growing season.
                            If (iday Mod 5) = 0 Then AGStemEstablish(iday) ' Establish new AG stems from live BG parts
                            AGPlantGrowth(iday)       ' Live AG PIP
                            ' Rhizomes are tried every 8 days counted from GSstart; GSstart = 100
                            ' gives days 100, 108, 116 ...
                            If ((iday - GSstart) Mod 8) = 0 Then BGRhizEstablish()    ' Establish new BG individuals (rhizomes)
                            If FloodMortality Then FloodingMortality(iyr, iday)
                        End If
                        ' Runs once a year, on the day after the growing season. With GSend = 365
                        ' it never runs.
                        If iday = (GSend + 1) Then Senescence()     ' Do once, senescence starts here
                        ' Unlike FloodingMortality, this runs every day of the year, so high water
                        ' is tallied across seasons.
                        If FloodMortality Then FloodingMortality2(iyr, iday)
                        NutrientExport()             ' Calculate N being exported away from the grid cell
                        DayEndCalcs()
                        ' DayEndCalcs has already added day 365 to the annual litterfall sums, so
                        ' the annual figures and the mass balance include the last day.
                        If iday = 365 Then
                            AgeIncrement()
                            YearEndCalcs()
                        End If
                        ' Printout reads the sums made here, so Sums must run first.
                        Sums()                        ' Calc sums for interesting overall variable values over all the grid and PIPs
                        Printout(iinsubset, irun, iyr, iday)     ' Create the output files as needed
                    Next iday
                Next iyr
            Next irun
        Next iinsubset

        ' Finish up all output files, terminate program.
        FileClose(11)
        FileClose(13)
        FileClose(15)
        FileClose(16)
        If LargeRunSet Then
            myLRSProgress.Close()
        Else
            myProgress.Close()
        End If
        myEndMsg.Show()
    End Sub

    ' ==== DistrDesign1 - option to design the plant distribution.
    '      This is technically an initialization procedure. ====
    Private Sub DistrDesign1()
        ' == Option to hand enter initial plant distributions ==
        ' Spp 1 = Cladium Sp.
        pil(1, 1, 1) = 0.51 : pil(1, 1, 2) = 0.5 'Individual 1 location on the landscape grid (x and y)
        pil(1, 2, 1) = 0.83 : pil(1, 2, 2) = 1.35
        pil(1, 3, 1) = 2.02 : pil(1, 3, 2) = 0.29
        pil(1, 4, 1) = 1.17 : pil(1, 4, 2) = 1.81
        pil(1, 5, 1) = 1.75 : pil(1, 5, 2) = 2.2
        ' Spp 2 = Eleocharis Sp.
        pil(2, 1, 1) = 0.52 : pil(2, 1, 2) = 0.55 'Individual 1 location on the landscape grid (x and y)
        pil(2, 2, 1) = 0.99 : pil(2, 2, 2) = 0.28
        pil(2, 3, 1) = 1.34 : pil(2, 3, 2) = 1.98
        pil(2, 4, 1) = 0.82 : pil(2, 4, 2) = 2.04
        pil(2, 5, 1) = 0.19 : pil(2, 5, 2) = 1.0
        pil(2, 6, 1) = 2.1 : pil(2, 6, 2) = 0.78
        ' Spp 3 = Phragmites australis
        pil(3, 1, 1) = 1.31 : pil(3, 1, 2) = 0.02 'Individual 1 location on the landscape grid (x and y)
        pil(3, 2, 1) = 1.99 : pil(3, 2, 2) = 2.12
        pil(3, 3, 1) = 0.33 : pil(3, 3, 2) = 1.05

        ' Hand-entered start for species 1 to 3 only. Locations are in metres and must lie inside
        ' the grid of GridixMax * s. These counts must match the entries above, since all plant
        ' loops stop at iindmax.
        iindmax(1) = 5 'Spp 1 has 5 living individuals
        iindmax(2) = 6 'Spp 2 has 6 live individuals
        iindmax(3) = 3 'Spp 3 has 3 live individuals

        ' Initial AG C, BG C and reserve masses [g]:
        PIP(1, 1, 1) = 100 : PIP(1, 1, 3) = 25 : PIP(1, 1, 5) = 0
        PIP(1, 2, 1) = 50 : PIP(1, 2, 3) = 12.5 : PIP(1, 2, 5) = 0
        PIP(1, 3, 1) = 10 : PIP(1, 3, 3) = 2.5 : PIP(1, 3, 5) = 0
        PIP(1, 4, 1) = 12 : PIP(1, 4, 3) = 3 : PIP(1, 4, 5) = 0
        PIP(1, 5, 1) = 80 : PIP(1, 5, 3) = 20 : PIP(1, 5, 5) = 0
        PIP(2, 1, 1) = 50 : PIP(2, 1, 3) = 12.5 : PIP(2, 1, 5) = 0
        PIP(2, 2, 1) = 50 : PIP(2, 2, 3) = 12.5 : PIP(2, 2, 5) = 0
        PIP(2, 3, 1) = 50 : PIP(2, 3, 3) = 12.5 : PIP(2, 3, 5) = 0
        PIP(2, 4, 1) = 50 : PIP(2, 4, 3) = 12.5 : PIP(2, 4, 5) = 0
        PIP(2, 5, 1) = 50 : PIP(2, 5, 3) = 12.5 : PIP(2, 5, 5) = 0
        PIP(2, 6, 1) = 50 : PIP(2, 6, 3) = 12.5 : PIP(2, 6, 5) = 0
        PIP(3, 1, 1) = 84 : PIP(3, 1, 3) = 21 : PIP(3, 1, 5) = 0
        PIP(3, 2, 1) = 84 : PIP(3, 2, 3) = 21 : PIP(3, 2, 5) = 0
        PIP(3, 3, 1) = 84 : PIP(3, 3, 3) = 21 : PIP(3, 3, 5) = 0

        ' AG and BG N [g]
        Dim isp As Integer     ' Index for species [-]
        Dim iind As Integer    ' Index for ramets [-]
        ' N follows from the initial C:N ratios: 100 g AG C at a ratio of 50 gives 2 g N. Species
        ' with iindmax 0 skip the inner loop.
        For isp = 1 To 5
            For iind = 1 To iindmax(isp)
                PIP(isp, iind, 2) = PIP(isp, iind, 1) / initAGCNrat(isp)
                PIP(isp, iind, 4) = PIP(isp, iind, 3) / initBGCNrat(isp)
            Next iind
        Next isp

        ' pgr plant ramet grouping for spp 1-3:
        pgr(1, 1, 1) = 1 : pgr(1, 1, 2) = 1 : pgr(1, 1, 3) = 0 : pgr(1, 1, 4) = 0 : pgr(1, 1, 5) = 0
        ' Every hand-placed ramet is its own genet, at cohort level 1, age 0, with no daughters
        ' yet.
        pgr(1, 2, 1) = 2 : pgr(1, 2, 2) = 1 : pgr(1, 2, 3) = 0 : pgr(1, 2, 4) = 0 : pgr(1, 2, 5) = 0
        pgr(1, 3, 1) = 3 : pgr(1, 3, 2) = 1 : pgr(1, 3, 3) = 0 : pgr(1, 3, 4) = 0 : pgr(1, 3, 5) = 0
        pgr(1, 4, 1) = 4 : pgr(1, 4, 2) = 1 : pgr(1, 4, 3) = 0 : pgr(1, 4, 4) = 0 : pgr(1, 4, 5) = 0
        pgr(1, 5, 1) = 5 : pgr(1, 5, 2) = 1 : pgr(1, 5, 3) = 0 : pgr(1, 5, 4) = 0 : pgr(1, 5, 5) = 0
        pgr(2, 1, 1) = 1 : pgr(2, 1, 2) = 1 : pgr(2, 1, 3) = 0 : pgr(2, 1, 4) = 0 : pgr(2, 1, 5) = 0
        pgr(2, 2, 1) = 2 : pgr(2, 2, 2) = 1 : pgr(2, 2, 3) = 0 : pgr(2, 2, 4) = 0 : pgr(2, 2, 5) = 0
        pgr(2, 3, 1) = 3 : pgr(2, 3, 2) = 1 : pgr(2, 3, 3) = 0 : pgr(2, 3, 4) = 0 : pgr(2, 3, 5) = 0
        pgr(2, 4, 1) = 4 : pgr(2, 4, 2) = 1 : pgr(2, 4, 3) = 0 : pgr(2, 4, 4) = 0 : pgr(2, 4, 5) = 0
        pgr(2, 5, 1) = 5 : pgr(2, 5, 2) = 1 : pgr(2, 5, 3) = 0 : pgr(2, 5, 4) = 0 : pgr(2, 5, 5) = 0
        pgr(2, 6, 1) = 6 : pgr(2, 6, 2) = 1 : pgr(2, 6, 3) = 0 : pgr(2, 6, 4) = 0 : pgr(2, 6, 5) = 0
        pgr(3, 1, 1) = 1 : pgr(3, 1, 2) = 1 : pgr(3, 1, 3) = 0 : pgr(3, 1, 4) = 0 : pgr(3, 1, 5) = 0
        pgr(3, 2, 1) = 2 : pgr(3, 2, 2) = 1 : pgr(3, 2, 3) = 0 : pgr(3, 2, 4) = 0 : pgr(3, 2, 5) = 0
        pgr(3, 3, 1) = 3 : pgr(3, 3, 2) = 1 : pgr(3, 3, 3) = 0 : pgr(3, 3, 4) = 0 : pgr(3, 3, 5) = 0

        ' igenmax = the maximum genet number used in each species, used to add in next genets.
        igenmax(1) = 5
        ' Must equal the highest genet number used above, because DistrRandom starts new genets at
        ' igenmax + 1.
        igenmax(2) = 6
        igenmax(3) = 3

        ' pga = orientation of each genet; units = radians:
        pga(1, 1) = 1.1 : pga(1, 2) = 2.1 : pga(1, 3) = 3.1 : pga(1, 4) = 4.1 : pga(1, 5) = 5.1
        ' pga is indexed by the genet numbers held in pgr slot 1 above.
        pga(2, 1) = 0.1 : pga(2, 2) = 1.1 : pga(2, 3) = 2.1 : pga(2, 4) = 3.1 : pga(2, 5) = 4.1 : pga(2, 6) = 5.1
        pga(3, 1) = 1.1 : pga(3, 2) = 2.1 : pga(3, 3) = 3.1

    End Sub

    ' ==== DistrInit - Create the initial plant distribution for this year at this run ====
    Private Sub DistrInit(iyr As Short)
        ' When PlantDistrOpt = 2, adds new plants for year iyr: whole cohorts in their scheduled
        ' years, then background plants in each later year.
        Dim isp As Short    ' Plant species index
        Dim iindx As Short  ' Cohort index [-]
        Dim igen As Short   ' Genet index [-]
        Dim inumb As Short  ' Number of new ramets to be created for a species

        ' The following is not used if the plant distribution was hand coded:
        If PlantDistrOpt = 2 Then
            For isp = 1 To 5
                ' Create the cohorts of individual plants.
                If SppInitNum(isp) > 0 Then
                    For iindx = 1 To SppInitCohorts(isp)
                        ' Cohort k falls in year SppInitYr + (k - 1) * SppInitInterval. For
                        ' example, year 3, interval 2 and 3 cohorts give years 3, 5 and 7.
                        If SppInitYr(isp) + ((iindx - 1) * SppInitInterval(isp)) = iyr Then
                            igen = igenmax(isp) + 1 ' new ramets start on the next unused genet number
                            DistrRandom(isp, SppInitNum(isp), igen) ' place those new ramets onto the map with random placement
                        End If
                    Next iindx
                End If

                ' Add background plants, single individuals, after the last cohort.
                If SppBckgndNum(isp) > 0 Then
                    ' Background plants start the year after the last cohort year; with the
                    ' example above, from year 8.
                    If iyr > (SppInitYr(isp) + (SppInitInterval(isp) * (SppInitCohorts(isp) - 1))) Then
                        igen = igenmax(isp) + 1
                        If SppBckgndNum(isp) < 1.0 Then
                            ' SppBckgndNum below 1 is the chance of a new individual; i.e., .025 gives 2.5% chance
                            Randomize()
                            If SppBckgndNum(isp) > Rnd() Then DistrRandom(isp, 1, igen)
                        Else
                            ' CInt rounds half to even, so 2.5 gives 2 plants and 3.5 gives 4.
                            inumb = CInt(SppBckgndNum(isp))
                            DistrRandom(isp, inumb, igen)
                        End If
                    End If
                End If
            Next isp
        End If 'PlantDistrOpt = 2

    End Sub

    ' ==== DistrRandom - Routine to distribute individual plants by randomization ===
    Private Sub DistrRandom(isp As Short, inumb As Short, igen As Short)
        ' Called by:  DistrInit
        ' Calls:      Randomize, NormDist
        ' isp = index number of the species; inumb = # of ramets to place (starts at 1)
        ' iindmax = the maximum ramet number used.
        ' igen = genet index number to start with; subsequent ramets increase this number.

        Dim i As Short      ' index value
        ' Places inumb new ramets at uniform random spots over the whole grid. Each is a new genet
        ' numbered from igen upward, and its mass is booked as an input to the ecosystem.
        Dim iindx As Short  ' individual ramet number
        Dim done As Boolean     ' T when a free place in the PIP is found
        Dim seedval As Long     ' Random number seed for the species
        Dim znorm As Single     ' Normally distributed random value
        Dim tempC As Single     ' new ramet C value, as a fraction of the maximum ramet C
        Dim tempAC As Single    ' initial ramet aboveground C [g C]
        Dim tempBC As Single    ' initial ramet belowground C [g C]
        Dim tempAN As Single    ' initial ramet aboveground N [g N]
        Dim tempBN As Single    ' initial ramet belowground N [g N]
        Dim im As Short         ' temporary holder value for iindmax(isp)

        Select Case isp
            Case 1
                seedval = 829385
            Case 2
                seedval = 730932
            Case 3
                seedval = 610098
            Case 4
                seedval = 189409
            Case 5
                seedval = 389457
        End Select
        ' Each species reseeds the generator with its own fixed value before placing plants.
        Randomize(seedval)

        ' The whole request is refused if its last genet, igen + inumb - 1, passes maxgenets. With
        ' igen = 99 and maxgenets = 100, two ramets are placed, as genets 99 and 100, but a
        ' request for three is refused.
        If (igen + inumb - 1) > maxgenets Then
            MsgBox("Mondrian tried to create more than " & maxgenets & " genets in species " & isp & ". The genets were not created and an error was logged.")
            ErrCount = ErrCount + 1
            ErrLast = 18
            Exit Sub
        End If

        For i = 1 To inumb

            done = False
            iindx = 0

            'Loop to find some free plant space in the PIP.
            Do Until done Or iindx = maxindivs
                ' A slot is free when its x location is 0, as RunInit and BGMortality leave it.
                ' The search stops at maxindivs.
                iindx = iindx + 1
                If pil(isp, iindx, 1) = 0.0 Then done = True
            Loop

            If done = True Then      ' this kicks in if something was found
                im = iindmax(isp)
                ' iindmax only grows, so all plant loops run up to the highest slot ever used,
                ' live or not.
                If iindx > im Then
                    iindmax(isp) = iindx
                End If

                pil(isp, iindx, 1) = s * GridixMax * Rnd()
                pil(isp, iindx, 2) = s * GridiyMax * Rnd()

                ' Assign initial individual ramet mass values:
                ' Assign a random ramet plant C value, shifted by about 25%.
                znorm = NormDist()
                ' The start size varies about initRamC with a standard deviation of 25% of it,
                ' clamped to 0 to 1. For example, initRamC 0.5 and znorm 1 give 0.625.
                tempC = (1.0 + (0.25 * znorm)) * initRamC(isp)
                If tempC > 1 Then tempC = 1
                If tempC < 0 Then tempC = 0
                tempAC = tempC * maxPlantAGC(isp)
                PIP(isp, iindx, 1) = tempAC 'Individual AG biomass C
                tempBC = tempC * maxPlantBGC(isp)
                PIP(isp, iindx, 3) = tempBC 'Individual BG biomass C
                PIP(isp, iindx, 5) = 0   ' Starting carbohydrates reserve C
                ' New plant mass comes from outside the system, so it is added to the in/out tally
                ' to keep the mass balance even.
                EcosCinout += tempAC + tempBC

                ' Assign plant N values, based on the initial C
                tempAN = (1 - resorbProp(isp)) * tempC * maxPlantAGC(isp) / initAGCNrat(isp)
                PIP(isp, iindx, 2) = tempAN
                tempBN = tempC * maxPlantBGC(isp) / initBGCNrat(isp)
                PIP(isp, iindx, 4) = tempBN
                EcosNinout += tempAN + tempBN

                ' genet assignment: each new ramet starts its own genet.
                pgr(isp, iindx, 1) = (igen + i) - 1
                ' Ramet i of the batch gets genet igen + i - 1, and igenmax follows it, so the
                ' next call continues the numbering.
                igenmax(isp) = pgr(isp, iindx, 1)
                pgr(isp, iindx, 2) = 1 ' First generation on the genet
                pgr(isp, iindx, 3) = 0
                ' Age is drawn from 0 to maxLongev - 1; maxLongev 5 gives 0 to 4. No new ramet
                ' therefore starts at the age at which Litterfall kills it.
                pgr(isp, iindx, 4) = CInt(Int(Rnd() * maxLongev(isp)))
                ' A random age up to the max life span
                pgr(isp, iindx, 5) = 0

                ' genet orientation assignment, random, 0 to 2pi rads.
                pga(isp, pgr(isp, iindx, 1)) = 6.28 * Rnd()

            Else
                ' no space found to add new ramet.
                ErrCount = ErrCount + 1
                ' Error 13 is counted every time, but the message box appears only once for the
                ' whole set of runs, since firstErr13 is reset only in SetRunsInit.
                ErrLast = 13
                If firstErr13 = False Then
                    MsgBox("The model tried to create a new ramet for species " & isp & " but there was already " & maxindivs & " individuals; no space in storage array for another.")
                    firstErr13 = True
                End If

            End If
        Next i

    End Sub

    ' ==== DistrClumped - Routine to distribute individual plants at random within one grid cell ===
    Private Sub DistrClumped(isp As Short, inumb As Short, xpos As Short, ypos As Short, igen As Short)
        ' Calls:      Randomize, NormDist
        ' isp = index number of the species; inumb = # of ramets to place
        ' xpos, ypos = grid cell where the ramets are placed
        ' igen = genet index number to start with; subsequent ramets increase this number.

        Dim i As Short      ' index value
        ' Same as DistrRandom, except that the ramets are spread at random within grid cell (xpos,
        ' ypos) and the generator is reseeded from the system timer.
        Dim iindx As Short  ' individual ramet number
        Dim done As Boolean     ' T when a free place in the PIP is found
        Dim znorm As Single     ' Normally distributed random value
        Dim tempC As Single     ' new ramet C value, as a fraction of the maximum ramet C
        Dim tempAC As Single    ' initial ramet aboveground C [g C]
        Dim tempBC As Single    ' initial ramet belowground C [g C]
        Dim tempAN As Single    ' initial ramet aboveground N [g N]
        Dim tempBN As Single    ' initial ramet belowground N [g N]
        Dim im As Short         ' temporary holder value for iindmax(isp)

        Randomize()

        If (igen + inumb - 1) > maxgenets Then
            MsgBox("Mondrian tried to create more than " & maxgenets & " genets in species " & isp & ". The genets were not created and an error was logged.")
            ErrCount = ErrCount + 1
            ErrLast = 18
            Exit Sub
        End If

        For i = 1 To inumb

            done = False
            iindx = 0

            'Loop to find some free plant space in the PIP.
            Do Until done Or iindx = maxindivs
                iindx = iindx + 1
                If pil(isp, iindx, 1) = 0.0 Then done = True
            Loop

            If done = True Then
                im = iindmax(isp)
                If iindx > im Then
                    iindmax(isp) = iindx
                End If

                ' Cell indices start at 1, so with s = 0.5 m and xpos = 3 the x location falls
                ' between 1.0 and 1.5 m.
                pil(isp, iindx, 1) = s * ((xpos - 1) + Rnd())
                pil(isp, iindx, 2) = s * ((ypos - 1) + Rnd())

                znorm = NormDist()
                tempC = (1.0 + (0.25 * znorm)) * initRamC(isp)
                If tempC > 1 Then tempC = 1
                If tempC < 0 Then tempC = 0
                tempAC = tempC * maxPlantAGC(isp)
                PIP(isp, iindx, 1) = tempAC
                tempBC = tempC * maxPlantBGC(isp)
                PIP(isp, iindx, 3) = tempBC
                PIP(isp, iindx, 5) = 0
                EcosCinout += tempAC + tempBC

                tempAN = (1 - resorbProp(isp)) * tempC * maxPlantAGC(isp) / initAGCNrat(isp)
                PIP(isp, iindx, 2) = tempAN
                tempBN = tempC * maxPlantBGC(isp) / initBGCNrat(isp)
                PIP(isp, iindx, 4) = tempBN
                EcosNinout += tempAN + tempBN

                pgr(isp, iindx, 1) = (igen + i) - 1
                igenmax(isp) = pgr(isp, iindx, 1)
                pgr(isp, iindx, 2) = 1
                pgr(isp, iindx, 3) = 0
                pgr(isp, iindx, 4) = CInt(Int(Rnd() * maxLongev(isp)))
                pgr(isp, iindx, 5) = 0

                pga(isp, pgr(isp, iindx, 1)) = 6.28 * Rnd()

            Else
                ErrCount = ErrCount + 1
                ErrLast = 13
                If firstErr13 = False Then
                    MsgBox("The model tried to create a new ramet for species " & isp & " but there was already " & maxindivs & " individuals; no space in storage array for another.")
                    firstErr13 = True
                End If

            End If
        Next i

    End Sub

    ' ==== NormDist - Routine to generate a normally distributed random value ====
    Private Function NormDist() As Single
        Dim v1 As Single    ' One random number, drawn from ( -1 < v1 < 1 )   [-]
        Dim v2 As Single    ' Another random number, drawn from ( -1 < v2 < 1 ) [-]
        Dim rsq As Single    ' v1^2 + v2^2; must be < 1  [-]

        ' Polar method. A point is drawn in the square -1 to 1 until it lies inside the unit
        ' circle, then v1 is scaled to a standard normal value with mean 0 and standard deviation
        ' 1. About 21% of draws are rejected (1 - pi/4). The second normal value that v2 could give
        ' is not used.
        rsq = 1
        Do Until rsq < 1
            v1 = 2 * Rnd() - 1
            v2 = 2 * Rnd() - 1
            rsq = (v1 ^ 2) + (v2 ^ 2)
        Loop
        NormDist = v1 * Math.Sqrt(-2 * System.Math.Log(rsq) / rsq)
    End Function

    ' ==== DayEndCalcs - Final sums of things that were resummed often during each day ===
    Private Sub DayEndCalcs()
        ' Called by: MondrianMain
        ' Calls:     nothing

        CAGltrfallYr += CAGltrfallDay
        ' Must run after every routine that adds to the daily litterfall totals, since DayInit
        ' zeroes them the next morning.
        CBGltrfallYr += CBGLtrfallDay
        NAGltrfallYr += NAGltrfallDay
        NBGltrfallYr += NBGLtrfallDay
    End Sub

    ' ==== YearEndCalcs - Summing some variables before they get reset, just at end of each model year ====
    Private Sub YearEndCalcs()
        ' Totals all C and N held in plants, grid pools and RNP, and compares them with the net
        ' inputs tracked in EcosCinout and EcosNinout.
        Dim isp As Short        ' Counter for species [-]
        Dim iind As Short       ' Counter for individuals (ramets) [-]
        Dim ix As Short         ' x-coordinate index of the GCP grid
        Dim iy As Short         ' y-coordinate index of the GCP grid

        ' Summing up the ecosystem C and N total masses:
        EcosystemC = 0.0
        EcosystemN = 0.0

        ' Sum the PIP carbon and N values:
        Dim sumPIPC As Single = 0.0  ' Amount of carbon in all PIPs up to iindmax value [g C]
        Dim sumPIPN As Single = 0.0  ' Amount of nitrogen in all PIPs up to iindmax value [gN]
        For isp = 1 To 5
            For iind = 1 To iindmax(isp)
                ' C counts green, BG live, reserves and standing dead. N counts green, BG live and
                ' standing dead, since reserves have no N slot.
                sumPIPC = sumPIPC + PIP(isp, iind, 1) + PIP(isp, iind, 3) + PIP(isp, iind, 5) + PIP(isp, iind, 6)
                sumPIPN = sumPIPN + PIP(isp, iind, 2) + PIP(isp, iind, 4) + PIP(isp, iind, 7)
            Next iind
        Next isp
        EcosystemC += sumPIPC
        EcosystemN += sumPIPN

        ' Sum the GCP values:
        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax
                ' C pools are AG litter, MSOM, BG litter and MUCK. N pools are AG litter,
                ' inorganic, MSOM, BG litter and MUCK.
                EcosystemC = EcosystemC + GCP(ix, iy, 1) + GCP(ix, iy, 5) + GCP(ix, iy, 7) + GCP(ix, iy, 9)
                EcosystemN = EcosystemN + GCP(ix, iy, 2) + GCP(ix, iy, 3) + GCP(ix, iy, 6) + GCP(ix, iy, 8) + GCP(ix, iy, 10)
            Next iy
        Next ix
        EcosystemN += RNP(1) 'Add in the inorganic mineral N

        ' Calc the mass balances:
        Cmassbal = EcosystemC - EcosCinout
        Nmassbal = EcosystemN - EcosNinout

        ' Check for any remaining PIP individuals with a non-zero biomass that exceeds iindmax for the species.
        '  This is checking to see if any individual was not removed.
        For isp = 1 To 5
            For iind = iindmax(isp) + 1 To maxindivs
                If PIP(isp, iind, 1) > 0.0 Or PIP(isp, iind, 3) > 0.0 Or pil(isp, iind, 1) > 0.0 Or pil(isp, iind, 2) > 0.0 Then
                    ErrCount = ErrCount + 1
                    ErrLast = 17
                End If
            Next iind
        Next isp

        ' Net ecosystem production in g C/m2 for the year.
        CNEPYr = CNPPYr - CHetRespYr

    End Sub

    ' ==== AgeIncrement - To raise ramet age by one year at the end of each model year ====
    Private Sub AgeIncrement()
        ' Only ramets with live BG tissue age. Litterfall compares the age with maxLongev at
        ' GSstart, and BGRhizEstablish resets it to 0 when a ramet makes a daughter rhizome.
        Dim isp As Short    ' Species index
        Dim iind As Short   ' Individual index

        For isp = 1 To 5
            For iind = 1 To iindmax(isp)
                If (PIP(isp, iind, 3) > 0.0) Then pgr(isp, iind, 4) = pgr(isp, iind, 4) + 1
            Next iind
        Next isp
    End Sub

    ' ==== AGMortality - To kill the aboveground green tissue of an individual; ====
    '       it becomes standing dead and the belowground part persists ====
    Private Sub AGMortality(jspp As Short, jind As Short)
        ' Assign the green AG mass to the standing dead category.
        PIP(jspp, jind, 6) += PIP(jspp, jind, 1)
        ' Green C and N move to standing dead without loss; the BG part is untouched.
        PIP(jspp, jind, 1) = 0
        PIP(jspp, jind, 7) += PIP(jspp, jind, 2)
        PIP(jspp, jind, 2) = 0
    End Sub

    ' ==== BGMortality - To create mortality when the belowground plant part dies completely ====
    '       The BG mass goes to the BG litter pool and the individual is removed.
    Private Sub BGMortality(jspp As Short, jind As Short)
        ' Removes an individual. BG C plus reserves, and BG N, go to the BG litter pool of its
        ' cell. Its location and group counters are then cleared so the slot can be reused.
        Dim jx As Short ' x-coordinate index of the dead individual
        Dim jy As Short ' y-coordinate index of the dead individual

        Dim bgcdead As Single   ' Total BG live and reserve C mass being input back into the litter pool [gC]
        Dim bgndead As Single   ' Total BG live N mass being input back into the litter pool [gN]

        ' Cell index from location: with s = 0.5 m, x = 1.2 m gives Int(2.4) + 1 = 3.
        jx = CShort(Int(pil(jspp, jind, 1) / s) + 1)   ' Finds the ix location in the grid cell map
        jy = CShort(Int(pil(jspp, jind, 2) / s) + 1)   ' Finds the iy location in the grid cell map

        bgcdead = PIP(jspp, jind, 3) + PIP(jspp, jind, 5)
        bgndead = PIP(jspp, jind, 4)
        GCP(jx, jy, 7) += bgcdead
        GCP(jx, jy, 8) += bgndead
        PIP(jspp, jind, 3) = 0
        PIP(jspp, jind, 4) = 0
        PIP(jspp, jind, 5) = 0
        ' The green AG part should already be gone, so green C left over is logged as error 14.
        ' Green N below 1e-6 g is treated as rounding and set to 0.
        If PIP(jspp, jind, 1) > 0.0 Then
            ErrCount = ErrCount + 1
            ErrLast = 14
        End If
        If PIP(jspp, jind, 2) > 0.0 Then
            If PIP(jspp, jind, 2) < 0.000001 Then
                PIP(jspp, jind, 2) = 0
            Else
                ErrCount = ErrCount + 1
                ErrLast = 14
            End If
        End If
        ' The location is cleared last because the cell indices above depend on it. Standing dead
        ' in PIP 6 and 7 stays in the slot, and BGRhizEstablish will not reuse a slot while PIP 6
        ' is nonzero.
        pil(jspp, jind, 1) = 0
        pil(jspp, jind, 2) = 0
        pgr(jspp, jind, 1) = 0
        pgr(jspp, jind, 2) = 0
        pgr(jspp, jind, 3) = 0
        pgr(jspp, jind, 4) = 0
        pgr(jspp, jind, 5) = 0

        ' Litter fluxes are kept per m2 of the whole grid.
        CBGLtrfallDay += bgcdead / GridArea
        NBGLtrfallDay += bgndead / GridArea
    End Sub

    ''' <summary>
    ''' Opens the output files once for the whole set. Batch sets write only file 11 and set
    ''' PrintSuppress, so Printout skips files 13, 15 and 16.
    ''' </summary>
    Private Sub SetRunsInit()
        ' Sets the initial variables for the program and its sets of model runs,

        firstErr13 = False 'For error statistic calc purposes

        FileOpen(11, outfile11, OpenMode.Output) 'Master output file
        If LargeRunSet Then
            PrintSuppress = True
        Else
            FileOpen(13, outfile13, OpenMode.Output) 'For species 1 plant results
            FileOpen(15, outfile15, OpenMode.Output) 'For genet results
            FileOpen(16, outfile16, OpenMode.Output) 'Counters for logical flow analysis results
        End If

    End Sub

    ' ==== RunInit - Initialization procedure to make sure starting values are set at specified values ====
    '       at the start of every model run.  ====
    Private Sub RunInit(irun As Object, iinsubset As Object)
        ' Called by:   MondrianMain
        ' Calls:       DistrDesign1

        ' Make sure all plant matrices, references, etc. are set to 0
        If LargeRunSet = False Then
            myProgress.ProgressBar1.Minimum = 0
            myProgress.ProgressBar1.Maximum = Runyears
            myProgress.Show()
        Else
            ' The batch progress bar is set up once, on the very first run, and then steps once
            ' per run.
            If irun = 1 And iinsubset = 1 Then
                myLRSProgress.ProgressBar1.Minimum = 0
                myLRSProgress.ProgressBar1.Maximum = ninsubset * nStochasticRuns
                myLRSProgress.ProgressBar1.Step = 1
                myLRSProgress.Show()
            End If
            myLRSProgress.ProgressBar1.PerformStep()
            myLRSProgress.lblUpdate2.Text = "Mondrian is currently on run number " & iinsubset & " out of " & ninsubset
            myLRSProgress.Refresh()
        End If
        ' ReDim without Preserve clears every plant and grid array to 0 at the start of each
        ' replicate run. The zeroed x location is what the slot searches treat as a free slot.
        ' This must follow ParaAssign so the new sizes are used.
        ReDim pil(5, maxindivs, 2)
        ReDim pgr(5, maxindivs, 5)
        ReDim pga(5, maxgenets)
        ReDim PIP(5, maxindivs, 7)
        ReDim Phgt(5, maxindivs)
        ReDim Pdsubmerged(5, maxindivs)
        ReDim GCP(25, 25, 10)
        ReDim iindmax(5)
        ReDim igenmax(5)
        ReDim AGLvertdim(2)
        ReDim BGLvertdim(2)
        ReDim MUCKvertdim(2)
        ReDim MSOMvertdim(2)

        ' RunInit sets the GCP pools below, and DistrDesign1 places plants, without adding either
        ' to these tallies. Cmassbal and Nmassbal therefore carry those starting stocks as an
        ' offset, and it is their change over time that shows an imbalance.
        EcosCinout = 0.0     'Variable for doing mass bal checks
        EcosNinout = 0.0     'Variable for doing mass bal checks

        'Initialize error counters (for error testing purposes)
        ErrCount = 0
        ErrLast = 0

        ' Runs after the ReDim above, so the hand-entered plants are restored at the start of
        ' every replicate run.
        If PlantDistrOpt = 1 Then DistrDesign1()   ' Initialize the plant numbers and locations, first day of run

        ' LTfloodtally restarts at 0, so high water from a previous run does not carry over.
        LTfloodtally = 0       ' Used to track the flooding mortality
        ' Elevations are in metres, with 0 at the top of the MSOM layer. MSOM reaches down to
        ' MSOMdepth (see VertDimCalcs).
        MSOMdepth = -0.3        ' Initial MSOM depth start
        ' Parameter 331 is per m2; RNP(1) holds the whole-grid total.
        RNP(1) = ParaValue(331) * GridArea      ' Initial DIN in area of grid cells [gN]

        'INITIALIZE ALL GCP POOLS AND STORAGE STRUCTURES
        Dim ix As Short      'x-coordinate index of the GCP grid
        Dim iy As Short      'y-coordinate index of the GCP grid
        For ix = 1 To GridixMax 'Converts the GCP values to the current grid cell scale by multiplication
            For iy = 1 To GridiyMax
                ' GCPinit is per m2. Multiplying by the cell area s^2 gives grams per cell: 400
                ' g/m2 on 0.5 m cells gives 100 g.
                GCP(ix, iy, 1) = GCPinit(1) * (s ^ 2)
                GCP(ix, iy, 2) = GCPinit(2) * (s ^ 2)
                GCP(ix, iy, 3) = GCPinit(3) * (s ^ 2)
                GCP(ix, iy, 5) = GCPinit(5) * (s ^ 2)
                GCP(ix, iy, 6) = GCPinit(6) * (s ^ 2)
                GCP(ix, iy, 7) = GCPinit(7) * (s ^ 2)
                GCP(ix, iy, 8) = GCPinit(8) * (s ^ 2)
                GCP(ix, iy, 9) = GCPinit(9) * (s ^ 2)
                GCP(ix, iy, 10) = GCPinit(10) * (s ^ 2)
            Next iy
        Next ix
        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax
                ' Until the first recomputation on day GSstart - 1, every cell decays litter at
                ' species 1's rate.
                kL(ix, iy) = kLit(1)
            Next iy
        Next ix
    End Sub

    ' ==== ReadInputs - The master procedure to input all data from all input files and output results to testing files ====
    Public Sub ReadInputs()
        ' Functions:      reads in data from parafile, seedfile, scenariofile, and if an ensemble, batchfile, to prepare
        '                 input and output variables values for use throughout the rest of the program.
        ' Calls:          none

        Dim i As Short         ' Index row number in the parameter file
        ' Must run before MondrianMain, which relies on ninsubset, the scenario arrays and the
        ' ParaValue values read here.
        Dim j As Short         ' Index column number in the batch file
        Dim isp As Short       ' Species index in the seed file
        Dim k As Short         ' Species number read from the seed file, not used in the model.
        Dim iyear As Short     ' Index number for each year of input scenario data
        Dim iday As Short      ' Index number for each day of the year of input scenario data
        Dim nParaChangeBLs As Short   ' Number of batch runs

        Dim ParaIndex(475) As Short       ' Array holding parameter index numbers
        Dim ParaNames(475) As String      ' Array holding parameter names
        Dim ParaOutFile As String = ""   ' Parameter echo output filename
        Dim BatchOutFile As String = ""   ' Batch echo output filename

        Dim EchoFlag As Boolean               ' True to write the echo output files

        Dim SppInitPresent(5) As Short 'Used to mark the species with a 1, whether they are in use

        'Read data input files; names from the master interface form
        FileOpen(20, parafile, OpenMode.Input)    'current read input parameter file

        EchoFlag = True
        ' Echo copies of the inputs go to the output folder.
        If EchoFlag = True Then ParaOutFile = outputfolder & "\MondrianParaOut.txt"
        FileOpen(21, ParaOutFile, OpenMode.Output)    ' Output file from the input parameter file
        FileOpen(22, seedfile, OpenMode.Input)                     ' open up input file for the random number seeds to use

        ' Each input file starts with two comment lines, which are kept in OutputComments for the
        ' output headers.
        Input(20, OutputComments(6))
        Input(20, OutputComments(7))
        i = 1
        ' Values go into ParaValue by row position, not by the index number read into ParaIndex, which is
        ' only echoed. The parameter file must therefore list parameters 1, 2, 3 ... in order with
        ' no gaps, and hold no more than 475 rows.
        While Not EOF(20)
            Input(20, ParaIndex(i))
            Input(20, ParaNames(i))
            Input(20, ParaValue(i))
            If EchoFlag = True Then PrintLine(21, i, ParaIndex(i), " ", ParaNames(i), " ", ParaValue(i))
            i += 1
        End While

        Input(22, OutputComments(3))     ' User seeds file comments
        Input(22, OutputComments(4))
        ' After the comments, the seed file holds sppcomb, then for each of 5 species: number,
        ' name, in-use flag, SppInitNum, SppInitYr, SppInitCohorts, SppInitInterval and
        ' SppBckgndNum.
        Input(22, sppcomb)               ' Species combination index being analyzed
        For isp = 1 To 5
            Input(22, k)
            Input(22, SppName(isp))                 ' Species name
            Input(22, SppInitPresent(isp))
            Input(22, SppInitNum(isp))      ' number of initial individuals in each cohort
            ' The in-use flag only clears the cohort count. SppBckgndNum is read regardless, so a
            ' species switched off here can still get background plants.
            If SppInitPresent(isp) = 0 Then SppInitNum(isp) = 0  ' A way of turning the species OFF
            Input(22, SppInitYr(isp))       ' Year that cohorts of new individuals will be created
            Input(22, SppInitCohorts(isp))  ' Number of successive cohorts that will be created
            Input(22, SppInitInterval(isp)) ' Time interval (in years) between creation of cohorts
            Input(22, SppBckgndNum(isp))
        Next isp

        FileOpen(25, scenariofile, OpenMode.Input) 'Input water level and N input file
        Input(25, OutputComments(12))               ' User comments read in from Scenario file
        Input(25, OutputComments(13))

        ' Each record is year, day, water level and land N input. Year is the model run year (1 to
        ' 100) and day is 1 to 365. Days not listed keep their previous value, which is 0 on the
        ' first read.
        Do While Not EOF(25)
            Input(25, iyear)
            Input(25, iday)
            Input(25, Waterlvl(iyear, iday))
            Input(25, NinputLand(iyear, iday))
        Loop

        If LargeRunSet Then
            FileOpen(23, batchfile, OpenMode.Input)                   ' Batch run input file
            Input(23, OutputComments(9))       ' User batch comments from input file
            Input(23, OutputComments(10))
            If EchoFlag = True Then BatchOutFile = outputfolder & "\MondrianBatchOut.txt"
            FileOpen(24, BatchOutFile, OpenMode.Output)                        ' For storing a list of variables used in Batch Run output

            ' The batch header lists up to 15 parameter numbers, and the list ends at the first 0.
            ' For example, 21, 353, 0 ... gives nLRParaChangVars = 2.
            Input(23, nParaChangeBLs)
            nLRParaChangVars = 15
            For j = 1 To 15
                Input(23, LRParaChangeIndex(j))
                If LRParaChangeIndex(j) = 0 And nLRParaChangVars = 15 Then nLRParaChangVars = j - 1
            Next j
            If EchoFlag = True Then
                Print(24, nParaChangeBLs)
                Print(24, " ")
                For j = 1 To 15
                    Print(24, LRParaChangeIndex(j))
                    Print(24, " ")
                Next j
                PrintLine(24)
            End If
            ' The second header line starts with a count that is read and discarded, then holds
            ' the 15 column names.
            Input(23, nParaChangeBLs)
            For j = 1 To 15
                Input(23, LRParaChangeName(j))
            Next j
            If EchoFlag = True Then
                Print(24, nParaChangeBLs)
                Print(24, " ")
                For j = 1 To 15
                    Print(24, LRParaChangeName(j))
                    Print(24, " ")
                Next j
                PrintLine(24)
            End If
            i = 1
            ' Each row is a run number followed by 15 values, one per header column, even when
            ' fewer parameters change.
            Do While Not EOF(23)
                Input(23, nParaChangeBLs)       'Reads in the batch run number
                For j = 1 To 15
                    Input(23, LRParaChangeVals(i, j))    'Reads in parameter values for the various runs
                Next j
                i += 1
            Loop

            ' ninsubset is the run number on the last row read, not a row count. Rows are stored
            ' in file order and used as row iinsubset, so the run numbers must go 1, 2, 3 ... with
            ' no gaps. At most 250 rows fit.
            ninsubset = nParaChangeBLs
            If EchoFlag = True Then
                For i = 1 To ninsubset
                    Print(24, i)
                    Print(24, " ")
                    For j = 1 To 15
                        Print(24, LRParaChangeVals(i, j))
                        Print(24, " ")
                    Next j
                    PrintLine(24, " ")
                Next i
            End If
            FileClose(23)
            FileClose(24)
        Else
            ninsubset = 1
        End If

        FileClose(20)                 ' Terminate input data reads from all files
        FileClose(21)
        FileClose(22)
        FileClose(25)

    End Sub

    ' ==== ParaRevise - To change parameter values before they go into the model, if Batch runs are being done. ====
    Private Sub ParaRevise(iinsubset As Short)
        ' Called by MondrianMain
        ' Calls:        nothing
        ' Functions:    changes the parameter values that are to be altered for a batch set of runs

        Dim i As Short     ' Parameter number
        Dim j As Short     ' Index of the changed parameter in the batch file

        ' Overwrites each listed parameter with its value from batch row iinsubset. Index list 21,
        ' 353 with row values 0.3, 0.02 sets ParaValue(21) = 0.3 and ParaValue(353) = 0.02. Every
        ' listed parameter is set on every row, so no value from an earlier row survives.
        For i = 1 To 475
            For j = 1 To nLRParaChangVars
                If LRParaChangeIndex(j) = i Then ParaValue(i) = LRParaChangeVals(iinsubset, j)
            Next j
        Next i


    End Sub

    ' ==== ParaAssign - To establish how data extracted from the data files relates to the variables in the model ====
    Private Sub ParaAssign()

        ' This also sets the array limits and grid size, so it must run before RunInit.
        ' Per-species values come in blocks of ten, with the last digit as the species: 21 to 25
        ' are kLit for species 1 to 5.
        ncells = ParaValue(1)                        ' Number of cells with GCP tracked in the grid
        s = ParaValue(2)                             ' x,y dimensions of grid cells for GCP tracking
        nStochasticRuns = ParaValue(3)               ' Number of replicate runs that should be done in a stochastic ensemble
        maxindivs = ParaValue(4)                     ' Number of rows in the individual masses matrix
        maxgenets = ParaValue(5)                     ' Max number of genets per species during a full model run
        ' The grid is square, with CInt(Sqrt(ncells)) cells per side, and must not exceed 25 per
        ' side because of the GCP and gckcalcs bounds. ncells should be a perfect square, because
        ' LitterfallSpat and DetritalDyn divide by ncells itself. For example, ncells = 50 gives a
        ' 7 x 7 grid of 49 cells.
        GridixMax = CInt(Math.Sqrt(ncells))          ' Maximum value for x in grid coordinates; varies from 1 to GridixMax
        GridiyMax = GridixMax                        ' Maximum value for y in grid coordinates; varies from 1 to GridiyMax
        ' Model area in m2: 10 cells per side of 0.5 m give 25 m2.
        GridArea = (GridixMax * s) ^ 2               ' Model area [m2]
        PlantLitProp(1) = ParaValue(11)              ' Proportion of standing dead AG biomass that goes to litter each year (11 to 15)
        PlantLitProp(2) = ParaValue(12)
        PlantLitProp(3) = ParaValue(13)
        PlantLitProp(4) = ParaValue(14)
        PlantLitProp(5) = ParaValue(15)
        kLit(1) = ParaValue(21)                      ' Decomposition rate factor for litter (21-25)
        kLit(2) = ParaValue(22)
        kLit(3) = ParaValue(23)
        kLit(4) = ParaValue(24)
        kLit(5) = ParaValue(25)
        relGrate(1) = ParaValue(31)                  ' The relative growth rate under unlimited N conditions (31-35)
        relGrate(2) = ParaValue(32)
        relGrate(3) = ParaValue(33)
        relGrate(4) = ParaValue(34)
        relGrate(5) = ParaValue(35)
        PlantType(1) = ParaValue(41)                 ' Plant type (41-45)
        PlantType(2) = ParaValue(42)
        PlantType(3) = ParaValue(43)
        PlantType(4) = ParaValue(44)
        PlantType(5) = ParaValue(45)
        initRamC(1) = ParaValue(51)                  ' Initial total ramet biomass (51-55)
        initRamC(2) = ParaValue(52)
        initRamC(3) = ParaValue(53)
        initRamC(4) = ParaValue(54)
        initRamC(5) = ParaValue(55)
        initBGCNrat(1) = ParaValue(61)               ' Initial BG plant tissue C:N ratio (61-65)
        initBGCNrat(2) = ParaValue(62)
        initBGCNrat(3) = ParaValue(63)
        initBGCNrat(4) = ParaValue(64)
        initBGCNrat(5) = ParaValue(65)
        initAGCNrat(1) = ParaValue(71)               ' Initial aboveground tissue C:N ratio (71-75)
        initAGCNrat(2) = ParaValue(72)
        initAGCNrat(3) = ParaValue(73)
        initAGCNrat(4) = ParaValue(74)
        initAGCNrat(5) = ParaValue(75)
        maxPlantBGC(1) = ParaValue(81)               ' Max BG ramet C mass [gC] (81-85)
        maxPlantBGC(2) = ParaValue(82)
        maxPlantBGC(3) = ParaValue(83)
        maxPlantBGC(4) = ParaValue(84)
        maxPlantBGC(5) = ParaValue(85)
        maxPlantAGC(1) = ParaValue(91)               ' Max Aboveground stem C mass in gC/ramet (91-95)
        maxPlantAGC(2) = ParaValue(92)
        maxPlantAGC(3) = ParaValue(93)
        maxPlantAGC(4) = ParaValue(94)
        maxPlantAGC(5) = ParaValue(95)
        resorbProp(1) = ParaValue(101)               ' Prop of AG N resorbed before senesc [prop] (101-105)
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
        maxLongev(1) = CShort(ParaValue(131))        ' Maximum belowground plant part longevity in yrs (131-135)
        maxLongev(2) = CShort(ParaValue(132))
        maxLongev(3) = CShort(ParaValue(133))
        maxLongev(4) = CShort(ParaValue(134))
        maxLongev(5) = CShort(ParaValue(135))
        AGEstparmA(1) = ParaValue(141)             ' A-parameter in proportion of BGC need calc [g/m2] (141-145)
        AGEstparmA(2) = ParaValue(142)
        AGEstparmA(3) = ParaValue(143)
        AGEstparmA(4) = ParaValue(144)
        AGEstparmA(5) = ParaValue(145)
        CallocBGprop(1) = ParaValue(151)             ' Prop of annual NPP maturing that goes to a new BG part (151-155)
        CallocBGprop(2) = ParaValue(152)
        CallocBGprop(3) = ParaValue(153)
        CallocBGprop(4) = ParaValue(154)
        CallocBGprop(5) = ParaValue(155)
        ' Degrees are converted to radians using 3.14, so 90 degrees gives 1.570 rad.
        MaxVRangle(1) = (3.14 / 180) * ParaValue(161)     ' Max angle of rhizome growth direction, degrees converted to rads (161-165)
        MaxVRangle(2) = (3.14 / 180) * ParaValue(162)
        MaxVRangle(3) = (3.14 / 180) * ParaValue(163)
        MaxVRangle(4) = (3.14 / 180) * ParaValue(164)
        MaxVRangle(5) = (3.14 / 180) * ParaValue(165)
        cidist(1) = ParaValue(171)                   ' Intraclonal distance in m (171-175)
        cidist(2) = ParaValue(172)
        cidist(3) = ParaValue(173)
        cidist(4) = ParaValue(174)
        cidist(5) = ParaValue(175)
        PBGCNNmin(1) = ParaValue(181)                ' Minimum proportion of BG C needed for a new AG stem (181-185)
        PBGCNNmin(2) = ParaValue(182)
        PBGCNNmin(3) = ParaValue(183)
        PBGCNNmin(4) = ParaValue(184)
        PBGCNNmin(5) = ParaValue(185)
        SubsidyPar(1) = ParaValue(191)
        SubsidyPar(2) = ParaValue(192)
        SubsidyPar(3) = ParaValue(193)
        SubsidyPar(4) = ParaValue(194)
        SubsidyPar(5) = ParaValue(195)
        AlloBioHgtA(1) = ParaValue(201)              ' A parameter for biomass-height allometric equation (Imhof et al 2006)
        AlloBioHgtA(2) = ParaValue(202)
        AlloBioHgtA(3) = ParaValue(203)
        AlloBioHgtA(4) = ParaValue(204)
        AlloBioHgtA(5) = ParaValue(205)
        AlloBioHgtB(1) = ParaValue(211)              ' B parameter for biomass-height allometric equation
        AlloBioHgtB(2) = ParaValue(212)
        AlloBioHgtB(3) = ParaValue(213)
        AlloBioHgtB(4) = ParaValue(214)
        AlloBioHgtB(5) = ParaValue(215)
        LgtExtCurveA(1) = ParaValue(221)              ' For Exp'l decay function for light extinction curve
        LgtExtCurveA(2) = ParaValue(222)
        LgtExtCurveA(3) = ParaValue(223)
        LgtExtCurveA(4) = ParaValue(224)
        LgtExtCurveA(5) = ParaValue(225)
        LgtExtCurveB(1) = ParaValue(231)      ' For Exp'l decay function for light extinction curve
        LgtExtCurveB(2) = ParaValue(232)
        LgtExtCurveB(3) = ParaValue(233)
        LgtExtCurveB(4) = ParaValue(234)
        LgtExtCurveB(5) = ParaValue(235)
        LgtExtCurveC(1) = ParaValue(241)      ' For Exp'l decay function for light extinction curve
        LgtExtCurveC(2) = ParaValue(242)
        LgtExtCurveC(3) = ParaValue(243)
        LgtExtCurveC(4) = ParaValue(244)
        LgtExtCurveC(5) = ParaValue(245)
        LgtEHeight(1) = ParaValue(251)              ' For layering for light shading effects (Imhof et al 2006).
        LgtEHeight(2) = ParaValue(252)
        LgtEHeight(3) = ParaValue(253)
        LgtEHeight(4) = ParaValue(254)
        LgtEHeight(5) = ParaValue(255)
        BioFullShade(1) = ParaValue(261)              ' AG biomass needed to be 100% shaded [g/m2]
        BioFullShade(2) = ParaValue(262)
        BioFullShade(3) = ParaValue(263)
        BioFullShade(4) = ParaValue(264)
        BioFullShade(5) = ParaValue(265)
        FloodMortDays(1) = ParaValue(271)
        FloodMortDays(2) = ParaValue(272)
        FloodMortDays(3) = ParaValue(273)
        FloodMortDays(4) = ParaValue(274)
        FloodMortDays(5) = ParaValue(275)
        CIDistCostParm = ParaValue(301)         ' A parameter in cidist mass and N cost
        BGpersist = CShort(ParaValue(302))           ' Number of years that belowground tissue can survive with dead AG tissue
        LgtCompPrintDay = CShort(ParaValue(304))       ' Day of year that light competition printing starts
        LTflooddepth = ParaValue(305)           ' Long-term flooding depth [m]
        GCPinit(1) = ParaValue(321)             ' Initial values for mass values in the GCP pools [g/m2].
        GCPinit(2) = ParaValue(322)
        GCPinit(3) = ParaValue(323)
        GCPinit(4) = ParaValue(324)
        GCPinit(5) = ParaValue(325)
        GCPinit(6) = ParaValue(326)
        GCPinit(7) = ParaValue(327)
        GCPinit(8) = ParaValue(328)
        GCPinit(9) = ParaValue(329)
        GCPinit(10) = ParaValue(330)
        RNPINexprop = ParaValue(351)            ' Proportion of RNP mineral N that flows out from the system
        DetExpProp = ParaValue(352)             ' Proportion of GCP litter detritus that flows out from the system [/yr]
        kMSOM = ParaValue(353)                  ' MSOM decomp rate constant
        GCPhumProp = ParaValue(354)             ' Proportion of GCP litter detritus that is humified
        LitCritCNRat = ParaValue(355)           ' Lit critical C:N ratio [gC/gN]
        HumifCNrat = ParaValue(356)             ' Value of GCP litter C:N ratio below which humification occurs [gC/gN]
        TeffLitOMparm = ParaValue(358)          ' T effect litter-OM parameter value
        kMUCK = ParaValue(359)                  ' Muck decomp rate constant
        kBioturb = ParaValue(360)               ' Bioturbation rate
        bdAGL = ParaValue(361)                  ' AboveGround Litter bulk density [g/cm3]
        bdBGL = ParaValue(362)                  ' BelowGround Litter bulk density [g/cm3]
        bdMUCK = ParaValue(363)                 ' MUCK bulk density [g/cm3]
        bdMSOM = ParaValue(364)                 ' MSOM bulk density [g/cm3]
        cconcMUCK = ParaValue(365)              ' C concentration in the MUCK layer
        cconcMSOM = ParaValue(366)              ' C concentration in the MSOM layer
        cconcTissue = ParaValue(367)            ' Carbon concentration in plant tissue
        BGLspread = ParaValue(368)              ' The spread of BG litter, when MUCK layer is not present [m]
        LitAnmod = ParaValue(369)               ' Litter anisotropy modifier
        MuckAnmod = ParaValue(370)              ' Muck anisotropy modifier
        MSOMAnmod = ParaValue(371)              ' MSOM anisotropy modifier
        Baseyear = CShort(ParaValue(381))       ' Base year for input scenario data
        Runyears = CShort(ParaValue(382))       ' Number of years to be run in each set of model runs
        TambAnnAvgStart = ParaValue(383)        ' Starting average annual Tamb [deg C]
        TambAnnAvgEnd = ParaValue(384)          ' Ending average annual Tamb [deg C]
        TambMaxDev = ParaValue(385)             ' Maximum deviation from annual avg Tamb using a cosine curve [deg C]
        NinputLandMult = ParaValue(386)         ' Factor used to multiply the land N input value
        NinputPpt = ParaValue(388)              ' N input as rainfall [gN/m2 of doc surface/yr]
        GSstart = CShort(ParaValue(389))        ' Day of the year that the GS starts
        GSend = CShort(ParaValue(390))          ' Day of the year that the GS ends
        BioCutStartYr = CShort(ParaValue(401))  ' Start year of experimental biomass cutting treatments
        BioCutEndYr = CShort(ParaValue(402))    ' End year of experimental biomass cutting treatments
        BioCutDay(1) = CShort(ParaValue(403))   ' Days when cutting occurs
        BioCutDay(2) = CShort(ParaValue(404))
        BioCutDay(3) = CShort(ParaValue(405))
        BioCutDay(4) = CShort(ParaValue(406))
        BioCutDay(5) = CShort(ParaValue(407))
        BioCutHeight = ParaValue(408)           ' Height above mud SOM that biomass is cut
        BioCutRemoval = CShort(ParaValue(409))  ' Fate of clipped mass, 1 = removed
        HbcideStartYr = CShort(ParaValue(411))  ' Start year of experimental herbicide treatments
        HbcideEndYr = CShort(ParaValue(412))    ' End year of experimental herbicide treatments
        HbcideDay(1) = CShort(ParaValue(413))   ' Days when Herbicide treatment occurs
        HbcideDay(2) = CShort(ParaValue(414))
        HbcideDay(3) = CShort(ParaValue(415))
        HbcideDay(4) = CShort(ParaValue(416))
        HbcideDay(5) = CShort(ParaValue(417))
        HbcidePen = ParaValue(418)              ' Height of mass killed
        BurnTrStartYr = CShort(ParaValue(421)) ' Start year of experimental biomass burning treatments [year]
        BurnTrEndYr = CShort(ParaValue(422))   ' End year of experimental biomass burning treatments [year]
        BurnTrDay(1) = CShort(ParaValue(423))   ' Days when Burn Treatment occurs
        BurnTrDay(2) = CShort(ParaValue(424))
        BurnTrDay(3) = CShort(ParaValue(425))
        BurnTrDay(4) = CShort(ParaValue(426))
        BurnTrDay(5) = CShort(ParaValue(427))
        BurnTrLitSev = ParaValue(428)           ' Burn severity for standing litter: proportional height of AG standing litter that is removed in a fire
        ' Capped so some litter depth is always left unburned, keeping BurnTrHeight above 0 while
        ' litter is present.
        If BurnTrLitSev > 0.99 Then BurnTrLitSev = 0.99
        BurnTrNVol = ParaValue(429)             ' Proportion of N in aboveground biomass that is volatile
        BurnTrLiveEff = ParaValue(430)          ' Fire burn efficiency for green biomass: 0 = no live veg. is killed

        ' Each option is on only when its parameter converts to exactly 1. CShort rounds, so 0.6
        ' also switches it on.
        LitSuppressVR = False
        If CShort(ParaValue(451)) = 1 Then LitSuppressVR = True
        LitSpatDistr = CShort(ParaValue(452))          ' Type of spatial distribution for litter, 1 to 2 [-]
        TeffLit = False
        If CShort(ParaValue(453)) = 1 Then TeffLit = True   ' Option to raise litter decomp rate with higher temperatures
        TeffOM = False
        If CShort(ParaValue(454)) = 1 Then TeffOM = True   ' Option to raise OM decomp rates with higher temperatures
        TeffLitOM = False
        If CShort(ParaValue(455)) = 1 Then TeffLitOM = True   ' Option for litter effects on OM temperature
        TeffSeas = False
        If CShort(ParaValue(456)) = 1 Then TeffSeas = True  ' Option to vary temperature with the season
        PlantDistrOpt = CShort(ParaValue(457))         ' Option chosen for initial plant distribution on grid: Option 1 = design (manual); Option 2 = random placement.
        LgtComp = False
        If CShort(ParaValue(458)) = 1 Then LgtComp = True  ' Option to create light competition effect (T/F)
        FloodMortality = False
        If CShort(ParaValue(459)) = 1 Then FloodMortality = True  ' Option for flood-related mortality (T/F)
    End Sub

    ' ==== YearInit - Initialization procedure for stuff that resets to 0 each model year ====
    Private Sub YearInit(iyr As Short)
        ' Called by:   MondrianMain
        ' Calls:       nothing

        Dim isp As Short        ' species number index
        Dim iind As Short       ' Individual (ramet) index
        Dim ix As Short         ' x-coordinate index value in the gckcalc array
        Dim iy As Short         ' y-coordinate index value in the gckcalc array

        'progress bar code added here:
        If LargeRunSet = True Then
            myLRSProgress.Refresh()
        Else
            myProgress.ProgressBar1.Value = iyr   ' update the run year for each progress bar update
            myProgress.lblYear.Text = "Year = " & iyr
            myProgress.Refresh()
        End If

        ' Set sum variables to 0
        NtransYr = 0
        NhydexpYr = 0
        NUptakeYr = 0
        NinfluxYr = 0
        NinfluxLandYr = 0
        NdetexpYr = 0
        NAGltrfallYr = 0
        NBGltrfallYr = 0
        LitNminYr = 0
        MSOMNminYr = 0
        MUCKNminYr = 0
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
        For isp = 1 To 5
            CNPPYrSpp(isp) = 0
            CANPPYrSpp(isp) = 0
        Next isp
        For isp = 1 To 5
            For iind = 1 To 25
                LFASpp(isp, iind) = 0
            Next iind
        Next isp
        ErrCount = 0
        ErrLast = 0
        For isp = 1 To 5
            PropBGCNneedAnnTot(isp) = 0.0
            PropBGCNneedAnnNum(isp) = 0
            RGRLgtModSum(isp) = 0.0
            RGRLgtModNum(isp) = 0
        Next isp

        ' Zero out values for the litter decay constant calcs:
        For ix = 1 To GridixMax
            ' Clearing these makes the litter decay constant set on day GSstart - 1 depend only on
            ' litter that fell this year before that day.
            For iy = 1 To GridiyMax
                gckcalcs(ix, iy, 1) = 0.0
                gckcalcs(ix, iy, 2) = 0.0
            Next iy
        Next ix

        ' Submersion streaks do not carry over from one year to the next.
        For isp = 1 To 5
            For iind = 1 To iindmax(isp)
                Pdsubmerged(isp, iind) = 0
            Next iind
        Next isp

    End Sub

    ''' <summary>
    ''' Resets the daily flux totals and sets the three management flags for the day.
    ''' </summary>
    Private Sub DayInit(iyr As Integer, iday As Integer)
        ' Set sum variables to 0
        ' Called by      MondrianMain
        ' Calls:         nothing
        Dim isp As Short     ' Species index

        For isp = 1 To 5
            CNPPDaySpp(isp) = 0.0   ' Sum value for daily net primary productivity by plant species
        Next isp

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

        Dim ic As Integer   ' Index for treatment days [-]

        'Set days when biomass is cut
        BioCut = False      ' Whether biomass is being cut or not
        ' A treatment runs on any of its five listed days, in years StartYr to EndYr inclusive. A
        ' start year of 0 turns it off, and a listed day of 0 never matches. For example, years 3
        ' to 5 with day 200 cut on day 200 of years 3, 4 and 5.
        If iyr >= BioCutStartYr And iyr <= BioCutEndYr Then
            For ic = 1 To 5
                If BioCutDay(ic) = iday Then BioCut = True
            Next ic
        End If
        If BioCutStartYr = 0 Then BioCut = False

        'Set days when Herbicide treatment occurs
        Hbcide = False      ' Whether Herbicide treatment is being applied
        If iyr >= HbcideStartYr And iyr <= HbcideEndYr Then
            For ic = 1 To 5
                If HbcideDay(ic) = iday Then Hbcide = True
            Next ic
        End If
        If HbcideStartYr = 0 Then Hbcide = False

        'Set days when Burn Treatment occurs
        BurnTr = False      ' Whether Burn treatment is being applied
        If iyr >= BurnTrStartYr And iyr <= BurnTrEndYr Then
            For ic = 1 To 5
                If BurnTrDay(ic) = iday Then BurnTr = True
            Next ic
        End If
        If BurnTrStartYr = 0 Then BurnTr = False
    End Sub

    ' ==== NutrientInputs - Daily mass inputs of nitrogen ====
    Private Sub NutrientInputs(iyr As Integer, iday As Integer)
        ' Called by:  MondrianMain
        ' Calls:      nothing

        Dim ninput As Single     ' Total N input that day [gN]
        Dim NinputMassLand As Single    ' Amount of N input mass from land runoff that day [gN]
        Dim NinputMassPpt As Single    ' Amount of N input mass from pptn that day [gN]

        'This routine takes the N input from the input scenario data, applies the N input multiplier,
        '   and then applies the grid area multiplier
        NinputMassLand = (NinputLand(iyr, iday) * NinputLandMult) * GridArea
        ' Land input is g N/m2/day times the multiplier and the grid area. Rainfall N is an annual
        ' rate spread evenly over 365 days, so 1 g N/m2/yr on 25 m2 adds about 0.0685 g N a day.
        NinputMassPpt = NinputPpt * GridArea / 365

        ninput = NinputMassLand + NinputMassPpt
        RNP(1) += ninput
        NinfluxYr += ninput / GridArea
        NinfluxLandYr += NinputMassLand / GridArea

        ' All input goes to RNP(1) as mineral N and counts as an ecosystem input.
        EcosNinout += ninput
    End Sub


    ' ==== NutrientTrans - N exchanged between mineral N in the RNP pool and the GCP pool ====
    Private Sub NutrientTrans()
        ' Called by:  MondrianMain
        ' Calls:      nothing

        Dim ix As Short          ' X-coordinate index for the GCP grid of cells
        Dim iy As Short          ' Y-coordinate index for the GCP grid of cells
        Dim RNPave As Double     ' Average DIN of the RNP pool [gN/m2]
        Dim ANfromRNP As Double  ' DIN in the grid cell [gN/m2]
        Dim DiffAave As Double   ' Difference between the grid cell DIN and the RNP average [gN/m2]
        Dim NfromRNP As Double   ' Total N mass moved from the grid cell to the RNP pool [gN]
        Dim Ntransferred As Double

        ' The grid average is taken once, before any cell moves N, so every cell is pulled toward
        ' the same start-of-day value. Each cell moves half of its difference. With s = 0.5 m, a
        ' cell holding 0.1 g (0.4 g/m2) against an average of 0.2 g/m2 sends 0.2 * 0.25 / 2 =
        ' 0.025 g to RNP; a cell below the average draws N back.
        RNPave = (RNP(1) / GridArea)   ' calculate the ideal average for the GCP cell to have
        Ntransferred = 0

        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax

                ANfromRNP = (GCP(ix, iy, 3) / s ^ 2)          'For making an average grid-sq value
                DiffAave = ANfromRNP - RNPave
                NfromRNP = DiffAave * (s ^ 2) / 2
                GCP(ix, iy, 3) = (GCP(ix, iy, 3) - NfromRNP)  'Shift the nutrients
                RNP(1) = RNP(1) + NfromRNP
                Ntransferred += NfromRNP

                ' Small negative values from rounding are set to 0; those below -0.00002 g are
                ' logged as errors.
                If RNP(1) < 0.0 Then
                    If RNP(1) < -0.00002 Then
                        ErrCount = ErrCount + 1
                        ErrLast = 1
                    End If
                    RNP(1) = 0.0
                End If
                If GCP(ix, iy, 3) < 0.0 Then
                    If GCP(ix, iy, 3) < -0.00002 Then
                        ErrCount = ErrCount + 1
                        ErrLast = 3
                    End If
                    GCP(ix, iy, 3) = 0.0
                End If
            Next iy
        Next ix

        ' RNP must have changed by exactly the net transfer, within 0.0005 g. Clamping above
        ' breaks that equality and is logged as error 2.
        If Math.Abs(RNP(1) - (RNPave * GridArea) - Ntransferred) > 0.0005 Then
            ErrCount = ErrCount + 1
            ErrLast = 2
        End If

        ' Net signed transfer per m2; flows out of cells count as positive.
        NtransYr += (Ntransferred / GridArea)
    End Sub

    ' ==== NutrientExport - Daily loss of nitrogen out of the system by hydrologic export ====
    Private Sub NutrientExport()
        ' Called by:  MondrianMain
        ' Calls:      nothing
        Dim exportN As Single      ' Amount of dissolved mineral N exported [gN]

        ' A fixed share of RNP leaves each day, so RNPINexprop is a daily fraction: 0.01 of 10 g
        ' exports 0.1 g. This runs after uptake, so export acts on what the plants left.
        exportN = RNP(1) * RNPINexprop
        RNP(1) -= exportN

        NhydexpYr += (exportN / GridArea)

        EcosNinout -= exportN
    End Sub

    ' ==== BGNUptake - Uptake of N from the GCP pool by live belowground plants during the growing season ====
    Private Sub BGNUptake()
        ' Called by:  MondrianMain
        ' Calls:      nothing
        Dim isp As Short        ' Species index
        Dim iind As Short       ' Individual index
        Dim ix As Short         ' x-coordinate index of the GCP grid
        Dim iy As Short         ' y-coordinate index of the GCP grid

        Dim Nupta As Single     ' N uptake, corrected by the nutrient limitation factor [gN]
        Dim BGNupt As Single        ' Total N uptake for the system BG part for one day [gN/m2]
        Dim PlantBGC As Single     ' BG live C of the individual [gC]
        Dim PlantBGN As Single  ' BG live N of the individual [gN]
        Dim BGNupta As Single   ' Potential BG N uptake for one individual ramet for a day [gN]
        Dim NuptakePot(5, maxindivs) As Single ' The potential uptake before it gets multiplied by the LF [gN]

        BGNupt = 0
        Dim inorgN As Single        ' Total potential uptake of all ramets in the current grid sq [gN]
        Dim infocell As Single      ' Amount of inorg N available in the cell [gN]
        Dim nlf As Single           ' Nutrient limitation factor [-]

        ' Two passes per cell. The first adds up the demand of every ramet located in the cell.
        ' The second scales each demand so the cell never gives up more than 90% of its inorganic
        ' N.
        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax
                inorgN = 0.0
                ' Calculate the potential uptake of each individual in that gridsq.
                For isp = 1 To 5
                    For iind = 1 To iindmax(isp)
                        PlantBGC = PIP(isp, iind, 3)
                        PlantBGN = PIP(isp, iind, 4)
                        If PlantBGC > 0.0 Then
                            If (Int(pil(isp, iind, 1) / s) + 1) = ix And (Int(pil(isp, iind, 2) / s) + 1) = iy Then
                                ' Demand is BG C times relGrate at the BG C:N ratio. It is capped
                                ' so BG N stays at or below the N of a full-size BG part. BG C 20,
                                ' relGrate 0.05 and ratio 40 ask for 0.025 g N; but if the cap is
                                ' 1.25 g and the ramet holds 1.24 g, it asks for only 0.01 g.
                                BGNupta = PlantBGC * relGrate(isp) / initBGCNrat(isp)
                                'The if conditional below makes sure that the plant N in the BG will not exceed max BG plant N
                                If (BGNupta + PlantBGN) > maxPlantBGC(isp) / initBGCNrat(isp) Then
                                    BGNupta = maxPlantBGC(isp) / initBGCNrat(isp) - PlantBGN
                                End If
                                inorgN += BGNupta
                                NuptakePot(isp, iind) = BGNupta
                            End If
                        End If
                    Next iind
                Next isp
                ' Calculate total BGNup limit conditions
                infocell = GCP(ix, iy, 3)

                ' Limitation factor: a demand of 0.5 g against 0.4 g in the cell gives 0.9 * 0.4 /
                ' 0.5 = 0.72.
                If inorgN > (0.9 * infocell) Then
                    nlf = 0.9 * infocell / inorgN
                Else
                    nlf = 1.0
                End If

                For isp = 1 To 5
                    For iind = 1 To iindmax(isp)
                        PlantBGC = PIP(isp, iind, 3)
                        PlantBGN = PIP(isp, iind, 4)
                        If PlantBGC > 0.0 Then
                            If (Int(pil(isp, iind, 1) / s) + 1) = ix And (Int(pil(isp, iind, 2) / s) + 1) = iy Then
                                Nupta = nlf * NuptakePot(isp, iind)
                                If GCP(ix, iy, 3) < 0.0 Then
                                    If GCP(ix, iy, 3) < -0.00001 Then
                                        ErrCount = ErrCount + 1
                                        ErrLast = 3
                                    End If
                                    GCP(ix, iy, 3) = 0.0
                                End If
                                ' If the cell still runs short, the ramet takes 90% of what
                                ' remains, so the pool is not emptied.
                                If Nupta > GCP(ix, iy, 3) Then Nupta = 0.9 * GCP(ix, iy, 3)
                                PIP(isp, iind, 4) += Nupta
                                GCP(ix, iy, 3) -= Nupta
                                If GCP(ix, iy, 3) < 0.0 Then
                                    ErrCount = ErrCount + 1
                                    ErrLast = 3
                                End If
                                ' Counter 1 is counted per ramet per day whenever uptake was
                                ' scaled back.
                                If nlf < 1.0 Then LFASpp(isp, 1) += 1
                                BGNupt += (Nupta / GridArea)
                            End If
                        End If
                    Next iind
                Next isp
            Next iy
        Next ix
        NUptakeYr += BGNupt
    End Sub

    ' ==== AGStemEstablish - Attempts Establishment of a new AG stem if there is enough live BG mass on iday ====
    Private Sub AGStemEstablish(iday As Short)
        Dim isp As Short                ' Plant species index
        Dim iind As Short   ' Ramet (individual) number index
        Dim iindp(5) As Short  ' Index for parent individuals (up to 5 generations back) [-]
        Dim foundparent As Boolean  ' Parent found
        Dim ix As Short                 ' X-coordinate index of the grid cell map
        Dim iy As Short                 ' Y-coordinate index of the grid cell map
        Dim BGCneed As Single           ' Proportion of BG C needed so that an AG stem can be established
        Dim AGEstCTest As Boolean   ' Establish aboveground stem test result based on C
        Dim AGEstNtest As Boolean   ' Establish aboveground stem test result based on N

        For isp = 1 To 5
            For iind = 1 To iindmax(isp)
                ' Only ramets with live BG, no green shoot and no standing dead may start a stem,
                ' so last year's dead shoot must have fallen as litter first.
                If PIP(isp, iind, 3) > 0.0 And PIP(isp, iind, 1) = 0.0 And PIP(isp, iind, 6) = 0.0 Then
                    ix = CShort(Int(pil(isp, iind, 1) / s) + 1)         ' Finds the ix location in the grid cell map
                    iy = CShort(Int(pil(isp, iind, 2) / s) + 1)         ' Finds the iy location in the grid cell map
                    If LitSuppressVR = True Then
                        ' Litter per m2 times AGEstparmA raises the share needed, bounded to
                        ' PBGCNNmin to 0.9. For example, 100 g of litter on a 0.25 m2 cell is 400
                        ' g/m2, and with A = 0.001 the need is 0.4.
                        BGCneed = (GCP(ix, iy, 1) * AGEstparmA(isp)) / (s ^ 2)
                        If BGCneed < PBGCNNmin(isp) Then
                            BGCneed = PBGCNNmin(isp)
                        ElseIf BGCneed > 0.9 Then
                            BGCneed = 0.9    ' Just in case
                        End If
                    Else
                        BGCneed = PBGCNNmin(isp)
                    End If
                    ' The annual mean of the need is printed in file 11.
                    PropBGCNneedAnnTot(isp) += BGCneed
                    PropBGCNneedAnnNum(isp) += 1

                    AGStemEstabTest(isp, iind, BGCneed, AGEstCTest, AGEstNtest)
                    If AGEstCTest = True And AGEstNtest = True Then
                        AGStemCreate(isp, iind, BGCneed) ' The routine to actually form a new AG stem
                    ElseIf SubsidyPar(isp) >= 1 Then      ' Check for a parent subsidy
                        ' Failing on its own, the ramet draws on its ancestors one generation at a
                        ' time, up to SubsidyPar generations, and stops at the first success. Each
                        ' ancestor must have live BG and a live green shoot, and a cohort level
                        ' above k is needed to have a k-th ancestor. Transfers already made stay
                        ' with the ramet even if no stem is created.
                        If pgr(isp, iind, 2) > 1 Then
                            foundparent = False
                            FindParent(isp, iind, iindp(1), foundparent)
                            If foundparent = True Then
                                If (PIP(isp, iindp(1), 3) > 0.0 And PIP(isp, iindp(1), 1) > 0.0) Then
                                    ParentSubsidy(isp, iind, iindp(1))                  ' Transfers BG C and N between parent and offspring
                                    AGStemEstabTest(isp, iind, BGCneed, AGEstCTest, AGEstNtest)
                                    If AGEstCTest = True And AGEstNtest = True Then
                                        AGStemCreate(isp, iind, BGCneed)
                                    ElseIf SubsidyPar(isp) >= 2 Then      ' Up to the Grandparent
                                        If pgr(isp, iind, 2) > 2 Then
                                            foundparent = False
                                            FindParent(isp, iindp(1), iindp(2), foundparent)
                                            If foundparent = True Then
                                                If (PIP(isp, iindp(2), 3) > 0.0 And PIP(isp, iindp(2), 1) > 0.0) Then
                                                    ParentSubsidy(isp, iind, iindp(2)) ' Transfers BG C and N between parent and offspring
                                                    AGStemEstabTest(isp, iind, BGCneed, AGEstCTest, AGEstNtest)
                                                    If AGEstCTest = True And AGEstNtest = True Then
                                                        AGStemCreate(isp, iind, BGCneed)
                                                    ElseIf SubsidyPar(isp) >= 3 Then      ' Up through the G-Grandparent
                                                        If pgr(isp, iind, 2) > 3 Then
                                                            foundparent = False
                                                            FindParent(isp, iindp(2), iindp(3), foundparent)
                                                            If foundparent = True Then
                                                                If (PIP(isp, iindp(3), 3) > 0.0 And PIP(isp, iindp(3), 1) > 0.0) Then
                                                                    ParentSubsidy(isp, iind, iindp(3)) ' Transfers BG C and N between parent and offspring
                                                                    AGStemEstabTest(isp, iind, BGCneed, AGEstCTest, AGEstNtest)
                                                                    If AGEstCTest = True And AGEstNtest = True Then
                                                                        AGStemCreate(isp, iind, BGCneed)
                                                                    ElseIf SubsidyPar(isp) >= 4 Then      ' Up through the G-G-Grandparent
                                                                        If pgr(isp, iind, 2) > 4 Then
                                                                            foundparent = False
                                                                            FindParent(isp, iindp(3), iindp(4), foundparent)
                                                                            If foundparent = True Then
                                                                                If (PIP(isp, iindp(4), 3) > 0.0 And PIP(isp, iindp(4), 1) > 0.0) Then
                                                                                    ParentSubsidy(isp, iind, iindp(4)) ' Transfers BG C and N between parent and offspring
                                                                                    AGStemEstabTest(isp, iind, BGCneed, AGEstCTest, AGEstNtest)
                                                                                    If AGEstCTest = True And AGEstNtest = True Then
                                                                                        AGStemCreate(isp, iind, BGCneed)
                                                                                    ElseIf SubsidyPar(isp) >= 5 Then      ' Up through the G-G-G-Grandparent (5 generations total)
                                                                                        If pgr(isp, iind, 2) > 5 Then
                                                                                            foundparent = False
                                                                                            FindParent(isp, iindp(4), iindp(5), foundparent)
                                                                                            If foundparent = True Then
                                                                                                If (PIP(isp, iindp(5), 3) > 0.0 And PIP(isp, iindp(5), 1) > 0.0) Then
                                                                                                    ParentSubsidy(isp, iind, iindp(5)) ' Transfers BG C and N between parent and offspring
                                                                                                    AGStemEstabTest(isp, iind, BGCneed, AGEstCTest, AGEstNtest)
                                                                                                    If AGEstCTest = True And AGEstNtest = True Then
                                                                                                        AGStemCreate(isp, iind, BGCneed)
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
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' === Increment the BG die-off counter if AG live mass is 0 at the end of the growing season ===
                    If PIP(isp, iind, 1) = 0.0 And iday > (GSend - 5) Then
                        pgr(isp, iind, 5) += 1
                        If pgr(isp, iind, 5) = BGpersist Then         ' BG part dies after BGpersist years without a live AG stem
                            BGMortality(isp, iind)
                        End If
                    End If
                End If
            Next iind
        Next isp
    End Sub

    ''' <summary>
    ''' The parent is the ramet of the same genet one cohort level lower; if several match, the
    ''' highest slot wins. iindparent is left unchanged when none is found, so callers clear
    ''' foundparent first.
    ''' </summary>
    Private Sub FindParent(isp As Short, ind As Short, ByRef iindparent As Short, ByRef foundparent As Boolean)
        ' ==== FindParent - Routine to find the index value for the ramet, if any, that is the parent of the subject individual ind===
        ' Functions:        for an individual that needs a parent, find the parent of the current individual, if any
        ' Called by:        AGStemEstablish
        ' Calls:            Nothing
        Dim i As Integer    ' Index for the individuals in the plant spp

        For i = 1 To iindmax(isp)
            If pgr(isp, i, 1) = pgr(isp, ind, 1) And pgr(isp, i, 2) = pgr(isp, ind, 2) - 1 Then
                iindparent = i
                foundparent = True
            End If
        Next i
    End Sub

    ' ==== AGStemEstabTest - The sub for running the AG stem establishment tests  ====
    Private Sub AGStemEstabTest(ispp As Short, iind As Short, PropBGCNneed As Single, ByRef AGEstCTest As Boolean, ByRef AGEstNtest As Boolean)
        ' Functions:        Test if enough BG mass for a new AG stem to be created from the current BG part
        ' Called by:        AGStemEstablish
        ' Calls:            None
        AGEstCTest = False
        AGEstNtest = False
        ' The BG part must cover the new shoot and still keep 10% of a full BG part. Need 0.3,
        ' maxPlantAGC 40 and maxPlantBGC 50 require 12 + 5 = 17 g C. The N test uses the same
        ' amounts at the initial C:N ratios.
        If PIP(ispp, iind, 3) >= ((PropBGCNneed * maxPlantAGC(ispp)) + (0.1 * maxPlantBGC(ispp))) Then _
           AGEstCTest = True
        If PIP(ispp, iind, 4) >= (((PropBGCNneed * maxPlantAGC(ispp)) / initAGCNrat(ispp)) + (0.1 * maxPlantBGC(ispp) / initBGCNrat(ispp))) Then _
           AGEstNtest = True
        ' Counters 2 and 3 count one-sided failures, and count again after each subsidy attempt.
        If AGEstCTest = True And AGEstNtest = False Then
            LFASpp(ispp, 2) += 1    ' C estabs an AG stem but N does not
        ElseIf AGEstCTest = False And AGEstNtest = True Then
            LFASpp(ispp, 3) += 1    ' N estabs an AG stem but not C
        End If


    End Sub

    ' ==== AGStemCreate - The sub to create a new AG culm if the previous conditions are met ====
    Private Sub AGStemCreate(ispp As Short, iind As Short, PropBGCNneed As Single)
        ' Functions:        Create a new AG culm if the previous conditions are met
        ' Called by:        AGStemEstablish
        ' Calls:            None
        Dim dCAG As Single   ' Amount of C mass to become AG green mass [g]
        Dim dNAG As Single   ' Amount of N mass to become AG green mass [g]
        ' The shoot takes PropBGCNneed of a full AG part from the BG C, and its N, at the initial
        ' AG C:N ratio, from the BG N.
        dCAG = PropBGCNneed * maxPlantAGC(ispp)
        PIP(ispp, iind, 1) = dCAG
        PIP(ispp, iind, 3) -= dCAG
        dNAG = dCAG / initAGCNrat(ispp)
        ' A new shoot should start with no green N. Residue below 1e-6 g is treated as rounding;
        ' anything larger is logged as error 5.
        If PIP(ispp, iind, 2) > 0.0 Then
            If PIP(ispp, iind, 2) < 0.000001 Then
                PIP(ispp, iind, 2) = 0.0
            Else
                ErrCount = ErrCount + 1
                ErrLast = 5
            End If
        End If
        PIP(ispp, iind, 2) = dNAG
        PIP(ispp, iind, 4) -= dNAG
        LFASpp(ispp, 4) += 1 'Goes up when an AG stem is created.
    End Sub

    ' ==== ParentSubsidy - The sub to transfer parental resources from the parent individual (iindp) to the current individual (iind) ====
    Private Sub ParentSubsidy(ispp As Short, iind As Short, iindp As Short)
        ' Functions:        Transfer parental BG C and N resources to the current generation ramet on the genet
        ' Called by:        AGStemEstablish
        ' Calls:            nothing
        Dim PBCsafe As Single    ' Amount of C parent can give child and have parent BG part persist [gC]
        Dim PBNsafe As Single    ' Amount of N parent can give child and have parent BG part persist [gN]

        ' The parent keeps rhizRetCProp of a full BG part and gives away everything above it. BG C
        ' 30, rhizRetCProp 0.2 and maxPlantBGC 50 leave 10 g and give 20 g. C and N are tested
        ' separately, so one may move without the other.
        PBCsafe = PIP(ispp, iindp, 3) - (rhizRetCProp(ispp) * maxPlantBGC(ispp))
        PBNsafe = PIP(ispp, iindp, 4) - (rhizRetCProp(ispp) * maxPlantBGC(ispp) / initBGCNrat(ispp))
        If PBCsafe > 0.0 Then
            PIP(ispp, iindp, 3) -= PBCsafe
            PIP(ispp, iind, 3) += PBCsafe
        End If
        If PBNsafe > 0.0 Then
            PIP(ispp, iindp, 4) -= PBNsafe
            PIP(ispp, iind, 4) += PBNsafe
        End If
    End Sub

    ' ==== AGPlantGrowth - Grows the live AG stems each growing-season day and allocates C to the BG part ====
    Private Sub AGPlantGrowth(iday As Short)
        ' Functions:        Grow each live AG stem at relGrate, reduced by light competition (LgtComp) and
        '                   limited by the N its BG part can send up; CallocBGprop of the new C goes to the
        '                   BG part. The new C is fixed from the air, so it enters the C mass balance here.
        ' Called by:        MondrianMain
        ' Calls:            AGHeightCalc
        Dim isp As Short            ' Species index
        Dim iind As Short           ' Individual index
        Dim jsp As Short            ' Species index of a neighbouring individual
        Dim jind As Short           ' Index of a neighbouring individual
        Dim ix As Short             ' x-coordinate index of the GCP grid
        Dim iy As Short             ' y-coordinate index of the GCP grid
        Dim LgtMod As Single        ' Light modifier of the relative growth rate [0 to 1]
        Dim BioAbove As Single      ' AG biomass of taller stems layered above this one [g/m2]
        Dim GrowC As Single         ' Potential new C of the individual for the day [gC]
        Dim AGgrowC As Single       ' New AG green C [gC]
        Dim BGallocC As Single      ' New C allocated to the BG part [gC]
        Dim AGgrowN As Single       ' N sent up from the BG part for the new AG C [gN]
        Dim BGNavail As Single      ' BG N above what the BG C holds at its initial C:N ratio [gN]
        Dim CfixedDay As Single     ' C fixed by all individuals today [gC]

        ' Heights first, so stems established today are seen at their height.
        For isp = 1 To 5
            For iind = 1 To iindmax(isp)
                If PIP(isp, iind, 1) > 0.0 Then AGHeightCalc(isp, iind)
            Next iind
        Next isp

        CfixedDay = 0.0
        For isp = 1 To 5
            For iind = 1 To iindmax(isp)
                If PIP(isp, iind, 1) > 0.0 And PIP(isp, iind, 3) > 0.0 Then
                    ' Light modifier from the biomass of taller stems in the same grid cell;
                    ' LgtEHeight is the share of their biomass layered above this stem.
                    LgtMod = 1.0
                    If LgtComp Then
                        ix = Int(pil(isp, iind, 1) / s) + 1
                        iy = Int(pil(isp, iind, 2) / s) + 1
                        BioAbove = 0.0
                        For jsp = 1 To 5
                            For jind = 1 To iindmax(jsp)
                                If PIP(jsp, jind, 1) > 0.0 And Phgt(jsp, jind) > Phgt(isp, iind) Then
                                    If (Int(pil(jsp, jind, 1) / s) + 1) = ix And (Int(pil(jsp, jind, 2) / s) + 1) = iy Then
                                        BioAbove += (PIP(jsp, jind, 1) + PIP(jsp, jind, 6)) / cconcTissue
                                    End If
                                End If
                            Next jind
                        Next jsp
                        BioAbove = LgtEHeight(isp) * BioAbove / (s ^ 2)
                        If BioAbove >= BioFullShade(isp) Then
                            LgtMod = 0.0
                        Else
                            LgtMod = LgtExtCurveA(isp) + LgtExtCurveB(isp) * Math.Exp(-LgtExtCurveC(isp) * BioAbove)
                            If LgtMod > 1.0 Then LgtMod = 1.0
                            If LgtMod < 0.0 Then LgtMod = 0.0
                        End If
                    End If
                    RGRLgtModSum(isp) += LgtMod
                    RGRLgtModNum(isp) += 1

                    ' Potential growth, split between AG and BG tissue, each up to its maximum.
                    GrowC = PIP(isp, iind, 1) * relGrate(isp) * LgtMod
                    AGgrowC = GrowC * (1 - CallocBGprop(isp))
                    BGallocC = GrowC * CallocBGprop(isp)
                    If AGgrowC > maxPlantAGC(isp) - PIP(isp, iind, 1) Then AGgrowC = maxPlantAGC(isp) - PIP(isp, iind, 1)
                    If AGgrowC < 0.0 Then AGgrowC = 0.0
                    If BGallocC > maxPlantBGC(isp) - PIP(isp, iind, 3) Then BGallocC = maxPlantBGC(isp) - PIP(isp, iind, 3)
                    If BGallocC < 0.0 Then BGallocC = 0.0

                    ' N for the new AG tissue comes from the BG N above what the BG C holds.
                    AGgrowN = AGgrowC / initAGCNrat(isp)
                    BGNavail = PIP(isp, iind, 4) - PIP(isp, iind, 3) / initBGCNrat(isp)
                    If BGNavail < 0.0 Then BGNavail = 0.0
                    If AGgrowN > BGNavail Then
                        LFASpp(isp, 5) += 1     ' AG growth limited because not enough N is in the BG part
                        If AGgrowN > 0.0 Then
                            BGallocC = BGallocC * BGNavail / AGgrowN
                            AGgrowC = AGgrowC * BGNavail / AGgrowN
                        End If
                        AGgrowN = BGNavail
                    End If

                    PIP(isp, iind, 1) += AGgrowC
                    PIP(isp, iind, 2) += AGgrowN
                    PIP(isp, iind, 4) -= AGgrowN
                    PIP(isp, iind, 3) += BGallocC
                    AGHeightCalc(isp, iind)

                    ' NPP tallies are per m2 of grid.
                    CNPPDaySpp(isp) += (AGgrowC + BGallocC) / GridArea
                    CNPPYrSpp(isp) += (AGgrowC + BGallocC) / GridArea
                    CANPPYrSpp(isp) += AGgrowC / GridArea
                    CNPPYr += (AGgrowC + BGallocC) / GridArea
                    CAGgrowthYr += AGgrowC / GridArea
                    CBGallocYr += BGallocC / GridArea
                    CfixedDay += AGgrowC + BGallocC
                End If
            Next iind
        Next isp

        ' Photosynthetic C enters the ecosystem.
        EcosCinout += CfixedDay
    End Sub

    ' ==== AGHeightCalc - The sub to calculate the height of each individual's AG biomass ====
    Private Sub AGHeightCalc(ispp As Integer, iind As Integer)
        ' Functions:        Calculate the height of the current individual in a species
        ' Called by:        AGPlantGrowth, Litterfall
        ' Calls:            None
        Dim AGBio As Double    ' AG green C
        Dim DVbio As Single  ' AG standing dead C

        AGBio = PIP(ispp, iind, 1)
        DVbio = PIP(ispp, iind, 6)
        ' Height comes from the allometry on total AG dry mass, which is green plus standing dead
        ' C divided by cconcTissue. For example, 20 g C at 0.4 is 50 g, and A = 0.1, B = 0.5 give
        ' 0.1 * 50^0.5, about 0.71 m. Height is capped at 4 m.
        Phgt(ispp, iind) = AlloBioHgtA(ispp) * (((AGBio + DVbio) / cconcTissue) ^ AlloBioHgtB(ispp))
        If Phgt(ispp, iind) > 4.0 Then Phgt(ispp, iind) = 4.0
    End Sub

    ' ==== MgmtBioCut - Management practice to cut the biomass ====
    Private Sub MgmtBioCut(ispp As Integer, iind As Integer, ByRef BioCutLitAGC As Single, ByRef BioCutLitSDC As Single, ByRef BioCutLitAGN As Single, ByRef BioCutLitSDN As Single)
        Dim tempheight As Single      ' Height of the plant [m]
        ' Functions:        Calculate the plant biomass above the cutting height
        ' Called by:        Litterfall
        ' Calls:            None
        tempheight = Phgt(ispp, iind)
        ' Mass is taken as even along the plant height, so the share above the cut is 1 - cut
        ' height / plant height. A 1.0 m plant cut at 0.25 m loses 75% of its green and standing
        ' dead C. N follows each part's own C:N. Phgt must be current when this runs.
        If BioCutHeight < tempheight Then
            BioCutLitAGC = PIP(ispp, iind, 1) * (1 - (BioCutHeight / tempheight))
            BioCutLitSDC = PIP(ispp, iind, 6) * (1 - (BioCutHeight / tempheight))
            If PIP(ispp, iind, 1) > 0.0 Then
                BioCutLitAGN = BioCutLitAGC * PIP(ispp, iind, 2) / PIP(ispp, iind, 1)
            Else
                BioCutLitAGN = 0
            End If
            If PIP(ispp, iind, 6) > 0.0 Then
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

    ' ==== BGRhizEstablish - To establish a new rhizome or new belowground plant part if conditions are right.  ====
    Private Sub BGRhizEstablish()
        ' Outputs:      makes a new rhizome if all conditions are met
        ' Called by MondrianMain
        ' Functions    Grow a new daughter ramet on the genet if the parent has enough BG C and N.

        Dim isp As Short            ' index for counting through the spp being analyzed
        Dim iind As Short       ' Individual index
        Dim iindx As Short      ' Index of the new individual
        Dim done As Boolean     ' Finding a free place for the new individual
        Dim PlantAGC As Single  ' AG green C of the parent [gC]
        Dim PlantAGN As Single  ' AG green N of the parent [gN]
        Dim PlantBGC As Single  ' BG live C of the parent [gC]
        Dim PlantBGN As Single  ' BG live N of the parent [gN]
        Dim DirectChangeX As Single    ' Rhizome growth in the x-distance from the parent [m]
        Dim DirectChangeY As Single     ' Rhizome growth in the y-distance from the parent [m]
        Dim AngleChange As Single      ' Change in growth orientation [rads]
        Dim GrowthAngle As Single      ' Growth orientation [rads]
        Dim RanBGmove As Short      ' Random direction of angle variance, positive or negative [-]

        Dim RhizCneed As Single     ' Rhizome C cost [gC]
        Dim RhizNneed As Single     ' Rhizome N cost [gN]
        Dim endx As Single    ' New individual x location [m]
        Dim endy As Single    ' New individual y location [m]

        Dim cidistCost As Single    ' Cost of maintaining the rhizome connection [g C]
        For isp = 1 To 5
            ' Only plant type 1 is handled; other types are logged as error 12 on every call.
            If PlantType(isp) = 1 Then
                For iind = 1 To iindmax(isp)

                    ' Go over the PIPs and send out new children away from the parent:
                    PlantAGC = PIP(isp, iind, 1)
                    ' Only a ramet with a live green shoot can make a daughter rhizome.
                    If PlantAGC > 0.0 Then
                        PlantAGN = PIP(isp, iind, 2)
                        PlantBGC = PIP(isp, iind, 3)
                        PlantBGN = PIP(isp, iind, 4)
                        RhizCneed = (rhizAllocCProp(isp) * maxPlantBGC(isp))
                        RhizNneed = (rhizAllocCProp(isp) * maxPlantBGC(isp) / initBGCNrat(isp))
                        ' Add in the cost of maintaining the existing rhizome
                        cidistCost = CIDistCostParm * maxPlantBGC(isp) * cidist(isp)
                        ' The parent must keep more than rhizRetCProp of a full BG part after
                        ' paying for the daughter and the connection cost. With maxPlantBGC 50,
                        ' rhizAllocCProp 0.2, CIDistCostParm 0.01, cidist 0.5 and rhizRetCProp
                        ' 0.2, BG C must exceed 10 + 0.25 + 10 = 20.25 g. The N test has no
                        ' connection cost.
                        If PlantBGC - RhizCneed - cidistCost > (maxPlantBGC(isp) * rhizRetCProp(isp)) And PlantBGN - RhizNneed > (maxPlantBGC(isp) / initBGCNrat(isp) * rhizRetCProp(isp)) Then
                            ' Each ramet makes at most one daughter in its life; pgr slot 3 is set
                            ' to 1 below.
                            If pgr(isp, iind, 3) = 0 Then
                                done = False
                                iindx = 0
                                ' Loop to find some free plant space in the PIP
                                Do Until done Or iindx = maxindivs
                                    iindx = iindx + 1
                                    ' A slot is reused only when it has no location and no
                                    ' standing dead, so the dead shoots of removed ramets are not
                                    ' overwritten.
                                    If pil(isp, iindx, 1) = 0.0 And PIP(isp, iindx, 6) = 0.0 Then done = True
                                Loop
                                If done = True Then      ' this kicks in if something was found
                                    If PIP(isp, iindx, 3) > 0.0 Or PIP(isp, iindx, 4) > 0.0 Then
                                        ErrCount = ErrCount + 1                   ' Should not find a living pre-existing plant individual during this operation
                                        ErrLast = 11
                                    End If
                                    Dim im As Short
                                    im = iindmax(isp)
                                    If iindx > im Then iindmax(isp) = iindx
                                    PIP(isp, iind, 3) = PIP(isp, iind, 3) - RhizCneed - cidistCost 'Removes the BG mass given to the daughter rhizome
                                    PIP(isp, iindx, 3) = RhizCneed 'Initialization of the daughter BG C
                                    PIP(isp, iind, 4) -= RhizNneed
                                    PIP(isp, iindx, 4) = RhizNneed 'Initialization of the daughter BG N
                                    ' The connection cost moves into the parent's reserves; it is
                                    ' not lost.
                                    PIP(isp, iind, 5) += cidistCost
                                    If PIP(isp, iind, 3) < 0.0 Then
                                        ErrCount = ErrCount + 1
                                        ErrLast = 15
                                    End If
                                    LFASpp(isp, 6) += 1
                                    RanBGmove = 1
                                    Randomize()
                                    If Rnd() < 0.5 Then RanBGmove = -1
                                    ' The genet's direction turns by a random angle of up to
                                    ' MaxVRangle either way and is stored back, so a genet's
                                    ' successive daughters follow a wandering line.
                                    AngleChange = RanBGmove * MaxVRangle(isp) * Rnd()
                                    GrowthAngle = pga(isp, pgr(isp, iind, 1)) + AngleChange ' An angle added onto the genet axis alignment for daughter rhizome orientation
                                    pga(isp, pgr(isp, iind, 1)) = GrowthAngle
                                    DirectChangeX = (cidist(isp) * Math.Cos(GrowthAngle))
                                    DirectChangeY = (cidist(isp) * Math.Sin(GrowthAngle))
                                    endx = pil(isp, iind, 1) + DirectChangeX
                                    endy = pil(isp, iind, 2) + DirectChangeY

                                    ' Keep the daughter rhizome in the grid by wrapping around the grid edges:
                                    Dim excessx As Single     ' x past the far edge of the grid [m]
                                    Dim excessy As Single     ' y past the far edge of the grid [m]
                                    ' The wrap is applied once, so cidist must be shorter than the
                                    ' grid side. On a 5 m grid, x = 4.8 + 0.5 = 5.3 wraps to 0.3
                                    ' m.
                                    excessx = endx - (GridixMax * s)
                                    If endx < 0.0 Then
                                        endx = (GridixMax * s) + endx
                                    Else
                                        If excessx > 0.0 Then endx = excessx
                                    End If
                                    excessy = endy - (GridiyMax * s)
                                    If endy < 0.0 Then
                                        endy = (GridiyMax * s) + endy
                                    Else
                                        If excessy > 0.0 Then endy = excessy
                                    End If

                                    pil(isp, iindx, 1) = endx
                                    pil(isp, iindx, 2) = endy
                                    pgr(isp, iindx, 1) = pgr(isp, iind, 1)  'genet number: the daughter has the same genet number as the parent rhizome
                                    ' The daughter sits one cohort level above its parent, which
                                    ' FindParent relies on.
                                    pgr(isp, iindx, 2) = pgr(isp, iind, 2) + 1
                                    pgr(isp, iindx, 3) = 0                  'total successful child rhizomes
                                    pgr(isp, iind, 3) = 1                   'total successful child rhizomes
                                    ' Resetting the parent's age postpones its maxLongev death,
                                    ' and resetting slot 5 restarts its BGpersist count.
                                    pgr(isp, iind, 4) = 0                   'age re-set to 0 since it produced a child.
                                    pgr(isp, iind, 5) = 0                   'dead-AG year counter re-set
                                Else       ' no space found to add new ramet.

                                    ErrCount = ErrCount + 1
                                    ErrLast = 13
                                    If firstErr13 = False Then
                                        MsgBox("The model tried to create a new ramet for species " & isp & " but there was already " & maxindivs & " individuals; no space in storage array for another.")
                                        firstErr13 = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next iind
            Else
                ErrCount = ErrCount + 1
                ErrLast = 12
            End If
        Next isp
    End Sub

    ' ==== Litterfall - Function to add litter to the GCP pool from PIP and seasonal mortality  ====
    Private Sub Litterfall(iyr As Short, iday As Short)
        Dim dCAG As Single       ' Amount of plant C moving to the GCP pool [gC]
        Dim dNAG As Single       ' Amount of plant N moving to the GCP pool [gN]
        Dim BioCutLitAGC As Single       ' AG live C above the cutting height [gC]
        Dim BioCutLitSDC As Single       ' AG standing dead C above the cutting height [gC]
        Dim BioCutLitAGN As Single       ' AG live N above the cutting height [gN]
        Dim BioCutLitSDN As Single       ' AG standing dead N above the cutting height [gN]

        Dim hgtmax As Single        ' Height of the tallest plant, for use in herbicide treatment loop
        Dim isp As Short            ' Plant species index
        Dim iind As Short            ' Individual index
        Dim BurnStemHgt As Single       ' Height [m]
        Dim Nccrat As Single        ' Standing dead C:N ratio
        Dim LiveAGC As Single    ' AG green C [gC]
        Dim LiveAGN As Single    ' AG green N [gN]
        Dim burnableC As Single
        Dim BurnLitC As Single
        Dim BurnLitRtn As Single
        Dim BurnLitAtm As Single
        Dim BurnLitATScale As Single
        Dim BurnLitRtnScale As Single
        Dim BurnLitCC As Single
        Dim BurnLitCN As Single

        'Find the height of the tallest plant for the herbicide treatment.
        If Hbcide = True Then
            ' Herbicide reaches down from the tallest plant, using the Phgt values from the last
            ' AGHeightCalc.
            hgtmax = 0.0
            For isp = 1 To 5
                For iind = 1 To iindmax(isp)
                    If Phgt(isp, iind) > hgtmax Then hgtmax = Phgt(isp, iind)
                Next iind
            Next isp
        End If

        ' Litterfall runs before DetritalDyn, so AGLThicknessAvg and MUCKThicknessAvg here are the
        ' previous day's values. Only material above the unburned litter depth, or above the water
        ' surface, burns. With 0.2 m of litter and BurnTrLitSev 0.75 the height is 0.05 m, but
        ' water at 0.3 m over 0.1 m of MUCK lifts it to 0.2 m.
        If BurnTr Then  'Until we can do a lookup for wl on the day of a year (or like a 5-y avg), this will have to do
            BurnTrHeight = AGLThicknessAvg * (1 - BurnTrLitSev)
            If Waterlvl(iyr, iday) > (BurnTrHeight + MUCKThicknessAvg) Then BurnTrHeight = Waterlvl(iyr, iday) - MUCKThicknessAvg
        End If

        For isp = 1 To 5
            If PlantType(isp) = 1 Then
                ' From day 60 to the day before GSstart, standing dead falls daily at PlantLitProp
                ' / 45 of what remains: 10 g with PlantLitProp 0.9 drops 0.2 g. On the last day,
                ' or when less than 0.1 g would remain, all of it falls. If GSstart is 60 or
                ' earlier, this never runs.
                If iday >= 60 And iday < GSstart Then
                    'Litterfall before the beginning of GS.  Assume that the standing dead C:N ratio holds for the litter.
                    For iind = 1 To iindmax(isp)
                        If PIP(isp, iind, 6) > 0.0 Then
                            If PIP(isp, iind, 7) > 0.0 Then
                                ' Litter N follows the standing dead C:N ratio.
                                Nccrat = PIP(isp, iind, 6) / PIP(isp, iind, 7)
                            Else
                                Nccrat = 0.0
                                If PIP(isp, iind, 7) = 0.0 Then
                                    ErrCount = ErrCount + 1
                                    ErrLast = 7
                                ElseIf PIP(isp, iind, 7) < 0.0 Then
                                    If PIP(isp, iind, 7) < -0.00001 Then
                                        ErrCount = ErrCount + 1
                                        ErrLast = 6
                                    End If
                                    PIP(isp, iind, 7) = 0
                                End If
                            End If
                            dCAG = ((PIP(isp, iind, 6) * PlantLitProp(isp)) / 45)    ' Assumed to work day by day to get the year loss, not yearly loss.
                            If Nccrat > 0.0 Then dNAG = dCAG / Nccrat Else dNAG = 0.0
                            If PIP(isp, iind, 6) - dCAG < 0.1 Or iday = GSstart - 1 Then
                                dCAG = PIP(isp, iind, 6)
                                dNAG = PIP(isp, iind, 7)
                            End If
                            PIP(isp, iind, 6) -= dCAG
                            PIP(isp, iind, 7) -= dNAG
                            LitterfallSpat(dCAG, dNAG, isp, iind)
                            CAGltrfallDay += (dCAG / GridArea)
                            NAGltrfallDay += (dNAG / GridArea)
                            AGHeightCalc(isp, iind)
                        End If
                    Next iind
                ElseIf iday = GSstart Then
                    'Do Mortality at start of growing season:
                    'Mortality of rhizomes that reached the maximum longevity
                    For iind = 1 To iindmax(isp)
                        ' Ramets die when their age equals maxLongev exactly, at the start of the
                        ' growing season.
                        If pgr(isp, iind, 4) = maxLongev(isp) Then BGMortality(isp, iind)
                    Next iind
                End If
                If BioCut Then
                    'Biomass Cut - the cut mass goes to the litter pool or is removed.
                    For iind = 1 To iindmax(isp)
                        If (PIP(isp, iind, 1) + PIP(isp, iind, 6)) > 0.0 Then
                            MgmtBioCut(isp, iind, BioCutLitAGC, BioCutLitSDC, BioCutLitAGN, BioCutLitSDN)
                            ' Cut mass either falls as litter in place, or leaves the system and
                            ' is taken off the in/out tally.
                            If BioCutRemoval = 0 Then
                                LitterfallSpat(BioCutLitAGC, BioCutLitAGN, isp, iind)
                            Else
                                EcosCinout -= BioCutLitAGC
                                EcosNinout -= BioCutLitAGN
                            End If
                            PIP(isp, iind, 1) -= BioCutLitAGC
                            PIP(isp, iind, 2) -= BioCutLitAGN
                            If BioCutRemoval = 0 Then
                                LitterfallSpat(BioCutLitSDC, BioCutLitSDN, isp, iind)
                            Else
                                EcosCinout -= BioCutLitSDC
                                EcosNinout -= BioCutLitSDN
                            End If
                            PIP(isp, iind, 6) -= BioCutLitSDC
                            PIP(isp, iind, 7) -= BioCutLitSDN
                            If BioCutRemoval = 0 Then
                                ' Clipped mass counts as litterfall only when it stays on site.
                                CAGltrfallDay = CAGltrfallDay + BioCutLitAGC / GridArea + BioCutLitSDC / GridArea
                                NAGltrfallDay = NAGltrfallDay + BioCutLitAGN / GridArea + BioCutLitSDN / GridArea
                            End If
                            AGHeightCalc(isp, iind)
                        End If
                    Next iind
                End If

                If Hbcide = True Then
                    For iind = 1 To iindmax(isp)
                        ' Kills plants taller than (tallest - HbcidePen) / 0.9. With the tallest
                        ' at 2.0 m and HbcidePen 0.5 m, plants above 1.67 m die. The kill includes
                        ' the BG part.
                        If Phgt(isp, iind) > (hgtmax - HbcidePen) / 0.9 Then
                            PIP(isp, iind, 6) += PIP(isp, iind, 1)
                            PIP(isp, iind, 1) = 0.0
                            PIP(isp, iind, 7) += PIP(isp, iind, 2)
                            PIP(isp, iind, 2) = 0.0
                            BGMortality(isp, iind)
                        End If
                    Next iind
                End If

                If BurnTr Then
                    For iind = 1 To iindmax(isp)

                        BurnStemHgt = Phgt(isp, iind)
                        LiveAGC = PIP(isp, iind, 1)
                        LiveAGN = PIP(isp, iind, 2)

                        ' For a green shoot, the share above BurnTrHeight is affected; of that,
                        ' BurnTrLiveEff burns and the rest is killed and falls as litter. A 1.0 m
                        ' shoot with a burn height of 0.2 m and efficiency 0.75 burns 60% and
                        ' drops 20%. An efficiency outside 0 to 1 is logged as error 38, and the
                        ' whole affected share burns.
                        If LiveAGC > 0.0 Then
                            If BurnStemHgt > BurnTrHeight Then
                                burnableC = (BurnStemHgt - BurnTrHeight) / BurnStemHgt
                            Else
                                burnableC = 0.0
                            End If
                            If burnableC > 1.0 Then
                                burnableC = 1.0
                                If burnableC < 0.0 Then burnableC = 0.0
                            End If
                            If BurnTrLiveEff <= 1 And BurnTrLiveEff >= 0 Then
                                BurnLitATScale = BurnTrLiveEff * burnableC
                                BurnLitRtnScale = (1 - BurnTrLiveEff) * burnableC
                            Else
                                ErrCount = ErrCount + 1
                                ErrLast = 38
                                BurnLitATScale = 1.0
                                BurnLitRtnScale = 0.0
                            End If

                            BurnLitC = BurnLitATScale * LiveAGC
                            BurnLitRtn = BurnLitRtnScale * LiveAGC
                            ' Burned N is split: BurnTrNVol leaves to the air, and the rest
                            ' returns to RNP as mineral N.
                            BurnLitAtm = BurnTrNVol * BurnLitC * LiveAGN / LiveAGC
                            BurnLitCN = (1 - BurnTrNVol) * BurnLitC * LiveAGN / LiveAGC
                            ' Next line put in as there was a problem with a NaN

                            Try
                                BurnLitCC = BurnLitRtn * LiveAGN / LiveAGC
                            Catch ex As Exception
                                ErrCount = ErrCount + 1
                                ErrLast = 45
                            End Try

                            'Killed but unburned mass goes to the litter pool:
                            If BurnLitRtn > 0.0 Then
                                If BurnLitCC > 0.0 Then
                                    LitterfallSpat(BurnLitRtn, BurnLitCC, isp, iind)
                                Else
                                    ErrCount = ErrCount + 1
                                    ErrLast = 44
                                End If
                            End If

                            PIP(isp, iind, 1) = PIP(isp, iind, 1) - BurnLitC - BurnLitRtn
                            PIP(isp, iind, 2) = PIP(isp, iind, 2) - BurnLitAtm - BurnLitCN - BurnLitCC

                            CAGltrfallDay += (BurnLitRtn / GridArea)
                            NAGltrfallDay += (BurnLitCC / GridArea)

                        ElseIf PIP(isp, iind, 6) > 0.0 Then
                            ' A plant with only standing dead loses the whole share above
                            ' BurnTrHeight to fire.
                            If BurnStemHgt > BurnTrHeight Then
                                burnableC = (BurnStemHgt - BurnTrHeight) / BurnStemHgt
                            Else
                                burnableC = 0.0
                            End If
                            If burnableC > 1.0 Then
                                burnableC = 1.0
                                If burnableC < 0.0 Then burnableC = 0.0
                            End If
                            BurnLitATScale = burnableC
                            BurnLitC = (BurnLitATScale * PIP(isp, iind, 6))
                            BurnLitAtm = (BurnTrNVol * BurnLitC * PIP(isp, iind, 7) / PIP(isp, iind, 6))
                            BurnLitCN = (1 - BurnTrNVol) * BurnLitC * PIP(isp, iind, 7) / PIP(isp, iind, 6)
                            PIP(isp, iind, 6) -= BurnLitC
                            PIP(isp, iind, 7) = PIP(isp, iind, 7) - BurnLitAtm - BurnLitCN
                        Else
                            BurnLitCN = 0
                            BurnLitC = 0
                            BurnLitAtm = 0
                        End If

                        ' Burned C and volatilized N leave the ecosystem. The mineral N stays in
                        ' RNP, so it is not taken off the tally; it is counted as litter N
                        ' mineralization for output.
                        RNP(1) += BurnLitCN
                        LitNminGCPDay += (BurnLitCN / GridArea)
                        EcosCinout -= BurnLitC
                        EcosNinout -= BurnLitAtm
                    Next iind
                End If    ' Burn treatment code option

            Else
                ErrCount = ErrCount + 1
                ErrLast = 8
            End If
        Next isp

    End Sub

    ' ==== LitterfallSpat - To place litterfall values from PIPs into the GCP pool.  ====
    '       Called by Litterfall
    Private Sub LitterfallSpat(CShootLit As Single, NShootLit As Single, ispp As Integer, iind As Integer)
        Dim tempx1 As Short        ' x-coord of the ramet's grid cell
        Dim tempy1 As Short        ' y-coord of the ramet's grid cell
        Dim i As Short          ' index value on the x range for the neighbor grid sq
        Dim j As Short          ' index value on the y range for the neighbor grid sq
        Dim tempx2 As Short        ' x index wrapped to stay within the bounds of the GridixMax value
        Dim tempy2 As Short        ' y index wrapped to stay within the bounds of the GridiyMax value

        ' Adds litter C and N to the grid and to gckcalcs, which holds mass and mass times kLit
        ' for the mass-weighted litter decay constant. Only LitSpatDistr values 1 and 2 are
        ' handled.
        Select Case LitSpatDistr
            Case Is = 1       'Isotropic: even distribution throughout the entire map
                For tempx1 = 1 To GridixMax
                    For tempy1 = 1 To GridiyMax
                        GCP(tempx1, tempy1, 1) += (CShootLit / ncells)
                        GCP(tempx1, tempy1, 2) += (NShootLit / ncells)
                        gckcalcs(tempx1, tempy1, 1) += (CShootLit / ncells)
                        gckcalcs(tempx1, tempy1, 2) += ((CShootLit / ncells) * kLit(ispp))
                    Next tempy1
                Next tempx1

            Case Is = 2       'Local: 7/16 to the ramet's cell, plus 1/16 to each cell of the 3x3 neighbourhood
                tempx1 = (Int(pil(ispp, iind, 1) / s) + 1)
                tempy1 = (Int(pil(ispp, iind, 2) / s) + 1)
                ' The own cell gets 7/16 here plus 1/16 in the loop, 8/16 in all, and each of the
                ' 8 neighbours gets 1/16, so the shares sum to the whole.
                GCP(tempx1, tempy1, 1) += CShootLit * 7 / 16
                GCP(tempx1, tempy1, 2) += NShootLit * 7 / 16
                gckcalcs(tempx1, tempy1, 1) += CShootLit * 7 / 16
                gckcalcs(tempx1, tempy1, 2) += CShootLit * 7 / 16 * kLit(ispp)
                For i = tempx1 - 1 To tempx1 + 1
                    For j = tempy1 - 1 To tempy1 + 1
                        tempx2 = i : tempy2 = j
                        ' Neighbours wrap across the grid edges, matching the wrap of rhizome
                        ' growth.
                        If tempx2 < 1 Then tempx2 = GridixMax
                        If tempx2 > GridixMax Then tempx2 = 1
                        If tempy2 < 1 Then tempy2 = GridiyMax
                        If tempy2 > GridiyMax Then tempy2 = 1
                        GCP(tempx2, tempy2, 1) += ((CShootLit) / 16)
                        GCP(tempx2, tempy2, 2) += ((NShootLit) / 16)
                        gckcalcs(tempx2, tempy2, 1) += ((CShootLit) / 16)
                        gckcalcs(tempx2, tempy2, 2) += (((CShootLit / 16) * kLit(ispp)))
                    Next j
                Next i
        End Select
    End Sub

    ' ==== Senescence - The subroutine to kill the photosynthetic tissue of the plants on a set day  ====
    Private Sub Senescence()
        Dim isp As Integer            ' species being analyzed, types 1 to 5
        Dim iind As Integer        ' Individual number
        Dim dCAG As Single        ' Amount of resorbed N that goes back to the BG pool [gN]
        For isp = 1 To 5
            ' Only plant type 1 senesces; other types are logged as error 10.
            If PlantType(isp) = 1 Then
                ' ---- Calcs done for all individuals of the species. ----
                For iind = 1 To iindmax(isp)
                    If PIP(isp, iind, 1) > 0.0 Then
                        'Resorb some N (but not C), move it back to belowground
                        dCAG = resorbProp(isp) * PIP(isp, iind, 2)
                        ' N is resorbed but C is not: 1.0 g N with resorbProp 0.6 sends 0.6 g to
                        ' the BG part. The rest of the green C and N becomes standing dead.
                        PIP(isp, iind, 2) -= dCAG
                        PIP(isp, iind, 4) += dCAG
                        PIP(isp, iind, 6) += PIP(isp, iind, 1)
                        PIP(isp, iind, 1) = 0
                        PIP(isp, iind, 7) += PIP(isp, iind, 2)
                        PIP(isp, iind, 2) = 0
                    End If
                Next iind
            Else
                ErrCount = ErrCount + 1
                ErrLast = 10
            End If
        Next isp
    End Sub

    ' ==== VertDimCalcs - Subcall for calculating the top and bottom of each litter and soil pool at a location [m] ====
    Private Sub VertDimCalcs(ix As Short, iy As Short)
        ' Called by DetritalDyn, DetritalDynCell, FloodingMortality.
        MSOMvertdim(1) = 0.0
        ' Elevations are in metres, with 0 at the base of MUCK and the top of MSOM; index 1 is the
        ' top and 2 the bottom of each layer. Results go to shared arrays and hold only for the
        ' cell passed last.
        MSOMvertdim(2) = MSOMdepth

        ' Thickness comes from C mass: grams of C over (area x bulk density x C fraction x 1e6
        ' g/m3 per g/cm3). For example, 1000 g C on 0.25 m2 at 0.2 g/cm3 and 0.4 C gives 0.05 m.
        MUCKvertdim(1) = GCP(ix, iy, 9) / ((s ^ 2) * bdMUCK * cconcMUCK * 1000000)
        MUCKvertdim(2) = 0.0

        AGLvertdim(2) = MUCKvertdim(1)
        ' AG litter sits on top of the MUCK. BG litter reaches down from the MUCK top, scaled by
        ' BGLspread and stopped at the MSOM bottom.
        AGLvertdim(1) = AGLvertdim(2) + ((GCP(ix, iy, 1) / ((s ^ 2) * bdAGL * cconcTissue * 1000000)))
        BGLvertdim(1) = MUCKvertdim(1)
        BGLvertdim(2) = BGLvertdim(1) - ((GCP(ix, iy, 7) * BGLspread) / ((s ^ 2) * bdBGL * cconcTissue * 1000000))
        If BGLvertdim(2) < MSOMdepth Then BGLvertdim(2) = MSOMdepth
    End Sub

    ' ==== DetritalDyn - To calculate the detrital state variable changes throughout the year. ====
    '       Handles detrital export, decomposition, nutrient cycling and the burning of AG litter ====
    Private Sub DetritalDyn(iyr As Short, iday As Short)
        Dim ix As Short                 ' For x position in the grid map
        Dim iy As Short                 ' For y position in the grid map

        ' Export comes off first, so the day's decay works on what is left.
        DetritalExport()  ' Remove a portion of GCP aboveground litter each day [g]:
        Dim TparadayLit As Single     ' Daily temperature effect on litter decomposition rate [-]
        Dim TambAnnAvg As Single     ' Annual average temperature [deg C]
        Dim TdayOM As Single    ' Daily temperature passed on for the OM decomposition rates [deg C]
        ' Annual temperature for the year, interpolated between the start and end values
        TambAnnAvg = TambAnnAvgStart + ((TambAnnAvgEnd - TambAnnAvgStart) * iyr / Runyears)
        Dim TdayLit As Single    ' Daily temperature used for the litter decomposition rate [deg C]
        ' The annual mean moves linearly from the start value and reaches TambAnnAvgEnd in the
        ' last year: 20 to 23 over 30 years gives 21 in year 10. The seasonal swing peaks on day
        ' 182.5; 0.01721 rad/day times 365 is about 6.28, one cycle a year.
        If TeffSeas Then
            TdayLit = TambAnnAvg + (TambMaxDev * Math.Cos(((iday - 182.5) * 0.01721)))
            TdayOM = TambAnnAvg + (TambMaxDev * Math.Cos(((iday - 182.5) * 0.01721)))
        Else
            TdayLit = TambAnnAvg
            TdayOM = TambAnnAvg
        End If
        ' The factor is 1 at 20 deg C, about 2.0 at 30 and about 0.5 at 10.
        If TeffLit Then
            TparadayLit = Math.Exp(0.06931 * (TdayLit - 20))
        Else
            TparadayLit = 1.0
        End If

        ' Cells use TrailAvgWlvl, so it must be updated before the cell loop.
        Call WaterLvlCalc(iyr, iday)    'Calculate the trailing avg water level

        ' Cycle through all grid coordinates to calculate the state variable changes from the detrital dynamics.
        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax
                Call DetritalDynCell(ix, iy, iday, TparadayLit, TdayOM)
            Next iy
        Next ix

        ' Averages over all cells, used for the next day's burn height in Litterfall.
        AGLThicknessAvg = AGLThicknessSum / ncells
        MUCKThicknessAvg = MUCKThicknessSum / ncells
        Dim LitHeight As Single
        Dim BurnFrac As Single
        Dim BurnLitAT As Single
        Dim BurnLitATM As Single
        Dim BurnLitATC As Single
        ' AG litter above BurnTrHeight burns: 0.2 m of litter with a burn height of 0.05 m loses
        ' 75% of its C. N splits as in Litterfall.
        If BurnTr Then
            For ix = 1 To GridixMax
                For iy = 1 To GridiyMax
                    VertDimCalcs(ix, iy)
                    LitHeight = AGLvertdim(1) - AGLvertdim(2)
                    If BurnTrHeight < LitHeight And LitHeight > 0.0 Then
                        BurnFrac = (LitHeight - BurnTrHeight) / LitHeight
                    Else
                        BurnFrac = 0
                    End If
                    If BurnFrac > 1.0 Then BurnFrac = 1.0
                    BurnLitAT = BurnFrac * GCP(ix, iy, 1)
                    If GCP(ix, iy, 1) > 0.0 Then
                        BurnLitATM = BurnTrNVol * BurnLitAT * GCP(ix, iy, 2) / GCP(ix, iy, 1)
                        BurnLitATC = (1 - BurnTrNVol) * BurnLitAT * GCP(ix, iy, 2) / GCP(ix, iy, 1)
                    Else
                        BurnLitATM = 0
                        BurnLitATC = 0
                    End If
                    RNP(1) += BurnLitATC
                    GCP(ix, iy, 1) -= BurnLitAT
                    GCP(ix, iy, 2) = GCP(ix, iy, 2) - BurnLitATM - BurnLitATC
                    If GCP(ix, iy, 2) < 0.0 Then
                        If GCP(ix, iy, 2) > -0.000001 Then
                            GCP(ix, iy, 2) = 0.0
                        Else
                            ErrCount = ErrCount + 1
                            ErrLast = 40
                        End If
                    End If
                    LitNminGCPDay += (BurnLitATC / GridArea)
                    EcosCinout -= BurnLitAT
                    EcosNinout -= BurnLitATM
                Next
            Next
        End If

        LitNminYr += LitNminGCPDay
        MSOMNminYr += MSOMNminGCPDay
        MUCKNminYr += MUCKNminGCPDay
        CtoMSOMYr += CtoMSOMDay
        CtoMUCKYr += CtoMUCKDay
        CHetRespYr += CHetRespDay
        ' Respiration is kept per m2; multiplying by GridArea gives the grams leaving the
        ' ecosystem.
        EcosCinout -= CHetRespDay * GridArea

    End Sub

    ' ==== DetritalDynCell - To calculate the detrital state variable changes for each cell in the model. ====
    '       Handles decomposition, humification, bioturbation and N mineralization ====
    '       ix and iy are the x and y locations of the grid cell to be analyzed ====
    Private Sub DetritalDynCell(ix As Short, iy As Short, iday As Short, TfactLit As Single, TdayOM As Single)
        ' Called by:  DetritalDyn
        ' Calls:      VertDimCalcs, GCPEcheck
        Dim msombloss As Single     ' MSOM C decomposed [gC]
        Dim muckbloss As Single     ' MUCK C decomposed [gC]
        Dim litResp As Single       ' AG litter C respired [gC]
        Dim litbResp As Single      ' BG litter C respired [gC]
        Dim litloss As Single       ' AG litter C lost [gC]
        Dim litbloss As Single      ' BG litter C lost [gC]
        Dim MSOMCNrat As Single            ' MSOM C:N ratio [gC/gN]
        Dim msombN As Single        ' N released by MSOM decomposition [gN]
        Dim muckbN As Single        ' N released by MUCK decomposition [gN]
        Dim AGLNmin As Single       ' Excess AG litter N that is mineralized [gN]
        Dim BGLNmin As Single       ' Excess BG litter N that is mineralized [gN]
        Dim AGLNexcess As Single       ' AG litter N above the critical C:N ratio [gN]
        Dim BGLNexcess As Single         ' BG litter N above the critical C:N ratio [gN]
        Dim bglHumMSOMC As Single   ' Humified BG litter C going to MSOM [gC]
        Dim bglToMSOMC As Single    ' BG litter C going to MSOM [gC]
        Dim litHumC As Single       ' Humified AG litter C going to MUCK [gC]
        Dim bglHumMuckC As Single   ' Humified BG litter C going to MUCK [gC]
        Dim litToMuckC As Single    ' AG litter C going to MUCK [gC]
        Dim bglToMuckC As Single    ' BG litter C going to MUCK [gC]
        Dim BGLAboveProp As Single     ' Fraction of the BG litter above the MSOM layer [-]
        Dim bglHumMSOMN As Single   ' N of the humified BG litter going to MSOM [gN]
        Dim bglToMSOMN As Single    ' N of the BG litter going to MSOM [gN]
        Dim litHumN As Single       ' N of the humified AG litter going to MUCK [gN]
        Dim bglHumMuckN As Single   ' N of the humified BG litter going to MUCK [gN]
        Dim litToMuckN As Single    ' N of the AG litter going to MUCK [gN]
        Dim bglToMuckN As Single    ' N of the BG litter going to MUCK [gN]
        Dim muckinw As Single       ' Bioturbated MUCK C going to MSOM [gC]
        Dim muckinwN As Single      ' Bioturbated MUCK N going to MSOM [gN]
        Dim TlitOM As Single        ' Temperature modified by the litter layer [deg C]
        Dim TfactOM As Single          ' Temperature effect on MUCK and MSOM decomposition [-]
        Dim AGLAnFrac As Single     ' Proportion of the AG litter layer below the water level [-]
        Dim BGLAnFrac As Single      ' Proportion of the BG litter layer below the water level [-]
        Dim wlvlratio As Single     ' Proportion of the MUCK layer below the water level [-]
        Dim msomwlvlratio As Single ' Proportion of the MSOM layer above the water level [-]

        ' Flows are computed from the pools as they stand at the start of this call, then applied
        ' together further down.
        VertDimCalcs(ix, iy)

        ' The thickness sums are reset when the first cell is reached. DetritalDyn must therefore
        ' visit cell (1,1) first and every cell once per day, or the averages are wrong.
        If ix = 1 And iy = 1 Then
            AGLThicknessSum = 0
            MUCKThicknessSum = 0
        End If

        AGLThicknessSum += (AGLvertdim(1) - AGLvertdim(2))
        MUCKThicknessSum += MUCKvertdim(1)

        ' BGLAboveProp is the share of BG litter lying above 0 m, in the MUCK zone; the rest lies in
        ' MSOM. Litter from 0.05 m down to -0.15 m gives 0.05 / 0.2 = 0.25.
        If BGLvertdim(2) >= 0.0 Then
            BGLAboveProp = 1.0
        Else
            BGLAboveProp = (BGLvertdim(1) / (BGLvertdim(1) - BGLvertdim(2)))
        End If
        If BGLAboveProp > 1.0 Or BGLAboveProp < 0.0 Then
            ErrLast = 20
            ErrCount = ErrCount + 1
        End If

        ' An MSOM pool with no N is logged as error 39.
        If GCP(ix, iy, 6) > 0.0 Then
            MSOMCNrat = GCP(ix, iy, 5) / GCP(ix, iy, 6)
        Else
            MSOMCNrat = 1000
            ErrCount = ErrCount + 1
            ErrLast = 39
        End If

        If TeffLitOM Then TlitOM = TdayOM - TeffLitOMparm * GCP(ix, iy, 1) / (s ^ 2)

        ' Calculate the effect of temperature on MUCK and MSOM decomposition rates.
        If TeffOM = True Then
            TfactOM = Math.Exp(0.06931 * (If(TeffLitOM, TlitOM, TdayOM) - 20))
        Else
            TfactOM = 1.0
        End If

        ' Daily first-order loss is 1 - exp(-k/365), so k = 0.1 per year removes about 0.027% a
        ' day.
        muckbloss = GCP(ix, iy, 9) * TfactOM * (1 - Math.Exp(-kMUCK / 365))
        msombloss = GCP(ix, iy, 5) * TfactOM * (1 - Math.Exp(-kMSOM / 365))

        ' The submerged share of MUCK decays at MuckAnmod times the rate. Water at 0.02 m over
        ' 0.05 m of MUCK gives a share of 0.4, and MuckAnmod 0.5 gives a factor of 0.4 * 0.5 + 0.6
        ' = 0.8.
        If TrailAvgWlvl > 0.0 Then
            wlvlratio = (TrailAvgWlvl / MUCKvertdim(1))
            If wlvlratio > 1.0 Then wlvlratio = 1.0
            muckbloss *= (wlvlratio * MuckAnmod) + (1 - wlvlratio)
        End If
        ' MSOM is fully submerged when the water is at or above 0 m, dry when it is below
        ' MSOMdepth, and partly submerged in between. Water at -0.1 m with MSOMdepth -0.3 m gives
        ' 0.667.
        If TrailAvgWlvl >= 0.0 Then
            msomwlvlratio = 1.0
        ElseIf TrailAvgWlvl > MSOMvertdim(2) Then
            msomwlvlratio = 1 - (TrailAvgWlvl / MSOMvertdim(2))
        Else
            msomwlvlratio = 0.0
        End If
        msombloss *= (msomwlvlratio * MSOMAnmod) + (1 - msomwlvlratio)

        ' Mineral N is released at each pool's own C:N ratio.
        If GCP(ix, iy, 9) > 0.0 Then muckbN = muckbloss * GCP(ix, iy, 10) / GCP(ix, iy, 9) Else muckbN = 0.0
        If GCP(ix, iy, 5) > 0.0 Then msombN = msombloss * GCP(ix, iy, 6) / GCP(ix, iy, 5) Else msombN = 0.0
        ' On the day before the growing season, kL becomes the mass-weighted mean kLit of the
        ' litter that fell this year, or species 1's rate if none fell. It then holds for a year.
        If iday = (GSstart - 1) Then
            If gckcalcs(ix, iy, 1) > 0.0 Then
                kL(ix, iy) = gckcalcs(ix, iy, 2) / gckcalcs(ix, iy, 1)
            Else
                kL(ix, iy) = kLit(1)
            End If
        End If
        litloss = GCP(ix, iy, 1) * TfactLit * (1 - Math.Exp(-kL(ix, iy) / 365))
        litbloss = GCP(ix, iy, 7) * TfactLit * (1 - Math.Exp(-kL(ix, iy) / 365))

        ' For the submerged share of AG litter, only LitAnmod of the loss is respired and the rest
        ' moves to MUCK. A loss of 1 g, half submerged, with LitAnmod 0.4 gives 0.7 g respired and
        ' 0.3 g to MUCK.
        If TrailAvgWlvl > AGLvertdim(2) Then
            AGLAnFrac = (TrailAvgWlvl - AGLvertdim(2)) / (AGLvertdim(1) - AGLvertdim(2))
            If AGLAnFrac > 1.0 Then AGLAnFrac = 1.0
            litResp = litloss * ((AGLAnFrac * LitAnmod) + (1 - AGLAnFrac))
            litToMuckC = litloss - litResp
            litToMuckN = litToMuckC * GCP(ix, iy, 2) / GCP(ix, iy, 1)
        Else
            litResp = litloss
        End If
        ' BG litter does the same, and its unrespired part is split between MUCK and MSOM by
        ' BGLAboveProp.
        If TrailAvgWlvl > BGLvertdim(2) Then
            BGLAnFrac = (TrailAvgWlvl - BGLvertdim(2)) / (BGLvertdim(1) - BGLvertdim(2))
            If BGLAnFrac > 1.0 Then BGLAnFrac = 1.0
            litbResp = litbloss * ((BGLAnFrac * LitAnmod) + (1 - BGLAnFrac))
            bglToMuckC = BGLAboveProp * (litbloss - litbResp)
            bglToMSOMC = (1 - BGLAboveProp) * (litbloss - litbResp)
            bglToMuckN = bglToMuckC * GCP(ix, iy, 8) / GCP(ix, iy, 7)
            bglToMSOMN = bglToMSOMC * GCP(ix, iy, 8) / GCP(ix, iy, 7)
        Else
            litbResp = litbloss
        End If
        If bglToMSOMN < 0.0 Or bglToMuckN < 0.0 Then
            ErrLast = 31
            ErrCount = ErrCount + 1
        End If

        ' Humification of litter with a C:N ratio at or below HumifCNrat
        If GCP(ix, iy, 1) / GCP(ix, iy, 2) <= HumifCNrat Then
            ' Litter at or below HumifCNrat also moves GCPhumProp times the respired C to MUCK as
            ' humus, with N at HumifCNrat. This C comes from the litter pool on top of the
            ' respired C.
            litHumC = litResp * GCPhumProp
            litHumN = (litHumC / HumifCNrat)
        Else
            litHumC = 0
            litHumN = 0
        End If
        If GCP(ix, iy, 7) / GCP(ix, iy, 8) <= HumifCNrat Then
            bglHumMuckC = litbResp * GCPhumProp * BGLAboveProp
            bglHumMSOMC = litbResp * GCPhumProp * (1 - BGLAboveProp)
            bglHumMuckN = bglHumMuckC / HumifCNrat
            bglHumMSOMN = bglHumMSOMC / HumifCNrat
        Else
            bglHumMuckC = 0
            bglHumMuckN = 0
            bglHumMSOMC = 0
            bglHumMSOMN = 0
        End If


        Try
            ' Bioturbation moves a daily first-order share of MUCK C and N into MSOM.
            muckinw = (GCP(ix, iy, 9) * (1 - Math.Exp(-kBioturb / 365)))
        Catch ex As Exception
            ErrCount = ErrCount + 1
            ErrLast = 41
        End Try

        If GCP(ix, iy, 9) > 0.0 Then
            Try
                muckinwN = muckinw * GCP(ix, iy, 10) / GCP(ix, iy, 9)
            Catch ex As Exception
                ErrCount = ErrCount + 1
                ErrLast = 42
            End Try
        Else
            muckinwN = 0
        End If

        ' Litter N in excess of the critical C:N ratio is mineralized
        AGLNexcess = GCP(ix, iy, 2) - litHumN - (GCP(ix, iy, 1) - litResp - litHumC) / LitCritCNRat
        ' Litter N beyond what the remaining litter C holds at LitCritCNRat is mineralized. With
        ' 98 g C left at a ratio of 50, 1.96 g N is needed, so 3 g N releases 1.04 g.
        If AGLNexcess > 0.0 Then AGLNmin = AGLNexcess
        BGLNexcess = GCP(ix, iy, 8) - bglHumMSOMN - bglHumMuckN - (GCP(ix, iy, 7) - litbResp - bglHumMSOMC - bglHumMuckC) / LitCritCNRat
        If BGLNexcess > 0.0 Then BGLNmin = BGLNexcess

        GCP(ix, iy, 1) = GCP(ix, iy, 1) - litResp - litHumC - litToMuckC
        GCP(ix, iy, 7) = GCP(ix, iy, 7) - litbResp - bglHumMuckC - bglHumMSOMC - bglToMuckC - bglToMSOMC
        GCP(ix, iy, 2) = GCP(ix, iy, 2) - litHumN - litToMuckN

        ' Mineralization leaves at least 0.0001 g N in each litter pool.
        If AGLNmin > GCP(ix, iy, 2) Then
            If GCP(ix, iy, 2) > 0.0001 Then
                AGLNmin = GCP(ix, iy, 2) - 0.0001
            Else
                AGLNmin = 0.0
            End If
        End If
        GCP(ix, iy, 8) = GCP(ix, iy, 8) - bglHumMSOMN - bglHumMuckN - bglToMSOMN - bglToMuckN
        If BGLNmin > GCP(ix, iy, 8) Then
            If GCP(ix, iy, 8) > 0.0001 Then
                BGLNmin = GCP(ix, iy, 8) - 0.0001
            Else
                BGLNmin = 0.0
            End If
        End If
        GCP(ix, iy, 2) -= AGLNmin
        GCP(ix, iy, 8) -= BGLNmin
        Try
            GCP(ix, iy, 6) = GCP(ix, iy, 6) - msombN + bglHumMSOMN + bglToMSOMN + muckinwN
        Catch ex As Exception
            ErrCount = ErrCount + 1
            ErrLast = 42
        End Try
        ' All mineralized N goes to the cell's inorganic pool, where BGNUptake and NutrientTrans
        ' reach it.
        GCP(ix, iy, 3) = GCP(ix, iy, 3) + muckbN + msombN + AGLNmin + BGLNmin

        GCP(ix, iy, 5) = GCP(ix, iy, 5) - msombloss + bglHumMSOMC + bglToMSOMC + muckinw

        GCP(ix, iy, 9) = GCP(ix, iy, 9) - muckbloss + litHumC + bglHumMuckC + litToMuckC + bglToMuckC - muckinw
        Try
            GCP(ix, iy, 10) = GCP(ix, iy, 10) - muckbN + litHumN + litToMuckN + bglHumMuckN + bglToMuckN - muckinwN
        Catch ex As Exception
            ErrCount = ErrCount + 1
            ErrLast = 43
        End Try

        ' Small negative values left by the updates are cleared to 0 here.
        Call GCPEcheck(ix, iy)  'Check for bad Grid Square values
        ' The ratios must lie between 0 and 1; any ratio out of range, or a negative loss, is
        ' logged as error 19.
        If AGLAnFrac < 0.0 Or AGLAnFrac > 1.0 Then
            ErrCount = ErrCount + 1
            ErrLast = 19
        End If
        If BGLAnFrac < 0.0 Or BGLAnFrac > 1.0 Then
            ErrCount = ErrCount + 1
            ErrLast = 19
        End If
        If wlvlratio < 0.0 Or wlvlratio > 1.0 Then
            ErrCount = ErrCount + 1
            ErrLast = 19
        End If
        If msomwlvlratio < 0.0 Or msomwlvlratio > 1.0 Then
            ErrCount = ErrCount + 1
            ErrLast = 19
        End If
        If litResp < 0.0 Or litbResp < 0.0 Or msombloss < 0.0 Or muckbloss < 0.0 Then
            ErrCount = ErrCount + 1
            ErrLast = 19
        End If

        ' Daily summaries are per m2 of the whole grid.
        LitNminGCPDay += ((AGLNmin + BGLNmin) / GridArea)
        MSOMNminGCPDay += (msombN / GridArea)
        MUCKNminGCPDay += (muckbN / GridArea)
        CtoMSOMDay += (bglHumMSOMC / GridArea)
        CtoMUCKDay += ((litHumC + bglHumMuckC) / GridArea)
        CHetRespDay += ((muckbloss + msombloss + litResp + litbResp) / GridArea)

    End Sub

    ' ==== GCPEcheck - Checks for bad Grid Square values ====
    Private Sub GCPEcheck(ix As Short, iy As Short)
        ' Called by:  DetritalDynCell
        ' Calls:      nothing

        ' Small negative values are set to 0; larger ones are logged as errors,
        '   to catch bad mass balance equations in the program.
        If GCP(ix, iy, 1) < 0.0 Then
            ' The tolerance is 1e-5 g, and the error code is 20 plus the pool index, e.g. 23 for
            ' inorganic N.
            If GCP(ix, iy, 1) < -0.00001 Then
                ErrCount = ErrCount + 1
                ErrLast = 21
            End If
            GCP(ix, iy, 1) = 0.0
        End If
        If GCP(ix, iy, 2) < 0.0 Then
            If GCP(ix, iy, 2) < -0.00001 Then
                ErrCount = ErrCount + 1
                ErrLast = 22
            End If
            GCP(ix, iy, 2) = 0.0
        End If
        If GCP(ix, iy, 3) < 0.0 Then
            If GCP(ix, iy, 3) < -0.00001 Then
                ErrCount = ErrCount + 1
                ErrLast = 23
            End If
            GCP(ix, iy, 3) = 0.0
        End If
        If GCP(ix, iy, 4) < 0.0 Then
            If GCP(ix, iy, 4) < -0.00001 Then
                ErrCount = ErrCount + 1
                ErrLast = 24
            End If
            GCP(ix, iy, 4) = 0.0
        End If
        If GCP(ix, iy, 5) < 0.0 Then
            If GCP(ix, iy, 5) < -0.00001 Then
                ErrCount = ErrCount + 1
                ErrLast = 25
            End If
            GCP(ix, iy, 5) = 0.0
        End If
        If GCP(ix, iy, 6) < 0.0 Then
            If GCP(ix, iy, 6) < -0.00001 Then
                ErrCount = ErrCount + 1
                ErrLast = 26
            End If
            GCP(ix, iy, 6) = 0.0
        End If
        If GCP(ix, iy, 7) < 0.0 Then
            If GCP(ix, iy, 7) < -0.00001 Then
                ErrCount = ErrCount + 1
                ErrLast = 27
            End If
            GCP(ix, iy, 7) = 0.0
        End If
        If GCP(ix, iy, 8) < 0.0 Then
            If GCP(ix, iy, 8) < -0.00001 Then
                ErrCount = ErrCount + 1
                ErrLast = 28
            End If
            GCP(ix, iy, 8) = 0.0
        End If
        If GCP(ix, iy, 9) < 0.0 Then
            If GCP(ix, iy, 9) < -0.00001 Then
                ErrCount = ErrCount + 1
                ErrLast = 29
            End If
            GCP(ix, iy, 9) = 0.0
        End If
        If GCP(ix, iy, 10) < 0.0 Then
            If GCP(ix, iy, 10) < -0.00001 Then
                ErrCount = ErrCount + 1
                ErrLast = 30
            End If
            GCP(ix, iy, 10) = 0.0
        End If
    End Sub

    ' ==== WaterLvlCalc - To calculate the value of trailing avg Wtr Lvl for the decay rate modifiers ====
    Private Sub WaterLvlCalc(iyr As Short, iday As Short)
        '       Outputs:      Modifies the variable TrailAvgWlvl value
        ' Called by DetritalDyn
        ' Calls        nothing

        Dim i As Short

        ' ====  Put the data in place  ====
        For i = 4 To 1 Step -1
            ' Shift the buffer down one place; slot 5 drops out.
            WaterlvlLast5days(i + 1) = WaterlvlLast5days(i)
        Next i
        ' The newest level goes into slot 1. Days 1 to 4 of year 1 report 0 below, so any levels
        ' left in the buffer from a previous run are pushed out before the first real average on
        ' day 5.
        WaterlvlLast5days(1) = Waterlvl(iyr, iday)

        ' ====  Calculate the trailing 5 day average water level.  ====
        If iyr = 1 And iday < 5 Then
            ' Not enough water level data yet at the start of the run.
            TrailAvgWlvl = 0.0
        Else
            Dim daysum As Single
            daysum = 0
            For i = 1 To 5
                daysum += WaterlvlLast5days(i)
            Next i
            ' Five days at 0.1, 0.2, 0.3, 0.2 and 0.2 m average 0.2 m.
            TrailAvgWlvl = daysum / 5
        End If
    End Sub

    ' ==== FloodingMortality - A sub to kill the AG part of plants that are submerged too long ====
    Private Sub FloodingMortality(iyr As Short, iday As Short)
        ' Called by:        MondrianMain
        ' Calls:            VertDimCalcs; AGMortality
        Dim ispt As Short           ' Species index [-]
        Dim indtry As Short         ' Index value for individual ramet number
        Dim ixfld As Short      ' x loc of the ramet [-]
        Dim iyfld As Short      ' y loc of the ramet [-]

        For ispt = 1 To 5
            For indtry = 1 To iindmax(ispt)
                ' Only live green shoots count, and this test runs on growing-season days only.
                If PIP(ispt, indtry, 1) > 0.0 Then
                    ixfld = CShort(Int(pil(ispt, indtry, 1) / s) + 1)   'Finds the ix location in the grid map
                    iyfld = CShort(Int(pil(ispt, indtry, 2) / s) + 1)   'Finds the iy location in the grid map
                    VertDimCalcs(ixfld, iyfld)
                    ' A shoot is under water when its top, its height above the MUCK surface, is
                    ' at or below the water level. The count is of consecutive days and restarts
                    ' when the shoot emerges. FloodMortDays 0 kills on the first check.
                    If (Phgt(ispt, indtry) + MUCKvertdim(1)) <= Waterlvl(iyr, iday) Then
                        Pdsubmerged(ispt, indtry) += 1    'Plant days submerged
                        LFASpp(ispt, 7) += 1
                    Else
                        Pdsubmerged(ispt, indtry) = 0
                    End If

                    If Pdsubmerged(ispt, indtry) >= FloodMortDays(ispt) Then
                        AGMortality(ispt, indtry)       ' Kill the AG part if the allowed days are reached
                        LFASpp(ispt, 8) += 1
                    End If
                End If
            Next indtry
        Next ispt
    End Sub

    ' ==== FloodingMortality2 - A sub to kill off emergent plants when the water is too high too long. ===
    Private Sub FloodingMortality2(iyr As Short, iday As Short)
        Dim i As Integer    ' Species index
        Dim j As Integer    ' Individual index
        ' Count the consecutive days of high water
        If (Waterlvl(iyr, iday) >= 1.2) Then
            ' Days at or above 1.2 m are counted in a row, across year ends; a lower day restarts
            ' the count.
            LTfloodtally += 1
        Else
            LTfloodtally = 0
        End If
        ' After 730 such days, two model years, every shoot and BG part dies. The same repeats on
        ' each further day while the water stays high.
        If (LTfloodtally >= 730) Then
            For i = 1 To 5
                For j = 1 To iindmax(i)
                    If PIP(i, j, 1) > 0 Then
                        AGMortality(CShort(i), CShort(j))
                        LFASpp(i, 8) += 1
                    End If
                    If PIP(i, j, 3) > 0 Then
                        BGMortality(CShort(i), CShort(j))
                    End If
                Next j
            Next i
        End If
    End Sub

    ' ==== DetritalExport - To export a portion of the GCP aboveground litter pool from the system each day ====
    Private Sub DetritalExport()
        Dim ix As Short
        Dim iy As Short
        Dim LocalExpC As Single    ' Amount of litter exported [gC]
        Dim LocalExpN As Single        ' Amount of litter exported [gN]
        Dim YrtotalLC As Single   ' Total C exported today [gC]
        Dim YrtotalLN As Single   ' Total N exported today [gN]

        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax
                ' A daily share of DetExpProp / 365 of AG litter C and N leaves: DetExpProp 0.365
                ' removes 0.1% a day.
                LocalExpC = (GCP(ix, iy, 1) * DetExpProp / 365)
                LocalExpN = (GCP(ix, iy, 2) * DetExpProp / 365)
                GCP(ix, iy, 1) = GCP(ix, iy, 1) - LocalExpC
                GCP(ix, iy, 2) = GCP(ix, iy, 2) - LocalExpN
                YrtotalLC += LocalExpC
                YrtotalLN += LocalExpN
            Next iy
        Next ix

        CdetExpYr += YrtotalLC / GridArea
        NdetexpYr += YrtotalLN / GridArea

        ' The totals here cover one day, and they leave the ecosystem tally.
        EcosCinout -= YrtotalLC
        EcosNinout -= YrtotalLN
    End Sub

    ' ==== Printout - To print the variables to the output files ====
    Private Sub Printout(iinsubset As Short, irun As Short, iyr As Short, iday As Short)

        Dim isp As Short    ' Species index
        Dim iind As Short   ' Individual ramet number index
        Dim i As Short      ' Index value

        Dim ColPrint(99) As Short
        '  = horizontal print position numbers

        Dim PropBGCNneedAnnAvg(5) As Single
        Dim RGRLgtModAvg(5) As Single

        ' ==== First print to output file 11
        ' Titles, only need to be printed once
        If irun = 1 And iyr = 1 And iday = 1 And iinsubset = 1 Then
            ' Header lines are written once, at the start of the whole set.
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
            Next

            If PrintSuppress = False Then
                OutputComments(15) = "This output file emphasizes detailed results for species 1, primarily for model testing."
                For i = 1 To 16
                    PrintLine(13, OutputComments(i))
                Next
                OutputComments(15) = "Genet and ramet info for all individuals with belowground tissue, at end of model run. "
                For i = 1 To 16
                    PrintLine(15, OutputComments(i))
                Next
                OutputComments(15) = "Results of Logical Flow Analysis by Species, each year. "
                For i = 1 To 16
                    PrintLine(16, OutputComments(i))
                Next
            End If

        End If

        ' To create the column print matrix ColPrint(x) values:
        ColPrint(1) = 1
        ColPrint(2) = 3
        ColPrint(3) = 7
        ' Tab stops are 1, 3 and 7, then every 8 columns: ColPrint(4) = 15 and ColPrint(5) = 23.
        For i = 4 To 99
            ColPrint(i) = 7 + (8 * (i - 3))
        Next

        ' Names of the parameters changed in a batch set of runs, for the output file 11 header
        Dim fileallvars As String
        If LargeRunSet Then
            fileallvars = LRParaChangeName(1) & " " & LRParaChangeName(2) & " " & LRParaChangeName(3) & " " &
             LRParaChangeName(4) & " " & LRParaChangeName(5) & " " & LRParaChangeName(6) & " " &
             LRParaChangeName(7) & " " & LRParaChangeName(8) & " " & LRParaChangeName(9) & " " &
             LRParaChangeName(10) & " " & LRParaChangeName(11) & " " & LRParaChangeName(12) & " " & LRParaChangeName(13) &
             " " & LRParaChangeName(14) & " " & LRParaChangeName(15)
        Else
            fileallvars = "  n/a     n/a     n/a     n/a     n/a     n/a     n/a     n/a     n/a     n/a     n/a     n/a     n/a     n/a     n/a"
        End If


        If irun = 1 And iyr = 1 And iday = 365 And iinsubset = 1 Then

            PrintLine(11, "i yr  density density density density density  ABNPP   ABNPP   ABNPP   ABNPP   ABNPP   ANPP    ANPP    ANPP    ANPP    ANPP     spp1    spp1    spp1    spp1    spp2    spp2    spp2    spp2    spp3    spp3    spp3    spp3    spp4    spp4    spp4    spp4    spp5    spp5    spp5    spp5    PIP     PIP     GCP     GCP     GCP     GCP     GCP     GCP     GCP     GCP     GCP     GCP     GCP     GCP     RNP    Ecos      N       N       N       N       N       N       N       N      N        N       N       N       C       C       C       C       C       C       C       C       C       C     CBal    NBal    ErrCt  ErrLast sppcomb  iin-   ")

            PrintLine(11, "       spp1    spp2    spp3    spp4    spp5    spp1    spp2    spp3    spp4    spp5    spp1    spp2    spp3    spp4    spp5    C sum   N sum  PBGCNN   RGRLM   C sum   N sum  PBGCNN   RGRLM   C sum   N sum  PBGCNN   RGRLM   C sum   N sum  PBGCNN   RGRLM   C sum   N sum  PBGCNN   RGRLM   C sum   N sum  AGlit C AGlit N AGlit t BGlit C BGlit N BGlit t  MUCK C  MUCK N  MUCK t MSOM C  MSOM N  IN sum    IN     C tot   influx  hydexp  detexp min,lit minMUCK minMSOM  trans   uptake AGlitf  BGlitf  reten,l  reten   ABNPP    NEP   HetResp AGgrow  BGalloc AGlitf  BGlitf  detexp  to MSOM to MUCK                                         subset  " & fileallvars)

            PrintLine(11, "      [n/m2]  [n/m2]  [n/m2]  [n/m2]  [n/m2]  [gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y] [g C]   [g N]   [avg]   [avg]   [g C]   [g N]   [avg]   [avg]   [g C]   [g N]   [avg]   [avg]   [g C]   [g N]   [avg]   [avg]   [g C]   [g N]   [avg]   [avg]  [gC/m2] [gN/m2] [gC/m2] [gN/m2]   [m]   [gC/m2] [gN/m2]   [m]   [gC/m2] [gN/m2]   [m]   [gC/m2] [gN/m2] [gN/m2] [gN/m2] [gC/m2] [gN/m2y][gN/m2y][gN/m2y][gN/m2y][gN/m2y][gN/m2y][gN/m2y][gN/m2y][gN/m2y][gN/m2y]                [gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y][gC/m2y] [g C]   [g N]")

            PrintLine(11, "  === ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= =======")

        End If

        ' Do output file 11.
        ' Find the annual average PropBGCNneed and RGR light modifier
        ' File 11 gets one row per year per run, on day 365.
        If iday = 365 Then
            For isp = 1 To 5
                If PropBGCNneedAnnNum(isp) > 0 Then
                    PropBGCNneedAnnAvg(isp) = PropBGCNneedAnnTot(isp) / PropBGCNneedAnnNum(isp)
                Else
                    PropBGCNneedAnnAvg(isp) = 0.0
                End If
                If RGRLgtModNum(isp) > 0 Then
                    RGRLgtModAvg(isp) = RGRLgtModSum(isp) / RGRLgtModNum(isp)
                Else
                    RGRLgtModAvg(isp) = 0.0
                End If
            Next isp

            ' N retention ratios: 1 - (N exported / N inflow)
            Dim NSINEratC As Single
            ' Retention is 1 - exported / input: against land input only here, and against all
            ' input below. With no land input but some export the ratio is negative infinity,
            ' which the cap turns into -999.
            Dim NSINEratA As Single = 1 - ((NhydexpYr + NdetexpYr) / NinfluxLandYr)
            If NSINEratA < -999 Then NSINEratA = -999.0
            NSINEratC = 1 - ((NhydexpYr + NdetexpYr) / NinfluxYr)
            Print(11, TAB(ColPrint(1)), Format(irun, "0"))
            Print(11, TAB(ColPrint(2)), Format(iyr, "0"))
            Print(11, TAB(ColPrint(3)), Format(SppRams(1) / GridArea, "0.0")) 'spp 1 density, plants m-2
            Print(11, TAB(ColPrint(4)), Format(SppRams(2) / GridArea, "0.0")) 'spp 2 density, plants m-2
            Print(11, TAB(ColPrint(5)), Format(SppRams(3) / GridArea, "0.0")) 'spp 3 density, plants m-2
            Print(11, TAB(ColPrint(6)), Format(SppRams(4) / GridArea, "0.0")) 'spp 4 density, plants m-2
            Print(11, TAB(ColPrint(7)), Format(SppRams(5) / GridArea, "0.0")) 'spp 5 density, plants m-2
            Print(11, TAB(ColPrint(8)), Format(CNPPYrSpp(1), "0.0"))
            Print(11, TAB(ColPrint(9)), Format(CNPPYrSpp(2), "0.0"))
            Print(11, TAB(ColPrint(10)), Format(CNPPYrSpp(3), "0.0"))
            Print(11, TAB(ColPrint(11)), Format(CNPPYrSpp(4), "0.0"))
            Print(11, TAB(ColPrint(12)), Format(CNPPYrSpp(5), "0.0"))
            Print(11, TAB(ColPrint(13)), Format(CANPPYrSpp(1), "0.0"))
            Print(11, TAB(ColPrint(14)), Format(CANPPYrSpp(2), "0.0"))
            Print(11, TAB(ColPrint(15)), Format(CANPPYrSpp(3), "0.0"))
            Print(11, TAB(ColPrint(16)), Format(CANPPYrSpp(4), "0.0"))
            Print(11, TAB(ColPrint(17)), Format(CANPPYrSpp(5), "0.0"))
            Print(11, TAB(ColPrint(18)), Format(SppCsum(1), "0.0"))
            Print(11, TAB(ColPrint(19)), Format(SppNsum(1), "0.0"))
            Print(11, TAB(ColPrint(20)), Format(PropBGCNneedAnnAvg(1), "0.00"))
            Print(11, TAB(ColPrint(21)), Format(RGRLgtModAvg(1), "0.00"))
            Print(11, TAB(ColPrint(22)), Format(SppCsum(2), "0.0"))
            Print(11, TAB(ColPrint(23)), Format(SppNsum(2), "0.0"))
            Print(11, TAB(ColPrint(24)), Format(PropBGCNneedAnnAvg(2), "0.00"))
            Print(11, TAB(ColPrint(25)), Format(RGRLgtModAvg(2), "0.00"))
            Print(11, TAB(ColPrint(26)), Format(SppCsum(3), "0.0"))
            Print(11, TAB(ColPrint(27)), Format(SppNsum(3), "0.0"))
            Print(11, TAB(ColPrint(28)), Format(PropBGCNneedAnnAvg(3), "0.00"))
            Print(11, TAB(ColPrint(29)), Format(RGRLgtModAvg(3), "0.00"))
            Print(11, TAB(ColPrint(30)), Format(SppCsum(4), "0.0"))
            Print(11, TAB(ColPrint(31)), Format(SppNsum(4), "0.0"))
            Print(11, TAB(ColPrint(32)), Format(PropBGCNneedAnnAvg(4), "0.00"))
            Print(11, TAB(ColPrint(33)), Format(RGRLgtModAvg(4), "0.00"))
            Print(11, TAB(ColPrint(34)), Format(SppCsum(5), "0.0"))
            Print(11, TAB(ColPrint(35)), Format(SppNsum(5), "0.0"))
            Print(11, TAB(ColPrint(36)), Format(PropBGCNneedAnnAvg(5), "0.00"))
            Print(11, TAB(ColPrint(37)), Format(RGRLgtModAvg(5), "0.00"))
            Print(11, TAB(ColPrint(38)), Format(PIPCsum / GridArea, "0.0"))
            Print(11, TAB(ColPrint(39)), Format(PIPNsum / GridArea, "0.0"))
            Print(11, TAB(ColPrint(40)), Format(GCPAGlitCsum / GridArea, "0.0"))
            Print(11, TAB(ColPrint(41)), Format(GCPAGlitNsum / GridArea, "0.0"))
            Print(11, TAB(ColPrint(42)), Format(AGLvertdim(1) - AGLvertdim(2), "0.000"))
            Print(11, TAB(ColPrint(43)), Format(GCPBGlitCsum / GridArea, "0.0"))
            Print(11, TAB(ColPrint(44)), Format(GCPBGlitNsum / GridArea, "0.0"))
            Print(11, TAB(ColPrint(45)), Format(BGLvertdim(1) - BGLvertdim(2), "0.000"))
            Print(11, TAB(ColPrint(46)), Format(GCPMUCKCsum / GridArea, "0.0"))
            Print(11, TAB(ColPrint(47)), Format(GCPMUCKNsum / GridArea, "0.0"))
            Print(11, TAB(ColPrint(48)), Format(MUCKvertdim(1) - MUCKvertdim(2), "0.000"))
            Print(11, TAB(ColPrint(49)), Format(GCPMSOMCsum / GridArea, "0.0"))
            Print(11, TAB(ColPrint(50)), Format(GCPMSOMNsum / GridArea, "0.0"))
            Print(11, TAB(ColPrint(51)), Format(GCPINsum / GridArea, "0.0"))
            Print(11, TAB(ColPrint(52)), Format(RNP(1) / GridArea, "0.0"))
            Print(11, TAB(ColPrint(53)), Format(EcosystemC / GridArea, "0.0"))
            Print(11, TAB(ColPrint(54)), Format(NinfluxYr, "0.00"))
            Print(11, TAB(ColPrint(55)), Format(NhydexpYr, "0.00"))
            Print(11, TAB(ColPrint(56)), Format(NdetexpYr, "0.00"))
            Print(11, TAB(ColPrint(57)), Format(LitNminYr, "0.00"))
            Print(11, TAB(ColPrint(58)), Format(MUCKNminYr, "0.00"))
            Print(11, TAB(ColPrint(59)), Format(MSOMNminYr, "0.00"))
            Print(11, TAB(ColPrint(60)), Format(NtransYr, "0.00"))
            Print(11, TAB(ColPrint(61)), Format(NUptakeYr, "0.00"))
            Print(11, TAB(ColPrint(62)), Format(NAGltrfallYr, "0.00"))
            Print(11, TAB(ColPrint(63)), Format(NBGltrfallYr, "0.00"))
            Print(11, TAB(ColPrint(64)), Format(NSINEratA, "0.00"))
            Print(11, TAB(ColPrint(65)), Format(NSINEratC, "0.00"))
            Print(11, TAB(ColPrint(66)), Format(CNPPYr, "0.0"))
            Print(11, TAB(ColPrint(67)), Format(CNEPYr, "0.0"))
            Print(11, TAB(ColPrint(68)), Format(CHetRespYr, "0.0"))
            Print(11, TAB(ColPrint(69)), Format(CAGgrowthYr, "0.0"))
            Print(11, TAB(ColPrint(70)), Format(CBGallocYr, "0.0"))
            Print(11, TAB(ColPrint(71)), Format(CAGltrfallYr, "0.0"))
            Print(11, TAB(ColPrint(72)), Format(CBGltrfallYr, "0.0"))
            Print(11, TAB(ColPrint(73)), Format(CdetExpYr, "0.0"))
            Print(11, TAB(ColPrint(74)), Format(CtoMSOMYr, "0.0"))
            Print(11, TAB(ColPrint(75)), Format(CtoMUCKYr, "0.0"))
            Print(11, TAB(ColPrint(76)), Format(Cmassbal, "0"))
            Print(11, TAB(ColPrint(77)), Format(Nmassbal, "0.0"))
            Print(11, TAB(ColPrint(78)), Format(ErrCount, "0"))
            Print(11, TAB(ColPrint(79)), Format(ErrLast, "0"))
            Print(11, TAB(ColPrint(80)), Format(sppcomb, "0")) ' A way of identifying the set with the output variables
            Print(11, TAB(ColPrint(81)), Format(iinsubset, "0"))
            ' All 15 batch columns are printed, including unused ones.
            For i = 1 To 15
                Print(11, TAB(ColPrint(81 + i)), LRParaChangeVals(iinsubset, i) & " ")
            Next i
            PrintLine(11, TAB(ColPrint(98)), "")
        End If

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
            ' File 15 is written only once, at the end of the last replicate run.
            If irun = nStochasticRuns And iyr = Runyears And iday = 365 Then
                ' Print the individual results for a model run
                PrintLine(15, "i yr   day     spp    indiv   genet   ramet     veg     age      x       y       x       y       C       N       C       N    ")
                PrintLine(15, "              number  number  number  number   repro    (y)     loc     loc   gridloc gridloc   BG      BG      AG      AG ")
                PrintLine(15, "                                                                                               [g C]   [g N]   [g C]   [g N] ")
                PrintLine(15, "  === ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= =======")
            End If
            If irun = nStochasticRuns And iyr = Runyears And iday = 365 Then
                For isp = 1 To 5
                    For iind = 1 To iindmax(isp)
                        If PIP(isp, iind, 3) > 0.0 Or pil(isp, iind, 1) > 0.0 Or pil(isp, iind, 2) > 0.0 Then
                            '  Print stuff to plant output file 15
                            Print(15, TAB(ColPrint(1)), Format(irun, "0"))
                            Print(15, TAB(ColPrint(2)), Format(iyr, "0"))
                            Print(15, TAB(ColPrint(3)), Format(iday, "0"))
                            Print(15, TAB(ColPrint(4)), Format(isp, "0"))
                            Print(15, TAB(ColPrint(5)), Format(iind, "0"))
                            Print(15, TAB(ColPrint(6)), Format(pgr(isp, iind, 1), "0"))
                            Print(15, TAB(ColPrint(7)), Format(pgr(isp, iind, 2), "0"))
                            Print(15, TAB(ColPrint(8)), Format(pgr(isp, iind, 3), "0"))
                            Print(15, TAB(ColPrint(9)), Format(pgr(isp, iind, 4), "0"))
                            Print(15, TAB(ColPrint(10)), Format(pil(isp, iind, 1), "0.00"))
                            Print(15, TAB(ColPrint(11)), Format(pil(isp, iind, 2), "0.00"))
                            Print(15, TAB(ColPrint(12)), Format((Int(pil(isp, iind, 1) / s) + 1), "0"))
                            Print(15, TAB(ColPrint(13)), Format((Int(pil(isp, iind, 2) / s) + 1), "0"))
                            Print(15, TAB(ColPrint(14)), Format((PIP(isp, iind, 3) + PIP(isp, iind, 5)), "0.000"))
                            Print(15, TAB(ColPrint(15)), Format(PIP(isp, iind, 4), "0.0000"))
                            Print(15, TAB(ColPrint(16)), Format(PIP(isp, iind, 1), "0.000"))
                            PrintLine(15, TAB(ColPrint(17)), Format(PIP(isp, iind, 2), "0.0000"))
                        End If
                    Next iind
                Next isp
            End If

            If irun = 1 And iyr = 1 And iday = 365 Then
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
                PrintLine(16, "6 = number of successful daughter rhizomes (belowground) created.")
                PrintLine(16, "6/ind = counter 6 divided by current number of individuals in the species.")
                PrintLine(16, "")
                PrintLine(16, "7 = number of individual-days that a living aboveground stem was completely submerged.")
                PrintLine(16, "7/ind = counter 7 divided by current number of individuals in the species.")
                PrintLine(16, "")
                PrintLine(16, "8 = number of times an individual living stem was killed because it was submerged too long.")
                PrintLine(16, "8/ind = counter 8 divided by current number of individuals in the species.")
                PrintLine(16, "")
                PrintLine(16, "i yr  species    LFA counter by species, counter results: ")
                PrintLine(16, "                 1     1/ind     2     2/ind     3     3/ind     4     4/ind     5     5/ind     6     6/ind     7     7/ind     8     8/ind")
                PrintLine(16, "  === ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= ======= =======")
            End If
            If iday = 365 Then
                For isp = 1 To 5
                    Print(16, TAB(ColPrint(1)), Format(irun, "0"))
                    Print(16, TAB(ColPrint(2)), Format(iyr, "0"))
                    Print(16, TAB(ColPrint(3)), Format(isp, "0"))
                    ' Ratios are per ramet alive at year end; species with none print an empty
                    ' line.
                    If SppRams(isp) > 0 Then
                        Print(16, TAB(ColPrint(4)), Format(LFASpp(isp, 1), "0"))
                        Print(16, TAB(ColPrint(5)), Format(LFASpp(isp, 1) / SppRams(isp), "0.0"))
                        Print(16, TAB(ColPrint(6)), Format(LFASpp(isp, 2), "0"))
                        Print(16, TAB(ColPrint(7)), Format(LFASpp(isp, 2) / SppRams(isp), "0.0"))
                        Print(16, TAB(ColPrint(8)), Format(LFASpp(isp, 3), "0"))
                        Print(16, TAB(ColPrint(9)), Format(LFASpp(isp, 3) / SppRams(isp), "0.0"))
                        Print(16, TAB(ColPrint(10)), Format(LFASpp(isp, 4), "0"))
                        Print(16, TAB(ColPrint(11)), Format(LFASpp(isp, 4) / SppRams(isp), "0.0"))
                        Print(16, TAB(ColPrint(12)), Format(LFASpp(isp, 5), "0"))
                        Print(16, TAB(ColPrint(13)), Format(LFASpp(isp, 5) / SppRams(isp), "0.0"))
                        Print(16, TAB(ColPrint(14)), Format(LFASpp(isp, 6), "0"))
                        Print(16, TAB(ColPrint(15)), Format(LFASpp(isp, 6) / SppRams(isp), "0.00"))
                        Print(16, TAB(ColPrint(16)), Format(LFASpp(isp, 7), "0"))
                        Print(16, TAB(ColPrint(17)), Format(LFASpp(isp, 7) / SppRams(isp), "0.00"))
                        Print(16, TAB(ColPrint(18)), Format(LFASpp(isp, 8), "0"))
                        PrintLine(16, TAB(ColPrint(19)), Format(LFASpp(isp, 8) / SppRams(isp), "0.00"))
                    Else
                        PrintLine(16, "")
                    End If
                Next isp
            End If
        End If
    End Sub

    ' ==== Sums - The routine to re-sum the plant and grid cell pools for output ====
    Private Sub Sums()
        Dim iind As Short       ' Individual (ramet) index
        Dim isp As Short        ' Plant species index
        Dim ix As Short         ' x-coordinate index of the grid cell
        Dim iy As Short         ' y-coordinate index of the grid cell

        ' Species totals count only ramets with live BG and leave out standing dead, unlike
        ' YearEndCalcs. Values are grams for the whole grid.
        PIPCsum = 0.0
        PIPNsum = 0.0
        For isp = 1 To 5
            SppRams(isp) = 0
            SppCsum(isp) = 0.0
            SppNsum(isp) = 0.0
            For iind = 1 To iindmax(isp)
                If PIP(isp, iind, 3) > 0.0 Then
                    SppRams(isp) += 1
                    SppCsum(isp) += (PIP(isp, iind, 1) + PIP(isp, iind, 3) + PIP(isp, iind, 5))
                    SppNsum(isp) += (PIP(isp, iind, 2) + PIP(isp, iind, 4))
                End If
            Next
            PIPCsum += SppCsum(isp)
            PIPNsum += SppNsum(isp)
        Next

        isp = 1
        Sp1AGCsum = 0.0
        Sp1AGNsum = 0.0
        Sp1BGCsum = 0.0
        Sp1BGNsum = 0.0
        Sp1AGnumber = 0.0
        Sp1BGnumber = 0.0
        ' Species 1 totals cover all slots up to iindmax, with or without live BG.
        For iind = 1 To iindmax(isp)
            Sp1AGCsum += PIP(isp, iind, 1)
            If PIP(isp, iind, 1) > 0.0 Then Sp1AGnumber += 1
            Sp1AGNsum += PIP(isp, iind, 2)
            Sp1BGCsum = Sp1BGCsum + PIP(isp, iind, 3) + PIP(isp, iind, 5)
            If PIP(isp, iind, 3) > 0.0 Then Sp1BGnumber += 1
            Sp1BGNsum += PIP(isp, iind, 4)
        Next iind

        GCPAGlitCsum = 0.0
        GCPAGlitNsum = 0.0
        GCPBGlitCsum = 0.0
        GCPBGlitNsum = 0.0
        GCPINsum = 0.0
        GCPMUCKCsum = 0.0
        GCPMUCKNsum = 0.0
        GCPMSOMCsum = 0.0
        GCPMSOMNsum = 0.0
        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax
                GCPAGlitCsum += GCP(ix, iy, 1)
                GCPAGlitNsum += GCP(ix, iy, 2)
                GCPBGlitCsum += GCP(ix, iy, 7)
                GCPBGlitNsum += GCP(ix, iy, 8)
                GCPINsum += GCP(ix, iy, 3)
                GCPMUCKCsum += GCP(ix, iy, 9)
                GCPMUCKNsum += GCP(ix, iy, 10)
                GCPMSOMCsum += GCP(ix, iy, 5)
                GCPMSOMNsum += GCP(ix, iy, 6)
            Next iy
        Next ix

    End Sub

End Module

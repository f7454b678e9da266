Partial Module MondrianMod1

    Const maxyrs As Int16 = 100             '-- maximum duration of Monte Carlo Simulation in years



    Public myIntfcMain As New frmIntfcMain
    Public myInitial As New frmInitial
    Public myEndMsg As New frmEndMsg
    Public myProgress As New frmProgress
    Public myLRSProgress As New frmLRSProgress        '-- don't update progress form for every run if a large run set is being performed.


    '-- Declaration of variables.
    Public maxindivs As Integer         ' (maxindivs set in input parameter file.) -- maximum number of individuals that can be initiated or added to during any year across all species (maxindivs = maxgenets * ncells)
    Public maxgenets As Int16           '-- (maxgenets set in input parameter file) -- maximum number of genets;  limited to (ncells/100) for space constraint reasons.
    Public ncells As Int16              '-- number of cells per species; equals GridixMax * GridiyMax
    Public s As Single                  '-- interval between grid cells (m)
    Public GridixMax As Int16           '-- number of grid cells in i, x direction.  Integer > 0.
    Public GridiyMax As Int16           '-- number of grid cells in i, y direction.  Integer > 0.
    Public GridArea As Single           '-- area (m^2) of a grid cell
    '-- mass balance testing variables and error handling
    Dim EcosystemC As Single
    Dim EcosCinout As Single        '(g/m2) total C in and out due to inflow, petrification and outflow (input and output only, not trade internal to ecosystem)
    Dim EcosystemN As Single
    Dim EcosNinout As Single        '(g/m2) total N in and out due to inflow, petrification, outflow and land influx (input and output only, not trade internal to ecosystem)
    Dim Cmassbal As Single              '(g/m2) in cell GridixMax, GridiyMax total C minus input and output (C should balance)
    Dim Nmassbal As Single              '(g/m2) in cell GridixMax, GridiyMax total N minus output (N should balance)
    Dim Sp1AGCsum As Single
    Dim Sp1AGNsum As Single
    Dim Sp1BGCsum As Single
    Dim Sp1BGNsum As Single
    Dim Sp1AGnumber As Single
    Dim Sp1BGnumber As Single
    Public CIDistCostParm As Single     '-- parameter in carbon investment to rhizome distance allocation function [m*gC] integer > 0.
    Public BGpersist As Int16           '-- belowground persistence in years.  Integer > 0.  Amount of BGC (and NL) still alive this number of years after being laid down.
    Dim LTflooddepth As Single
    Dim FlushPropMult As Single             '-- parameter for proportion of flow passing through cell per hour.  Linear fn of biom in cell and veg reduction of flow.
    Dim DetExpProp As Single                '-- proportion of detritus exportable from cell and causing turbidity, due to wind and bioturbation (Seems very high.)
    Dim kMSOM As Single                     '-- POM decomposition rate constant for MSOM
    Dim kMUCK As Single                     '-- POM decomposition rate constatn for MUCK 
    Dim LitAnmod As Single                  '-- annual modifier account for the slow loss of litter during burial (can be 1 = no effect)
    Dim MuckAnmod As Single
    Dim MSOMAnmod As Single
    Dim kBioturb As Single
    Dim GCPhumProp As Single                '-- in GCP, proportion of non-woody plant litter (leaf litter) used to create humus.  
    'The remainder is considered to go into biomass production and is not tracked in GCP.
    Dim LitCritCNRat As Single              '-- litter C/N ratio above which N is immobilized in litter.  Small +.  (gC/gN)
    Dim HumifCNrat As Single            '-- C to N ratio for humus creation.  (gC/gN)
    Dim TeffLitOMparm As Single         '-- parameter for temperature effect on litter and OM decomposition and mineralization
    Dim bdAGL As Single                 '-- bulk density of litter (gC/m3)
    Dim bdBGL As Single                 '-- bulk density of litter (gC/m3)
    Dim bdMUCK As Single                '-- bulk density of MUCK (g/m3)
    Dim bdMSOM As Single                '-- bulk density of MSOM (g/m3)
    Dim cconcMUCK As Single             '-- average C concentration of MUCK (mg/L) (C part of organic C concentration in the gC to gN ratio unit used for GCP.)
    Dim cconcMSOM As Single             '-- average C concentration of MSOM (mg/L) (C part of organic C concentration in the gC to gN ratio unit used for GCP.)
    Dim cconcTissue As Single           '-- average C concentration of tissue (gC/m3)
    Dim AGLThicknessSum As Single       '-- total thickness of all AGL levels (to keep track of layer thickness)
    Dim AGLThicknessAvg As Single       '-- average thickness of AGL
    Dim MUCKThicknessSum As Single      '-- total thickness of all MUCK levels (to keep track of layer thickness)
    Dim MUCKThicknessAvg As Single      '-- average thickness of MUCK
    Dim BGLspread As Single             '-- depth in upper soil layer (LAYER 2) to which fresh BGL is considered to be thoroughly mixed when dead.  (m)
    Dim MSOMdepth As Single             '-- depth of MSOM layer.  (m)
    Dim NitrifParm As Single            '-- constant for converting month ave. soil temperature (dgC) to nitrification rate.  (also used for mineralization of peat)
    Dim DntrParm As Single              '-- constant for converting Eh (oxygen level) to proportion of time for each month is groundwater present, active in denitrification.
    Dim AZdepth As Single               '-- depth of active zone for nitrification/denitrification, in meters below the surface of MSOM.
    Dim HetRespBench As Single          '-- respiration rate of heterotrophic benthic biomass (relative to chl a) per day at 20 deg C (substantially lower than for periphyton)
    Dim CH4P0 As Single                 '-- sediment methanogenesis rate constant at 0 deg C per year.  (gC/m3)
    Dim CH4oxIn As Single               '-- constant for quantity of oxygen in in water column required for oxidizing 1 C of CH4.  Dimensionless [gO2 per gC]
    Dim CH4oxAer As Single              '-- constant for quantity of oxygen in Rhizosphere for oxidizing 1 C of CH4.  Dimensionless [gO2 per gC]
    Dim DntrN2OProp As Single           '-- proportion of denitrification release in the form of N2O (rest in form of N2)
    Dim N2Op1d As Single                '-- parameter for N2O production (decay in 4m depth)
    Dim N2Op4d As Single                '-- parameter for N2O production (decay in 4m depth)
    Dim N2Oplt As Single                '-- parameter for N2O emissions (decay in yrs to produce lit)
    Dim N2Opdepth As Single             '-- convert denitrification to N2O over 4m depth (SAN).  (m)  (can be set to 1 if not used)
    Public Baseyear As Int16                    '  -- first year of model run [yr]  "HIGH LEVEL INPUT - YR"  integer > 0.
    Public Runyears As Int16                    '-- Number of years in simulation (runs)  Integer > 0.
    Dim NH4NinflowMult As Single     '-- linear multiplier for flow (m3/d) to NH4N input concentration (m3/d)
    Dim NO3NinflowMult As Single      '-- linear multiplier for flow (m3/d) to NO3N input concentration (putting this in as NH4N because that's what tarules stuff refers to)
    Dim NH4NinputPpt As Single             '-- NH4 input ppt (gN/m2/yr) to itemized land
    Dim NO3NinputPpt As Single             '-- NO3 input ppt (gN/m2/yr) to itemized land
    Dim TambAnnAvgStart As Single                '-- Annual average temperature at beginning of simulation (deg C)
    Dim TambAnnAvgEnd As Single             '-- Annual average temperature at end of simulation (deg C)
    Dim TambMaxDev As Single            '-- Mean deviation of daily average temp. from annual average temp. (deg C)
    Dim TdayAir As Single               '-- Air temperature (deg C)
    Dim TdayWater As Single             '-- Temperature of water (deg C)
    Dim WaterlvlDay As Single                   '-- water level (m) (minus is depth deeper than surface)
    Dim TrailAvgWlvl As Single      '-- average water level in last 5 days (avg used in biomass distribution among the plant species.)
    '        ...REGIONAL INPUTS AND INITIAL CONDITIONS FOR CGEN MODEL   
    ' -------------- VEGETATION -------------------
    Public Printvars As Int16           '  -- Monitor number of output sets to print during run. (*)  integer >0
    ' -------------- Seasonal calcs  ---------------
    Dim GSstart As Int16            '-- start of growing season (a day of year). Integer >0 
    Dim GSend As Int16          ' -- end of growing season (a day of the year). Integer >0 
    Dim GSeas As Boolean                ' -- growing season (True or False)
    '-- Biomass cutting mgmt string
    Dim BioCutStartYr As Int16          '-- biomass cutting management start year (Integer >0)
    Dim BioCutEndYr As Int16            '-- biomass cutting management end year (Integer >0)
    Dim BioCutHeight As Single          '-- biomass cutting management decrement in plant height
    Dim BioCut As Boolean           '-- biomass cutting management treatment occur (True or False)
    Dim BioCutRemoval As Int16          '-- biomass cutting removal;  0 = none, 1 = partial, 2 = complete (Integer >0)
    '-- Herbicide management string
    Dim HbcideStartYr As Int16          '-- Herbicide management start year (Integer >0)
    Dim HbcideEndYr As Int16                    '-- herbicide management end year (Integer >0)
    Dim HbcidePen As Single             '-- herbicide management penetration through top layer of biomass (Integer >0)
    Dim Hbcide As Boolean           '-- Herbicide management treatment occur (True or False)
    '-- Burning management string
    Dim BurnTrStartYr As Int16          '-- Burning management start year (Integer >0)
    Dim BurnTrEndYr As Int16                    '-- Burning management end year (Integer >0)
    Dim BurnTrLitSev As Single          '-- Burning severity (proportion of litter removed by burn) (Single > 0)
    Dim BurnTrNVol As Single            '-- Burning nitrogen volatilization (Proportion of litter N & live N removed through volatilization)  (Single >0)
    Dim BurnTrLiveEff As Single         '-- Burning live biomass kill effectiveness (Single >0)
    Dim BurnTr As Boolean           '-- Burning management treatment occur (True or False)
    Dim BurnTrHeight As Single          '-- amount of downward shift in plant biomass after a burn (m)


    Public nStochasticRuns As Int16     '-- Total No. of Boomer runs in one updating loop (Integer > 0)
    Public PrintSuppress As Boolean     '-- Boolean for printing run number and totals per run (true or False)
    Public LargeRunSet As Boolean       '-- suppress printing and graphing in large run sets set by main interface 
    Public ninsubset As Int16           '--number of parameter change scenarios (subsets) to run (same number of model runs).
    Dim sppcomb As Int16                '-- very high level value specifying a particular species combination
    '-- variables from the auto-format tab of the main interface
    Public Graphvars As Int16           '  -- Monitor number of output variables to plot on graph at end of run. (*)  integer >0
    Public GraphBackColor As Int16              ' (set in input parameter file)
    '-- Output files.
    Public outfile11 As String
    Public outfile15 As String
    Public outfile16 As String
    Public outfile17 As String
    '-- input files
    Public parafile As String
    Public seedfile As String
    Public scenariofile As String
    Public batchfile As String
    '-- output folder
    Public outputfolder As String
    '-- variables for keeping track of processes that play out over a step longer than 1 day (like the SAV growing season).
    '-- This is only for things that are going to affect the summaries.  Calcs don't need to accumulate from the intalled value.
    Dim PIPCsum As Single
    Dim PIPNsum As Single
    Dim GCPAGlitCsum As Single
    Dim GCPAGlitNsum As Single
    Dim GCPBGlitCsum As Single
    Dim GCPBGlitNsum As Single
    Dim GCPINsum As Single
    Dim GCPMUCKCsum As Single
    Dim GCPMUCKNsum As Single
    Dim GCPMSOMCsum As Single
    Dim GCPMSOMNsum As Single
    Dim LitNminGCPDay As Single             '-- mg/m3, daily total of all N mineralized by NPD (NPD bacterial cycle).
    Dim MSOMNminGCPDay As Single            '-- mg/m3, daily total of all N mineralized by NPD (NPD bacterial cycle).
    Dim MUCKNminGCPDay As Single            '-- mg/m3, daily total of all N mineralized by NPD (NPD bacterial cycle).
    Dim NitrifDay As Single                 '-- mgN/m3
    Dim N2DntrDay As Single             '-- mgN/m3
    Dim N2ODntrDay As Single            '-- mgN/m3
    Dim CtoMSOMDay As Single                '-- mgC/m3, daily total of all C transferred from litter to MSOM (NPD bacterial cycle).
    Dim CtoMUCKDay As Single                '-- mgC/m3, daily total of all C transferred from MSOM to MUCK (NPD bacterial cycle).
    Dim CO2CRespDay As Single
    Dim CH4CRespDay As Single
    Dim ErrCount As Integer     '-- a count of the number of errors that occur during the run
    Dim ErrLast As Int16            '-- the last error that occured 
    Dim firstErr13 As Boolean       '-- is it the first time mortality caused by scouring occurs?
    Dim LTfloodtally As Integer     '-- tally or flood impact days for year
    '-- running yearly sums of spatially variable variables
    Dim NtransYr As Single      '--  (g/day/m2) proportion of daily sediment-water nitrogen transfer that is transferred at day-1, reduced by log decay constant afterward.
    '-- keeping track of N in and out of system.  The W is for "water column", the s in spp in "hydrologic".
    Dim NH4NhydexpYr As Single
    Dim NO3NhydexpYr As Single
    Dim NH4NUptakeYr As Single
    Dim NO3NUptakeYr As Single
    Dim NH4NinfluxYr As Single
    Dim NO3NinfluxYr As Single
    Dim NinfluxLandYr As Single
    Dim NdetexpYr As Single
    Dim NAGltrfallYr As Single      '-- running yearly sum of N (mgN/m2/d) falling as litterfall
    Dim NBGltrfallYr As Single      '-- running yearly sum of N (mgN/m2/d) being transferred to BGL from escaping rhizomes
    Dim NAGltrfallDay As Single     '-- daily N (mgN/m2/d) falling as litterfall
    Dim NBGLtrfallDay As Single     '-- daily N (mgN/m2/d) being transferred to BGL from escaping rhizomes
    Dim LitNminYr As Single         '-- yearly total of all N mineralized by NPD (NPD bacterial cycle).
    Dim MSOMNminYr As Single        '-- yearly total of all N mineralized by NPD (NPD bacterial cycle).
    Dim MUCKNminYr As Single        '-- yearly total of all N mineralized by NPD (NPD bacterial cycle).
    Dim NitrifYr As Single
    Dim N2DntrYr As Single
    Dim N2ODntrYr As Single
    Dim CNPPYr As Single
    Dim CNEPYr As Single
    Dim CNEEYr As Single
    Dim CO2CRespYr As Single
    Dim CH4CRespYr As Single
    Dim CAGgrowthYr As Single       '-- running yearly sum (g/m2 map cell) of daily total C in AG growth
    Dim CBGallocYr As Single        '-- running yearly sum (g/m2 map cell) of daily total C alloc to BG by all species
    Dim CAGltrfallYr As Single      '-- running yearly sum (g/m2 map cell) of daily total C in AG litterfall
    Dim CBGltrfallYr As Single      '-- running yearly sum (g/m2 map cell) of daily total C in BG litterfall (rhizome death)
    Dim CAGltrfallDay As Single     '-- daily sum (gC/m2/d) of C in AG litterfall
    Dim CBGLtrfallDay As Single     '-- daily sum (gC/m2/d) of C being transfered to BGL from escaping rhizomes
    Dim CdetExpYr As Single
    Dim CtoMSOMYr As Single
    Dim CtoMUCKYr As Single
    'Global variables set in reading of input file and used in multi-module processes
    Public LitSuppressVR As Boolean    '-- should litter be shown in a lighter color behind standing water at flood time (False or True)
    Public LitSpatDistr As Int16        '-- litter spatial distribution; 0 = linked to spp biomass cells, 1 = constant in grid (0 or 1)
    Public TeffOM As Boolean            '-- model response of OM and PON decomposition to temperature shifts (True or False)
    Public TeffLitOM As Boolean         '-- model temperature effect on litter and OM decomposition and mineralization (True or False)
    Public LgtComp As Boolean           '-- is light competition modelled (simulation time increases significantly) (True or False)
    Public FloodMortality As Boolean    '-- is mortality of SAV modeled from long-term flooding (True or False).  (long term only.)
    Public ClonalBranching As Boolean   '-- is the modelling of clonal plants creating more biomass on existing genets (monopodial shoots) used (Can lead to explosive growth.)
    Public PTNSN As Boolean             '-- is peat taken from CbLitter and transferred to Nsn algal symbionts?
    Dim BrVisFreq As Int16          '  '-- frequency of branch visit by answer code. (*)
    Dim MGSPrintDay As Int16        '-- primary day Monte Carlo file output begins.  Outputs 
    'other internal global variables
    Public iindmax(5) As Integer      '-- maximum index value for pil rows for each species, called indmax in old program.
    Dim igenmax(5) As Int16        '-- maximum genet number for each species
    Public SppInclude(5) As Boolean        '-- is a species included in the run?
    ''' <summary>
    ''' maxindivs is still 0 when this module is first set up, so pil, pgr, pga, PIP, Phgt and
    ''' Pdsubmerged only get their working size from the ReDim in RunInit. Index 0 of the species
    ''' dimension is never used; species run 1 to 5.
    ''' </summary>
    Public pil(5, maxindivs, 2) As Single
    '-- this is an array of float values that can get a little complicated.  This is a three dimensional array of singles:
    '-- [ip] = (1 To 5) -- species number
    '-- [ip] = (0 to maxindivs) -- individual index number
    '-- [ip] = (1 to 2) -- x and y location of cell
    Public pgr(5, maxindivs, 10) As Integer
    '-- this is an array of integer state values.  This is a three dimensional array of integers.
    '-- [ip] = (1 to 5) -- species number
    '-- [ip] = (0 to maxindivs) -- individual identifier number. generally is the same number as genet number
    '-- [ip] = (1 to 10) -- integer state variable values:  
    '-- (1) genet index number (ip=genet index number or grgen in old nomenclature, keeps track of origins of clonal species).
    '-- (2) maximum number of branches (grbmin in old nomenclature)
    '-- (3) current number of branches (grbran in old nomenclature)
    '-- (4) age in years of branch (grage in old nomenclature)
    '-- (8) growing orientation (angle!) (grdirv in old nomenclature) - set but not used for submerged species.
    Public pga(5, maxindivs) As Single
    '-- this is a two dimensional array of Single values.  
    '-- [ip] = 1 to 5 -- species number, 
    '-- [ip] = (0 to maxindivs) -- individual index number
    Public PIP(5, maxindivs, 7) As Single
    '-- These are just few important variables that are sampled and tracked during the run.
    Dim Phgt(5, maxindivs) As Single
    Dim Pdsubmerged(5, maxindivs) As Integer
    ''' <summary>
    ''' GCP, gckcalcs and kL are fixed at 25 by 25, so GridixMax and GridiyMax must not exceed 25. A
    ''' cell index is computed as Int(x / s) + 1, so with s = 2 m a plant at x = 49.9 m falls in
    ''' cell 25.
    ''' </summary>
    Public GCP(25, 25, 10) As Single
    '-- Arrangement: row, column, pool)
    Public GCPinit(10) As Single
    Dim gckcalcs(25, 25, 2) As Single
    '-- arrangement (row, col, kcalculationvarvalue).
    '-- kcalculationvarvalue = 1 is mixed flux calculations factor.
    '-- kcalculationvarvalue = 2 is upstream cell outflow factors.
    Dim kL(25, 25) As Single
    '-- turnover rate constant (day-1) for fragmentation and export of EFD fraction of detritus.
    Dim LFASpp(5, 25) As Integer          '-- has this species been found in this LFA in the current year?  
    '-- there is an index value for which year something has been found. Set to year in which presences is detected initially.
    Dim RNP(2) As Single
    '-- This section is for parameter and state variables that do not vary by spatial unit (grid cell), 
    '   but can vary annually because they interact with other state variables.
    Public SppInitNum(5) As Int16 '-- number of genets (of this species) to initiate in each cell.  (<number of cells) integer > 0.
    Public SppInitYr(5) As Int16  '-- year of initiation of the species.  integer >0
    Public SppInitCohorts(5) As Int16 '-- number of cohorts of initiations of a species. Integer > 0.
    Public SppInitInterval(5) As Int16 '-- number of years between cohorts.  Integer >0.
    Public SppBckgndNum(5) As Single '-- number of new genets of this species to initiate each year after final cohort.  (fraction allowed is between 0 and 1). Float > 0.
    'species parameters, none of them varying by year.
    Dim SppName(5) As String
    Dim SppCsum(5) As Single
    Dim SppAGCsum(5) As Single
    Dim SppNsum(5) As Single
    Dim SppRhiz(5) As Int16
    Dim SppStems(5) As Int16
    Dim initRamC(5) As Single
    Dim initBGCNrat(5) As Single
    Dim initAGCNrat(5) As Single
    Dim maxPlantAGC(5) As Single
    Dim maxPlantBGC(5) As Single
    Dim PlantType(5) As Int16
    Dim resorbProp(5) As Single
    Dim maxLongev(5) As Int16
    Dim PlantLitProp(5) As Single
    Dim kLit(5) As Single
    Dim relGrate(5) As Single
    Dim rhizRetCProp(5) As Single
    Dim rhizAllocCProp(5) As Single
    Dim cidist(5) As Single        '-- calculation of C investment to distance from parent branch in rhizome production.  
    '-- Parameter and variable values this array.  Set in RunInit or SppProcCalcIn.  
    '-- Used in GCP distributions (in GCPInit). 
    Dim AGEstparmA(5) As Single        '-- parameter for conversion of biomass to establishment probability function.  
    '-- Arrangement:  rows represent 1 to 5 species (respectively).
    Dim CallocBGprop(5) As Single      '-- In sensitivity analysis at 5% level, proportion of AGgrowthC allocated to BG tissue.  (Also in intfc, but part of biology.) proportion.
    Dim MaxVRangle(5) As Single     '-- radius to search for neighboring vegetation. Radius will be very large (over 1000 II) if species can form dense monocultures.  
    Dim PBGCNNmin(5) As Single          'bkg: Minimum nitrogen allocation from PBG in g/m2 to AG growth; only impacted by density. Species parameter.  
    Dim SubsidyPar(5) As Int16         'hh: Dispersal subsidy parameter; 1 = yes, 0 = no
    Dim FloodMortDays(5) As Int16      '-- threshold number of flood days after which AGsymb [always] becomes subject to mortality and 
    'cannot escape flooding by growing taller.
    Dim AlloBioHgtA(5) As Single
    Dim AlloBioHgtB(5) As Single
    Dim LgtExtCurveA(5) As Single
    Dim LgtExtCurveB(5) As Single
    Dim LgtExtCurveC(5) As Single
    Dim LgtEHeight(5) As Single
    Dim BioFullShade(5) As Single
    Dim TbranchProb(5) As Single
    Dim LbranchProb(5) As Single
    '-- define vertical dimensions and array for vertical levels for each spatial level 
    '   (AGL, BGL, AG Symbiont Algae, BG symbiont algae, AG NonSymbiont algae, BG NonSymbiont algae,
    ' Burrowing Animals, Live Crayfish, Dead Fish, Dead Crayfish, Swimming Animals, Benthic Animals)
    ' First number is the number of vertical levels.  
    'Last number is the maximum available height (+) or depth (-) of that layer from the bottom of the next layer up.
    Dim AGLvertdim(2) As Single        '-- AGL depth from water surface to top of next layer (surface)
    Dim BGLvertdim(2) As Single        '-- BGL depth from water surface to top of next layer (top of MSOM)
    Dim MUCKvertdim(2) As Single       '-- MUCK depth from water surface to top of next layer (surface)
    Dim MSOMvertdim(2) As Single       '-- MSOM depth from water surface to top of next layer (top of MUCK)
    Dim NH4vertdim(2) As Single        '-- layer dimensions for NH4 (depth from surface to bottom of MUCK: total GW level).  
    Dim NO3vertdim(2) As Single        '-- layer dimensions for NO3 (depth from surface to bottom of MUCK: total GW level).
    '-- define vertical and horizontal dimension array for all input land data provided by user
    Dim Waterlvl(0 To maxyrs, 0 To 365) As Single     '-- horizontal array for baseline water level (depth = negative height)
    Dim WaterlvlLast5days(5) As Single         '-- array of sums of last 5 days of water level.  Used to put biomass in cells above the water.
    Dim NH4NinputLand(0 To maxyrs, 0 To 365) As Single '-- (mg/l)    horizontal array for baseline NH4 input from external source
    Dim NO3NinputLand(0 To maxyrs, 0 To 365) As Single '-- (mg/l)   horizontal array for baseline NO3 input from external source
    Dim FlushProp(0 To maxyrs, 0 To 365) As Single     '-- proportion of flow passing through cell per hour.  
    'Linear fn of biom in cell and veg reduction of flow.  (Zero if no vegetation.)
    '-- management
    Dim MowTmt(0 To maxyrs, 0 To 365) As Int32         '--  mowing treatment category in LFA in m2.  -1 = no mowing.  > 0 is number of available (can increase with greater water levels) mowing treatment categories.
    Dim MowHeight(0 To maxyrs, 0 To 365) As Single        '-- amount of live biomass height removed by mowing.  (m)
    Dim BioCutDay(5) As Int16          '-- what is the dayindex of biomass cutting on the previous year.
    Dim HbcideDay(5) As Int16          '-- what is the dayindex of herbicide application on the previous year.
    Dim BurnTrDay(5) As Int16          '-- what is the dayindex of burning management on the previous year.



    Dim RGRLgtModSum(5) As Single      '-- sum of light modifer values
    Dim RGRLgtModNum(5) As Int32             '-- number of light modifer values
    Dim PropBGCNneedAnnTot(5) As Single    '-- total of Prop BGCN needous values for a species for a year -- used for averaging each year.
    Dim PropBGCNneedAnnNum(5) As Int32       '-- Prop BGCN needous values for a species for a year -- used for averaging each year.
    Dim CNPPDaySpp(5) As Single
    Dim CNPPYrSpp(5) As Single
    Dim CANPPYrSpp(5) As Single
    Dim ParaValue(600) As Single                                           '-- Arrangement:  rows represent 1 to 600 parameters in input parameter file.
    Dim LRParaChangeIndex(16) As Int16                                     'parameter number keyed to LRParaChangeVals array
    Dim LRParaChangeName(16) As String                                  'parameter name keyed to LRParaChangeVals array
    Dim LRParaChangeVals(250, 16) As Single
    '-- Arrangement:  rows represent up to 250 parameter values to be changed (for highest level of 16 variables).
    Dim OutputComments(16) As String
    Dim nLRParaChangVars As Int16

    Public Sub MondrianMain()
        Dim insub, irun, iyr, iday As Int16
        SetRunsInit()
        For insub = 1 To ninsubset
            ' Parameters are revised per subset only in a large run set. Otherwise every subset
            ' uses the same assigned parameters.
            If LargeRunSet Then ParaRevise(insub)
            ParaAssign()
            For irun = 1 To nStochasticRuns
                RunInit(irun, insub)
                For iyr = 1 To Runyears
                    YearInit(iyr)
                    ' New genets for the year are placed before day 1, so they take part in all of
                    ' that year's daily processes.
                    DistrInit(iyr)
                    For iday = 1 To 365
                        DayInit(iyr, iday)
                        NutrientInputs(iyr, iday)
                        NutrientTrans()
                        Litterfall(iyr, iday)
                        DetritalDyn(iyr, iday)
                        If GSeas Then
                            BGNUptake()
                            ' Stem establishment runs only on growing-season days divisible by 5.
                            If iday Mod 5 = 0 Then AGStemEstablish(iday)
                            AGPlantGrowth(iday)
                            ' Rhizome reproduction runs every 8th day counted from GSstart, so it
                            ' first runs on GSstart itself.
                            If (iday - GSstart) Mod 8 = 0 Then BGRhizRepro()
                            If FloodMortality Then FloodingMortality(iyr, iday)
                        End If
                        ' This runs once a year, on the first day after the growing season. With
                        ' GSend = 365 that day is never reached.
                        If iday = GSend + 1 Then Senescence()
                        ' Unlike FloodingMortality, this runs on every day of the year, not only
                        ' in the growing season.
                        If FloodMortality Then FloodingMortality2(iyr, iday)
                        NutrientExport(iyr, iday)
                        DayEndCalcs()
                        ' Year-end steps follow the day's export and daily sums, so day 365 is
                        ' included before the mass balance is taken.
                        If iday = 365 Then
                            AgeIncrement()
                            YearEndCalcs()
                        End If
                        ' Sums and Printout run after the year-end steps, so on day 365 they see
                        ' the balance just computed.
                        Sums(iday)
                        Printout(insub, irun, iyr, iday)
                    Next
                Next
            Next
        Next
        FileClose(11)
        FileClose(13)
        FileClose(15)
        FileClose(16)
        FileClose(17)
        If LargeRunSet Then
            myLRSProgress.Close()
        Else
            myProgress.Close()
        End If
        myEndMsg.Show()
    End Sub

    Private Sub DistrInit(ByVal iyr As Int16)
        Dim isp, icoh, igen, inum As Int16
        For isp = 1 To 5
            If SppInitNum(isp) > 0 Then
                For icoh = 1 To SppInitCohorts(isp)
                    ' Cohort icoh starts in year SppInitYr + (icoh - 1) * SppInitInterval.
                    ' Example: start year 1, interval 5 and 3 cohorts give years 1, 6 and 11.
                    If SppInitYr(isp) + (icoh - 1) * SppInitInterval(isp) = iyr Then
                        ' igen is the next unused genet number. DistrRandom advances igenmax as it
                        ' creates genets.
                        igen = igenmax(isp) + 1
                        DistrRandom(isp, SppInitNum(isp), igen)
                    End If
                Next
            End If
            ' Background recruitment is checked whether or not SppInitNum is set. It starts the
            ' year after the final cohort year, so year 12 in the example above.
            If SppBckgndNum(isp) > 0 Then
                If iyr > SppInitYr(isp) + SppInitInterval(isp) * (SppInitCohorts(isp) - 1) Then
                    igen = igenmax(isp) + 1
                    ' A value below 1 is a yearly probability of adding one genet. Example: 0.3
                    ' adds one genet in about 3 years out of 10.
                    If SppBckgndNum(isp) < 1 Then
                        ' Randomize with no argument reseeds from the system timer, so draws
                        ' differ between runs.
                        Randomize()
                        If SppBckgndNum(isp) > Rnd() Then DistrRandom(isp, 1, igen)
                    Else
                        ' CInt rounds to the nearest integer, with halves going to the even
                        ' number. Example: 1.6 gives 2 and 2.5 gives 2.
                        inum = CInt(SppBckgndNum(isp))
                        DistrRandom(isp, inum, igen)
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub DistrRandom(ByVal isp As Int16, ByVal inumb As Int16, ByVal igen As Int16)
        Randomize()
        ' The whole batch is refused when its last genet would run past maxgenets, so nothing is
        ' partly created. Example: igen 95, inumb 7 and maxgenets 100 end at 101 > 100, so none
        ' are created and error 18 is logged.
        If igen + inumb - 1 > maxgenets Then
            MsgBox("Mondrian tried to create more than " & maxgenets & " genets in species " & isp & ". The genets were not created and an error was logged.", MsgBoxStyle.OkOnly)
            ErrCount = ErrCount + 1
            ErrLast = 18
        Else
            Dim inew As Int16
            Dim iind As Integer
            Dim znorm, ramprop, agc, bgc, agn, bgn As Single
            Dim found As Boolean
            For inew = 1 To inumb
                iind = 0
                found = False
                ' When no free slot is found, that genet is skipped without an error. Genet
                ' numbers still advance with inew, which can leave gaps.
                Findiind(isp, found, iind)
                If found Then
                    ' Rnd is in [0, 1), so locations fall in [0, s * GridixMax) and the cell index
                    ' derived from them stays within 1 to GridixMax.
                    pil(isp, iind, 1) = s * GridixMax * Rnd()
                    pil(isp, iind, 2) = s * GridiyMax * Rnd()
                    znorm = NormDist()
                    ' Size is initRamC with a normal spread of 25 percent, clipped to 0 to 1.
                    ' Example: initRamC 0.4 gives 0.5 at znorm = +1 and -0.1 at znorm = -5, which
                    ' is clipped to 0.
                    ramprop = (1 + 0.25 * znorm) * initRamC(isp)
                    If ramprop > 1 Then ramprop = 1
                    If ramprop < 0 Then ramprop = 0
                    agc = ramprop * maxPlantAGC(isp)
                    PIP(isp, iind, 1) = agc
                    bgc = ramprop * maxPlantBGC(isp)
                    PIP(isp, iind, 3) = bgc
                    PIP(isp, iind, 5) = 0
                    ' New plant carbon counts as an input so that Cmassbal is not shifted by the
                    ' planting.
                    EcosCinout += agc + bgc
                    ' Only AG nitrogen is reduced by resorbProp. Example: maxPlantAGC 100, ramprop
                    ' 0.5, resorbProp 0.2 and initAGCNrat 25 give 0.8 * 50 / 25 = 1.6.
                    agn = (1 - resorbProp(isp)) * ramprop * maxPlantAGC(isp) / initAGCNrat(isp)
                    PIP(isp, iind, 2) = agn
                    bgn = ramprop * maxPlantBGC(isp) / initBGCNrat(isp)
                    PIP(isp, iind, 4) = bgn
                    EcosNinout += agn + bgn
                    pgr(isp, iind, 1) = igen + inew - 1
                    igenmax(isp) = pgr(isp, iind, 1)
                    pgr(isp, iind, 2) = 0
                    pgr(isp, iind, 3) = 0
                    ' Ages start anywhere from 0 to maxLongev - 1 (0 to 9 for maxLongev 10), so a
                    ' cohort does not all reach maximum age in the same year.
                    pgr(isp, iind, 4) = Int(Rnd() * maxLongev(isp))
                    pgr(isp, iind, 5) = 0
                    pgr(isp, iind, 6) = 0
                    pgr(isp, iind, 7) = 0
                    pgr(isp, iind, 8) = 0
                    pgr(isp, iind, 9) = 0
                    pgr(isp, iind, 10) = 0
                    ' The orientation angle is in radians, in [0, 6.28).
                    pga(isp, iind) = 6.28 * Rnd()
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Polar rejection method: it draws points until one lies strictly inside the unit circle and
    ''' returns one standard normal value (mean 0, sd 1). The second value the method yields is not
    ''' used.
    ''' </summary>
    Private Function NormDist() As Single
        ' rsq starts at 1 so the loop runs at least once.
        Dim rsq As Single = 1
        Dim v1, v2 As Single
        Do Until rsq < 1
            v1 = 2 * Rnd() - 1
            v2 = 2 * Rnd() - 1
            rsq = v1 ^ 2 + v2 ^ 2
        Loop
        Return v1 * Math.Sqrt(-2 * Math.Log(rsq) / rsq)
    End Function

    Private Sub DayEndCalcs()
        CAGltrfallYr += CAGltrfallDay
        CBGltrfallYr += CBGLtrfallDay
        NAGltrfallYr += NAGltrfallDay
        NBGltrfallYr += NBGLtrfallDay
    End Sub

    Private Sub YearEndCalcs()
        EcosystemC = 0
        EcosystemN = 0
        Dim isp, ix, iy As Int16
        Dim iind As Integer
        Dim plantC As Single = 0
        Dim plantN As Single = 0
        For isp = 1 To 5
            For iind = 1 To iindmax(isp)
                ' Plant carbon is pools 1, 3, 5 and 6 and plant nitrogen is pools 2, 4 and 7. Dead
                ' AG pools 6 and 7 still count as plant mass here.
                plantC = plantC + PIP(isp, iind, 1) + PIP(isp, iind, 3) + PIP(isp, iind, 5) + PIP(isp, iind, 6)
                plantN = plantN + PIP(isp, iind, 2) + PIP(isp, iind, 4) + PIP(isp, iind, 7)
            Next
        Next
        EcosystemC += plantC
        EcosystemN += plantN
        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax
                ' Over the whole grid, GCP pools 1, 5, 7 and 9 are summed as carbon and pools 2,
                ' 3, 4, 6, 8 and 10 as nitrogen. RNP(1) and RNP(2) add to nitrogen only.
                EcosystemC = EcosystemC + GCP(ix, iy, 1) + GCP(ix, iy, 5) + GCP(ix, iy, 7) + GCP(ix, iy, 9)
                EcosystemN = EcosystemN + GCP(ix, iy, 2) + GCP(ix, iy, 3) + GCP(ix, iy, 4) + GCP(ix, iy, 6) + GCP(ix, iy, 8) + GCP(ix, iy, 10)
            Next
        Next
        EcosystemN = EcosystemN + RNP(1) + RNP(2)
        ' Cmassbal and Nmassbal are total stocks minus the running in/out tallies. A conserving
        ' model keeps them unchanged from year to year. New genets add their C and N to the
        ' tallies in DistrRandom for this reason.
        Cmassbal = EcosystemC - EcosCinout
        Nmassbal = EcosystemN - EcosNinout
        ' Every slot above iindmax must be empty. Any live AG or BG carbon or a nonzero location
        ' there counts as error 17, once per offending slot.
        For isp = 1 To 5
            For iind = iindmax(isp) + 1 To maxindivs
                If PIP(isp, iind, 1) > 0 Or PIP(isp, iind, 3) > 0 Or pil(isp, iind, 1) > 0 Or pil(isp, iind, 2) > 0 Then
                    ErrCount = ErrCount + 1
                    ErrLast = 17
                End If
            Next
        Next
        ' Example: NPP 500, CO2 respiration 300 and CH4 respiration 20 give NEP 180. With detrital
        ' export of 30, NEE is 150.
        CNEPYr = CNPPYr - CO2CRespYr - CH4CRespYr
        CNEEYr = CNEPYr - CdetExpYr
    End Sub

    Private Sub AgeIncrement()
        Dim isp As Int16
        Dim iind As Integer
        For isp = 1 To 5
            For iind = 1 To iindmax(isp)
                ' Only individuals with live BG carbon age, so empty or dead slots keep their age.
                If PIP(isp, iind, 3) > 0 Then pgr(isp, iind, 4) = pgr(isp, iind, 4) + 1
            Next
        Next
    End Sub

    ''' <summary>
    ''' Live AG carbon and nitrogen move to the same individual's dead pools 6 and 7, so plant
    ''' totals and the mass balance are unchanged.
    ''' </summary>
    Private Sub AGMortality(ByVal jspp As Int16, ByVal jind As Integer)
        PIP(jspp, jind, 6) += PIP(jspp, jind, 1)
        PIP(jspp, jind, 1) = 0
        PIP(jspp, jind, 7) += PIP(jspp, jind, 2)
        PIP(jspp, jind, 2) = 0
    End Sub

    Private Sub BGMortality(ByVal jspp As Int16, ByVal jind As Integer)
        Dim bgcdead, bgndead As Single
        ' A location of 0 maps to cell 1. This must match the cell indexing used when the plant
        ' was placed.
        Dim ix As Int16 = Int(pil(jspp, jind, 1) / s) + 1
        Dim iy As Int16 = Int(pil(jspp, jind, 2) / s) + 1
        ' Both the live BG pool and pool 5 are taken here, before they are zeroed, and all of it
        ' goes to pools 7 and 8 of the cell under the plant.
        bgcdead = PIP(jspp, jind, 3) + PIP(jspp, jind, 5)
        bgndead = PIP(jspp, jind, 4)
        GCP(ix, iy, 7) = GCP(ix, iy, 7) + bgcdead
        GCP(ix, iy, 8) = GCP(ix, iy, 8) + bgndead
        PIP(jspp, jind, 3) = 0
        PIP(jspp, jind, 4) = 0
        PIP(jspp, jind, 5) = 0
        ' AG tissue must already be dead (moved to pools 6 and 7 by AGMortality) before BG death.
        ' Live AG carbon left at this point is logged as error 14.
        If PIP(jspp, jind, 1) > 0 Then
            ErrCount = ErrCount + 1
            ErrLast = 14
        End If
        If PIP(jspp, jind, 2) > 0 Then
            ' AG nitrogen below 0.000001 is treated as rounding residue and set to zero instead of
            ' being logged as an error.
            If PIP(jspp, jind, 2) < 0.000001 Then
                PIP(jspp, jind, 2) = 0
            Else
                ErrCount = ErrCount + 1
                ErrLast = 14
            End If
        End If
        ' Zeroing the location and all pgr values frees the slot. YearEndCalcs treats a nonzero
        ' location or live carbon above iindmax as error 17.
        pil(jspp, jind, 1) = 0
        pil(jspp, jind, 2) = 0
        Dim k As Int16
        For k = 1 To 10
            pgr(jspp, jind, k) = 0
        Next
        ' GCP holds mass per cell, so the daily litterfall is divided by GridArea to get a
        ' per-square-metre rate. Example: 20 g of dead BG carbon in a 4 m2 cell adds 5 gC/m2 to
        ' the day's total.
        CBGLtrfallDay += bgcdead / GridArea
        NBGLtrfallDay += bgndead / GridArea
    End Sub

    Private Sub SetRunsInit()
        firstErr13 = False
        ' File 11 is always written. Files 15 to 17 are opened only outside a large run set, where
        ' printing is forced off.
        FileOpen(11, outfile11, OpenMode.Output)
        If LargeRunSet Then
            PrintSuppress = True
        Else
            FileOpen(15, outfile15, OpenMode.Output)
            FileOpen(16, outfile16, OpenMode.Output)
            FileOpen(17, outfile17, OpenMode.Output)
        End If
    End Sub

    Private Sub RunInit(ByVal irun As Object, ByVal iinsubset As Object)
        If Not LargeRunSet Then
            myProgress.ProgressBar1.Minimum = 0
            myProgress.ProgressBar1.Maximum = Runyears
            myProgress.Show()
        Else
            ' The large-run bar is set up once, at the first run of the first subset, with one
            ' step per stochastic run. Example: 4 subsets of 10 runs make 40 steps.
            If irun = 1 And iinsubset = 1 Then
                myLRSProgress.ProgressBar1.Minimum = 0
                myLRSProgress.ProgressBar1.Maximum = ninsubset * nStochasticRuns
                myLRSProgress.ProgressBar1.Step = 1
                myLRSProgress.Show()
            End If
            myLRSProgress.ProgressBar1.PerformStep()
            ' The label reports the subset number, not the stochastic run.
            myLRSProgress.lblUpdate2.Text = "Mondrian is currently on run number " & iinsubset & " out of " & ninsubset
            myLRSProgress.Refresh()
        End If
        ' ReDim without Preserve zeroes every per-run array. Each stochastic run therefore starts
        ' with no plants, empty slots, and igenmax back at 0, so genet numbers restart at 1.
        ReDim pil(5, maxindivs, 2)
        ReDim pgr(5, maxindivs, 10)
        ReDim pga(5, maxindivs)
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
        EcosCinout = 0
        EcosNinout = 0
        ErrCount = 0
        ErrLast = 0
        LTfloodtally = 0
        ' Depths are negative downward, so the active zone is clamped to be no deeper than MSOM.
        ' Example: an AZdepth of -0.5 becomes -0.3.
        MSOMdepth = -0.3
        If AZdepth < MSOMdepth Then AZdepth = MSOMdepth
        ' The input value is per unit area. RNP holds the total over the whole grid, and
        ' NutrientInputs adds grid totals to it.
        RNP(1) = ParaValue(431) * GridArea
        RNP(2) = ParaValue(432) * GridArea
        Dim ix, iy As Int16
        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax
                ' GCPinit is per square metre and is scaled by s^2, the area of a square cell of
                ' side s, so GCP holds mass per cell. Example: GCPinit 100 g/m2 with s = 2 m gives
                ' 400 g in each cell.
                GCP(ix, iy, 1) = GCPinit(1) * s ^ 2
                GCP(ix, iy, 2) = GCPinit(2) * s ^ 2
                GCP(ix, iy, 3) = GCPinit(3) * s ^ 2
                GCP(ix, iy, 4) = GCPinit(4) * s ^ 2
                GCP(ix, iy, 5) = GCPinit(5) * s ^ 2
                GCP(ix, iy, 6) = GCPinit(6) * s ^ 2
                GCP(ix, iy, 7) = GCPinit(7) * s ^ 2
                GCP(ix, iy, 8) = GCPinit(8) * s ^ 2
                GCP(ix, iy, 9) = GCPinit(9) * s ^ 2
                GCP(ix, iy, 10) = GCPinit(10) * s ^ 2
            Next
        Next
        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax
                ' Every cell starts with species 1's litter rate constant.
                kL(ix, iy) = kLit(1)
            Next
        Next
    End Sub

End Module

' Reads a model run's inputs from text files into module-wide arrays, then turns them into working
' variables and daily drivers. ReadInputs loads the 600-slot parameter table, five species
' records, a daily water-level and nitrogen scenario for maxyrs years and, for batch runs, a table
' of parameter overrides per subset. ParaRevise copies one subset's overrides into ParaValue, and
' ParaAssign then maps ParaValue slots onto named variables, so ParaRevise must run before
' ParaAssign for overrides to take effect. YearInit and DayInit clear yearly and daily
' accumulators and set each day's temperature, water level and treatment flags, and NutrientInputs
' adds that day's nitrogen inflow to the shared pools. YearInit's grid loops rely on GridixMax,
' which ParaAssign sets, so ParaAssign must run before YearInit.
Partial Module MondrianMod1

    Public Sub ReadInputs()

        'This subroutine reads in the paramater values and environmental input values

        'Local Declarations:
        Dim i As Short
        ' ScenYear and ScenDay serve as loop counters and also receive the year and day columns of
        ' each scenario record.
        Dim k, ParaNum, PlantNum, ScenYear, ScenDay As Short
        Dim ParaStatus(600) As Short, ParaComments(600) As String
        Dim ParaOutFile, BatchOutFile As String : ParaOutFile = "" : BatchOutFile = ""
        Dim EchoFlag As Boolean
        Dim SppInitPresent(5) As Short
        Dim PlantID As Short

        'open parameter file and output source file
        FileOpen(20, parafile, OpenMode.Input)
        ' EchoFlag is set to True here, so every echo branch below runs and the echo file names
        ' are always filled in.
        EchoFlag = True
        If EchoFlag Then ParaOutFile = outputfolder & "\MondrianParaOut.txt"
        ' Channel 21 receives a copy of every parameter record as it is read, written to the
        ' output folder.
        FileOpen(21, ParaOutFile, OpenMode.Output)
        FileOpen(22, seedfile, OpenMode.Input)

        'read dates of ancillary files
        Input(20, OutputComments(6))
        ' The first two lines of the parameter file go into OutputComments slots 6 and 7 and must
        ' come before the 600 records.
        Input(20, OutputComments(7))

        'read main parameter section from the Para In file
        For i = 1 To 600
            ' Each of the 600 records holds a status, a comment and a value, in that order; a
            ' missing field shifts every later read.
            Input(20, ParaStatus(i))
            Input(20, ParaComments(i))
            Input(20, ParaValue(i))
            If EchoFlag = True Then
                PrintLine(21, i, ParaStatus(i), " ", ParaComments(i), " ", ParaValue(i))
            End If
        Next

        'read species ID section from Seedin file
        Input(22, OutputComments(3))
        Input(22, OutputComments(4))
        Input(22, sppcomb)
        For PlantNum = 1 To 5
            ' PlantID is read to keep the record aligned but is not stored; species are placed by
            ' position, 1 to 5.
            Input(22, PlantID)
            Input(22, SppName(PlantNum))
            Input(22, SppInitPresent(PlantNum))
            ' A zero presence flag excludes the species; any other value includes it.
            If SppInitPresent(PlantNum) = 0 Then
                SppInclude(PlantNum) = False
            Else
                SppInclude(PlantNum) = True
            End If
            Input(22, SppInitNum(PlantNum))
            ' An excluded species always starts with zero plants, whatever initial number its
            ' record gives.
            If SppInclude(PlantNum) = False Then SppInitNum(PlantNum) = 0
            Input(22, SppInitYr(PlantNum))
            Input(22, SppInitCohorts(PlantNum))
            Input(22, SppInitInterval(PlantNum))
            Input(22, SppBckgndNum(PlantNum))
        Next

        'read gs and wl input env variables in the Scenarios-in file
        FileOpen(25, scenariofile, OpenMode.Input)
        Input(25, OutputComments(12))
        Input(25, OutputComments(13))
        ' The scenario file must contain maxyrs times 365 records after its two comment lines,
        ' each with year, day, water level, NH4 land input, NO3 land input and flush proportion.
        For ScenYear = 1 To maxyrs
            For ScenDay = 1 To 365
                ' The year and day read here overwrite the loop counters, so the file's year and
                ' day columns steer where each record is stored and how the loops continue.
                Input(25, ScenYear)
                Input(25, ScenDay)
                Input(25, Waterlvl(ScenYear, ScenDay))
                Input(25, NH4NinputLand(ScenYear, ScenDay))
                Input(25, NO3NinputLand(ScenYear, ScenDay))
                Input(25, FlushProp(ScenYear, ScenDay))
            Next
        Next
        FileClose(25)

        'read batch parameter change section from the batch file -- if applicable
        If LargeRunSet = True Then
            FileOpen(23, batchfile, OpenMode.Input)
            Input(23, OutputComments(9))
            Input(23, OutputComments(10))
            If EchoFlag = True Then BatchOutFile = outputfolder & "\MondrianBatchOut.txt"
            FileOpen(24, BatchOutFile, OpenMode.Output)
            ' ninsubset is the number of override rows; each row gives new values for the same
            ' list of up to 15 parameter slots.
            Input(23, ninsubset)
            nLRParaChangVars = 15
            For k = 1 To 15
                Input(23, LRParaChangeIndex(k))
                ' The first zero index ends the list; with no zero among the 15, all are used.
                If LRParaChangeIndex(k) = 0 And nLRParaChangVars = 15 Then nLRParaChangVars = k - 1
            Next
            ' The echo prints the subset count, then all 15 indices, including any past the
            ' terminating zero.
            If EchoFlag = True Then
                Print(24, ninsubset)
                Print(24, " ")
                For k = 1 To 15
                    Print(24, LRParaChangeIndex(k))
                    Print(24, " ")
                Next
                PrintLine(24)
            End If
            ' The header line holds a leading number, read into ParaNum, followed by 15 parameter
            ' names.
            Input(23, ParaNum)
            For k = 1 To 15
                Input(23, LRParaChangeName(k))
            Next
            If EchoFlag = True Then
                Print(24, ParaNum)
                Print(24, " ")
                For k = 1 To 15
                    Print(24, LRParaChangeName(k))
                    Print(24, " ")
                Next
                PrintLine(24)
            End If
            For i = 1 To ninsubset
                ' Each row starts with a label read into ParaNum; the 15 values are stored by row
                ' position i, not by that label.
                Input(23, ParaNum)
                For k = 1 To 15
                    Input(23, LRParaChangeVals(i, k))
                Next
            Next
            If EchoFlag = True Then
                For i = 1 To ninsubset
                    Print(24, i)
                    Print(24, " ")
                    For k = 1 To 15
                        Print(24, LRParaChangeVals(i, k))
                        Print(24, " ")
                    Next
                    PrintLine(24, " ")
                Next
            End If

            FileClose(23)
            FileClose(24)
        Else : ninsubset = 1
        End If

        ' The parameter and seed files stay open until the batch section finishes and are closed
        ' only here.
        FileClose(20)
        FileClose(21)
        FileClose(22)

    End Sub

    ''' <summary>
    ''' For subset iinsubset, copies its override values into ParaValue, looking only at the first
    ''' nLRParaChangVars indices from the batch file.
    ''' </summary>
    Private Sub ParaRevise(ByVal iinsubset As Short)
        'This subroutine is called when parameters have been read from the Para In file, 
        '   and the BatchIn file indicates that parameters are to be changed for this insubset. 
        '   New parameter values are placed in the appropriate parameter locations in the
        '   ParaValue array, over-writing old values for that location that may have been
        '   specified in the input file.

        'Local declarations:
        Dim ParaNum, NewParaNum As Short

        For ParaNum = 1 To 600
            For NewParaNum = 1 To nLRParaChangVars
                ' Example: indices {12, 31, 0, ...} give nLRParaChangVars = 2, so for subset 3
                ' ParaValue(12) becomes LRParaChangeVals(3, 1) and ParaValue(31) becomes
                ' LRParaChangeVals(3, 2). If an index appears twice, the later column wins; an
                ' index outside 1 to 600 never matches.
                If LRParaChangeIndex(NewParaNum) = ParaNum Then
                    ParaValue(ParaNum) = LRParaChangeVals(iinsubset, NewParaNum)
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Maps ParaValue slots onto named model variables. Per-species parameters sit in blocks of ten
    ''' slots, with species 1 to 5 at the first five slots of each block, for example slots 11 to 15
    ''' and 21 to 25.
    ''' </summary>
    Private Sub ParaAssign()

        'This subroutine assigns values to the variables corresponding to parameters 
        '  used in Mondrian.

        ncells = ParaValue(1)
        s = ParaValue(2)
        nStochasticRuns = ParaValue(3)
        maxindivs = ParaValue(4)
        maxgenets = ParaValue(5)
        ' The grid is square, with its side equal to the square root of ncells rounded by CInt.
        ' ncells = 400 gives a 20 by 20 grid; ncells = 12 gives sqrt 3.46, rounded to 3, so only 9
        ' cells are used.
        GridixMax = CInt(Math.Sqrt(ncells))
        GridiyMax = GridixMax
        ' GridArea is the side in cells times the cell size s, squared; a side of 20 with s = 0.5
        ' gives 100.
        GridArea = (GridixMax * s) ^ 2

        PlantLitProp(1) = ParaValue(11)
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

        ' Each angle is multiplied by 3.14 / 180, so a parameter of 90 becomes about 1.57.
        MaxVRangle(1) = 3.14 / 180.0# * ParaValue(161)
        MaxVRangle(2) = 3.14 / 180.0# * ParaValue(162)
        MaxVRangle(3) = 3.14 / 180.0# * ParaValue(163)
        MaxVRangle(4) = 3.14 / 180.0# * ParaValue(164)
        MaxVRangle(5) = 3.14 / 180.0# * ParaValue(165)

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

        CIDistCostParm = ParaValue(401)
        BGpersist = ParaValue(402)
        LTflooddepth = ParaValue(405)

        GCPinit(1) = ParaValue(421)
        GCPinit(2) = ParaValue(422)
        GCPinit(3) = ParaValue(423)
        GCPinit(4) = ParaValue(424)
        GCPinit(5) = ParaValue(425)
        GCPinit(6) = ParaValue(426)
        GCPinit(7) = ParaValue(427)
        GCPinit(8) = ParaValue(428)
        GCPinit(9) = ParaValue(429)
        GCPinit(10) = ParaValue(430)

        FlushPropMult = ParaValue(451)
        DetExpProp = ParaValue(452)
        kMSOM = ParaValue(453)
        GCPhumProp = ParaValue(454)
        LitCritCNRat = ParaValue(455)
        HumifCNrat = ParaValue(456)
        TeffLitOMparm = ParaValue(458)
        kMUCK = ParaValue(459)
        kBioturb = ParaValue(460)
        bdAGL = ParaValue(461)
        bdBGL = ParaValue(462)
        bdMUCK = ParaValue(463)
        bdMSOM = ParaValue(464)
        cconcMUCK = ParaValue(465)
        cconcMSOM = ParaValue(466)
        cconcTissue = ParaValue(467)
        BGLspread = ParaValue(468)
        LitAnmod = ParaValue(469)
        MuckAnmod = ParaValue(470)
        MSOMAnmod = ParaValue(471)

        NitrifParm = ParaValue(472)
        ' NitrifParm, DntrParm, the CH4 and the N2O probabilities are each clamped into the range
        ' 0 to 1, so a value of 1.3 becomes 1 and -0.2 becomes 0.
        If NitrifParm < 0 Then NitrifParm = 0.0#
        If NitrifParm > 1 Then NitrifParm = 1.0#
        AZdepth = ParaValue(473)
        DntrParm = ParaValue(474)
        If DntrParm < 0 Then DntrParm = 0.0#
        If DntrParm > 1 Then DntrParm = 1.0#
        HetRespBench = ParaValue(475)

        CH4P0 = ParaValue(477)
        If CH4P0 < 0 Then CH4P0 = 0.0#
        If CH4P0 > 1 Then CH4P0 = 1.0#
        CH4oxIn = ParaValue(478)
        If CH4oxIn < 0 Then CH4oxIn = 0.0#
        If CH4oxIn > 1 Then CH4oxIn = 1.0#
        CH4oxAer = ParaValue(479)
        If CH4oxAer < 0 Then CH4oxAer = 0.0#
        If CH4oxAer > 1 Then CH4oxAer = 1.0#
        N2Op1d = ParaValue(480)
        If N2Op1d < 0 Then N2Op1d = 0.0#
        If N2Op1d > 1 Then N2Op1d = 1.0#
        N2Op4d = ParaValue(481)
        If N2Op4d < 0 Then N2Op4d = 0.0#
        If N2Op4d > 1 Then N2Op4d = 1.0#
        N2Oplt = ParaValue(482)
        If N2Oplt < 0 Then N2Oplt = 0.0#
        If N2Oplt > 1 Then N2Oplt = 1.0#
        N2Opdepth = ParaValue(483)
        ' N2Opdepth is never less than AZdepth; with AZdepth 5 and a parameter of 3, N2Opdepth
        ' becomes 5.
        If N2Opdepth < AZdepth Then N2Opdepth = AZdepth

        Baseyear = ParaValue(506)
        Runyears = ParaValue(507)
        TambAnnAvgStart = ParaValue(508)
        TambAnnAvgEnd = ParaValue(509)
        TambMaxDev = ParaValue(510)

        NH4NinputPpt = ParaValue(512)
        NO3NinputPpt = ParaValue(513)
        GSstart = ParaValue(514)
        GSend = ParaValue(515)
        NH4NinflowMult = ParaValue(516)
        NO3NinflowMult = ParaValue(517)

        BioCutStartYr = ParaValue(526)
        BioCutEndYr = ParaValue(527)
        BioCutDay(1) = ParaValue(528)
        BioCutDay(2) = ParaValue(529)
        BioCutDay(3) = ParaValue(530)
        BioCutDay(4) = ParaValue(531)
        BioCutDay(5) = ParaValue(532)
        BioCutHeight = ParaValue(533)
        BioCutRemoval = ParaValue(534)

        HbcideStartYr = ParaValue(536)
        HbcideEndYr = ParaValue(537)
        HbcideDay(1) = ParaValue(538)
        HbcideDay(2) = ParaValue(539)
        HbcideDay(3) = ParaValue(540)
        HbcideDay(4) = ParaValue(541)
        HbcideDay(5) = ParaValue(542)
        HbcidePen = ParaValue(543)

        BurnTrStartYr = ParaValue(546)
        BurnTrEndYr = ParaValue(547)
        BurnTrDay(1) = ParaValue(548)
        BurnTrDay(2) = ParaValue(549)
        BurnTrDay(3) = ParaValue(550)
        BurnTrDay(4) = ParaValue(551)
        BurnTrDay(5) = ParaValue(552)
        BurnTrLitSev = ParaValue(553)
        ' Litter burn severity is capped at 0.99, so an input of 1 still leaves a share of the
        ' litter.
        If BurnTrLitSev > 0.99 Then BurnTrLitSev = 0.99
        BurnTrNVol = ParaValue(554)
        BurnTrLiveEff = ParaValue(555)

        LitSuppressVR = False
        ' CShort rounds to the nearest whole number, so values from 0.5 up to 1.5 give 1 and turn
        ' the flag on; 0.5 and 1.5 go to the even neighbour, 0 and 2, and leave it off. The same
        ' rule holds for the flags below.
        If CShort(ParaValue(576)) = 1 Then LitSuppressVR = True
        LitSpatDistr = ParaValue(577)

        TeffOM = False
        If CShort(ParaValue(579)) = 1 Then TeffOM = True
        TeffLitOM = False
        If CShort(ParaValue(580)) = 1 Then TeffLitOM = True
        LgtComp = False
        If CShort(ParaValue(583)) = 1 Then LgtComp = True
        FloodMortality = False
        If CShort(ParaValue(584)) = 1 Then FloodMortality = True
        ClonalBranching = False
        If CShort(ParaValue(585)) = 1 Then ClonalBranching = True
        PTNSN = False
        If CShort(ParaValue(586)) = 1 Then PTNSN = True
        BrVisFreq = ParaValue(587)
        MGSPrintDay = ParaValue(588)

    End Sub

    ''' <summary>
    ''' Runs at the start of each model year. It updates the progress display, zeroes the yearly
    ''' totals, the life-stage table and the running-average sums, and resets per-cell and per-ramet
    ''' counters.
    ''' </summary>
    Private Sub YearInit(ByVal iyr As Short)

        Dim ix, iy, iSpp As Short
        Dim inum As Integer

        'This subroutine initializes variables at the beginning of a 1-year Mondrian run

        'Screen output of calendar-year being modeled
        If LargeRunSet = True Then
            myLRSProgress.Refresh()
        Else
            myProgress.ProgressBar1.Value = iyr
            myProgress.lblYear.Text = "Year = " & iyr
            myProgress.Refresh()
        End If

        'Re-initialize year-averaged aboveground and belowground variables
        NtransYr = 0.0#
        NH4NhydexpYr = 0.0#
        NO3NhydexpYr = 0.0#
        NH4NUptakeYr = 0.0#
        NO3NUptakeYr = 0.0#
        NH4NinfluxYr = 0.0#
        NO3NinfluxYr = 0.0#
        NinfluxLandYr = 0.0#
        NdetexpYr = 0.0#
        NAGltrfallYr = 0.0#
        NBGltrfallYr = 0.0#
        LitNminYr = 0.0#
        MSOMNminYr = 0.0#
        MUCKNminYr = 0.0#
        NitrifYr = 0.0#
        N2DntrYr = 0.0#
        N2ODntrYr = 0.0#

        CdetExpYr = 0.0#
        CNPPYr = 0.0#
        CNEPYr = 0.0#
        CNEEYr = 0.0#
        CO2CRespYr = 0.0#
        CH4CRespYr = 0.0#
        CAGgrowthYr = 0.0#
        CBGallocYr = 0.0#
        CAGltrfallYr = 0.0#
        CBGltrfallYr = 0.0#
        CtoMSOMYr = 0.0#
        CtoMUCKYr = 0.0#
        For iSpp = 1 To 5
            CNPPYrSpp(iSpp) = 0.0#
            CANPPYrSpp(iSpp) = 0.0#
        Next

        'Re-initialize Leslie Field Array for all life stages and years
        For iSpp = 1 To 5
            ' LFASpp holds 25 entries per species, and all of them are cleared each year.
            For iy = 1 To 25
                LFASpp(iSpp, iy) = 0
            Next
        Next

        'Re-initialize mass error variables
        ErrCount = 0
        ErrLast = 0

        'Initialize variables used in calcultion of annual-running averages of BGCN ratios
        For iSpp = 1 To 5
            PropBGCNneedAnnTot(iSpp) = 0.0#
            PropBGCNneedAnnNum(iSpp) = 0
            RGRLgtModSum(iSpp) = 0.0#
            RGRLgtModNum(iSpp) = 0
        Next

        'Initialize growing season calculations on each grid-cell
        For ix = 1 To GridixMax
            For iy = 1 To GridiyMax
                gckcalcs(ix, iy, 1) = 0.0#
                gckcalcs(ix, iy, 2) = 0.0#
            Next
        Next

        'Reset submergence counter on ramets
        For iSpp = 1 To 5
            ' Only ramets up to each species' current iindmax are reset; entries above it keep
            ' their old values.
            For inum = 1 To iindmax(iSpp)
                Pdsubmerged(iSpp, inum) = 0
            Next
        Next

    End Sub

    ''' <summary>
    ''' Runs at the start of each day. It zeroes the daily totals, then sets the air and water
    ''' temperature, water level, growing-season flag and the three treatment flags for iyr and
    ''' iday.
    ''' </summary>
    Private Sub DayInit(ByVal iyr As Short, ByVal iday As Short)

        'This subroutine initializes variables at the beginning of a 1-day Mondrian run

        Dim Tdaymean As Single
        Dim iSpp As Short
        Dim j As Integer

        'Re-initialize daily ramet-averaged belowground variables
        For iSpp = 1 To 5
            CNPPDaySpp(iSpp) = 0.0#
        Next
        CAGltrfallDay = 0.0#
        CBGLtrfallDay = 0.0#
        NAGltrfallDay = 0.0#
        NBGLtrfallDay = 0.0#
        MSOMNminGCPDay = 0.0#
        MUCKNminGCPDay = 0.0#
        LitNminGCPDay = 0.0#
        CtoMSOMDay = 0.0#
        CtoMUCKDay = 0.0#
        CO2CRespDay = 0.0#
        CH4CRespDay = 0.0#
        NitrifDay = 0.0#
        N2DntrDay = 0.0#
        N2ODntrDay = 0.0#

        'Temperature
        Tdaymean = TambAnnAvgStart + (TambAnnAvgEnd - TambAnnAvgStart) * iyr / Runyears
        ' The cosine term is 1 when iday is 202, so air temperature reaches its highest value,
        ' Tdaymean plus TambMaxDev, on that day.
        TdayAir = Tdaymean + TambMaxDev * Math.Cos((iday - 202) * 0.01721)
        ' With air at 20 degrees, water is 3.4 + 15.7 = 19.1; at 0 or below, water stays at 3.4.
        If TdayAir > 0 Then TdayWater = 3.4 + 0.785 * TdayAir Else TdayWater = 3.4

        'Waterlevel 
        WaterlvlDay = Waterlvl(iyr, iday)
        ' WaterLvlCalc is called only after WaterlvlDay has been set from the scenario table for
        ' this day.
        WaterLvlCalc(iyr, iday)

        'Growing Seasons
        If iday >= GSstart And iday <= GSend Then GSeas = True Else GSeas = False

        'Biomass Cuttings
        BioCut = False
        If iyr >= BioCutStartYr And iyr <= BioCutEndYr Then
            For j = 1 To 5
                ' A cut happens if any of the five cut days equals today and the year lies in the
                ' cut range.
                If BioCutDay(j) = iday Then BioCut = True
            Next j
        End If
        ' A start year of 0 turns cutting off whatever the day list holds; herbicide and burning
        ' below follow the same pattern.
        If BioCutStartYr = 0 Then BioCut = False

        'Herbicide applications
        Hbcide = False
        If iyr >= HbcideStartYr And iyr <= HbcideEndYr Then
            For j = 1 To 5
                If HbcideDay(j) = iday Then Hbcide = True
            Next j
        End If
        If HbcideStartYr = 0 Then Hbcide = False

        'Burn treatments
        BurnTr = False
        If iyr >= BurnTrStartYr And iyr <= BurnTrEndYr Then
            For j = 1 To 5
                If BurnTrDay(j) = iday Then BurnTr = True
            Next j
        End If
        If BurnTrStartYr = 0 Then BurnTr = False

    End Sub

    ''' <summary>
    ''' Adds one day of ammonium and nitrate inflow, from land runoff and from precipitation, to the
    ''' shared pools and to the yearly and ecosystem totals.
    ''' </summary>
    Private Sub NutrientInputs(ByVal iyr As Short, ByVal iday As Short)

        Dim NH4NinflowTot, NO3NinflowTot As Single
        Dim NH4influxland, NO3influxland, NH4influxppt, NO3influxppt As Single

        'Account for N-inputs from runoff and overland flow

        NH4influxland = NH4NinputLand(iyr, iday) * NH4NinflowMult * GridArea
        NO3influxland = NO3NinputLand(iyr, iday) * NO3NinflowMult * GridArea
        ' The precipitation input is an annual per-area amount spread evenly over 365 days; 0.365
        ' with GridArea 100 gives 0.1 per day.
        NH4influxppt = NH4NinputPpt * GridArea / 365.0!
        NO3influxppt = NO3NinputPpt * GridArea / 365.0!
        ' RNP slot 1 receives the ammonium and slot 2 the nitrate.
        RNP(1) = RNP(1) + NH4influxland + NH4influxppt
        RNP(2) = RNP(2) + NO3influxland + NO3influxppt

        NH4NinflowTot = NH4influxland + NH4influxppt
        NO3NinflowTot = NO3influxland + NO3influxppt

        ' The yearly sums divide by GridArea again, so they stay per unit area while the pool
        ' additions are grid totals.
        NH4NinfluxYr = NH4NinfluxYr + NH4NinflowTot / GridArea
        NO3NinfluxYr = NO3NinfluxYr + NO3NinflowTot / GridArea
        NinfluxLandYr = NinfluxLandYr + (NH4influxland + NO3influxland) / GridArea

        ' EcosNinout gains the day's whole grid-scale inflow of both forms.
        EcosNinout = EcosNinout + NH4NinflowTot + NO3NinflowTot

    End Sub


End Module

''' <summary>
''' The rules the runs rest on: plant growth against its N and light, litter and decay, rhizome
''' die-off, genet placement, and what each run starts from. Shared rules are one test over the
''' programs that hold them.
''' </summary>
Public Class RuleTests

    ''' <summary>Places a live stem of species 1 at (x, y) with the given AG C and BG C, and BG N above what its BG C holds.</summary>
    Private Shared Sub Plant(ByVal app As MondrianApp, ByVal iind As Integer, ByVal xy As Double, ByVal agc As Double, ByVal bgc As Double, ByVal bgnSurplus As Double)
        ' iindmax for species 1 is only ever raised here, so the placed stem lies within the range
        ' the model visits. Planting stem 2 when iindmax is 1 sets it to 2.
        app.SetAt("iindmax", Math.Max(iind, app.At("iindmax", 1)), 1)
        ' Both coordinates get xy, so stems placed at 0.1 and 0.2 lie on the diagonal, in what the
        ' shading test treats as one cell.
        app.SetAt("pil", xy, 1, iind, 1)
        app.SetAt("pil", xy, 1, iind, 2)
        app.SetAt("PIP", agc, 1, iind, 1)
        ' N pools follow the initial C:N ratios. With BG C 10, a ratio of 50 and a surplus of
        ' 0.05, BG N becomes 0.25.
        app.SetAt("PIP", agc / app.At("initAGCNrat", 1), 1, iind, 2)
        app.SetAt("PIP", bgc, 1, iind, 3)
        app.SetAt("PIP", bgc / app.At("initBGCNrat", 1) + bgnSurplus, 1, iind, 4)
    End Sub

    <Theory, InlineData("Mondrian40"), InlineData("Mondrian42"), InlineData("Mondrian43")>
    Public Sub GrowthTakesItsNFromTheRhizomeAndStopsWhenItRunsShort(ByVal program As String)
        Dim app As New MondrianApp(program)
        ' StartRun runs Begin, Finalize, ParaAssign, RunInit(1, 1) and YearInit(1), so the model
        ' stands at the start of year 1.
        app.StartRun()
        ' Light competition is switched off so that only N decides growth.
        app.SetValue("LgtComp", False)
        Dim agc As Double = 0.2 * app.At("maxPlantAGC", 1)
        Dim bgc As Double = 0.5 * app.At("maxPlantBGC", 1)
        ' With no surplus, BG N is exactly what BG C holds, so growth on day 150 is expected to
        ' leave AG C unchanged and move no C through EcosCinout.
        Plant(app, 1, 0.1, agc, bgc, 0)
        app.CallSub("AGPlantGrowth", CShort(150))
        Assert.Equal(agc, app.At("PIP", 1, 1, 1), 6)
        Assert.Equal(1, app.At("LFASpp", 1, 5))
        Assert.Equal(0, Convert.ToDouble(app.Value("EcosCinout")))

        ' Replanting resets the stem with 0.05 N to spare. The AG N gained must equal the BG N
        ' lost, each being dAG over the AG ratio, and total C growth must show in EcosCinout and,
        ' per grid area, in CAGgrowthYr.
        Plant(app, 1, 0.1, agc, bgc, 0.05)
        Dim bgn As Double = app.At("PIP", 1, 1, 4)
        app.CallSub("AGPlantGrowth", CShort(150))
        Dim dAG As Double = app.At("PIP", 1, 1, 1) - agc
        Dim dBG As Double = app.At("PIP", 1, 1, 3) - bgc
        Assert.True(dAG > 0 And dBG > 0)
        Assert.Equal(bgn - app.At("PIP", 1, 1, 4), dAG / app.At("initAGCNrat", 1), 6)
        Assert.Equal(agc / app.At("initAGCNrat", 1) + dAG / app.At("initAGCNrat", 1), app.At("PIP", 1, 1, 2), 6)
        Assert.Equal(dAG + dBG, Convert.ToDouble(app.Value("EcosCinout")), 5)
        Assert.Equal(dAG / Convert.ToDouble(app.Value("GridArea")), Convert.ToDouble(app.Value("CAGgrowthYr")), 5)
        Assert.Equal(1, app.At("LFASpp", 1, 5))
    End Sub

    <Theory, InlineData("Mondrian40"), InlineData("Mondrian42"), InlineData("Mondrian43")>
    Public Sub TallerStemsShadeShorterOnesInTheirCellUntilTheYearResets(ByVal program As String)
        Dim app As New MondrianApp(program)
        app.StartRun()
        Dim maxAG As Double = app.At("maxPlantAGC", 1)
        Dim bgc As Double = 0.5 * app.At("maxPlantBGC", 1)
        ' Both stems get a surplus of 1 so N does not limit them. They differ only in size, 0.1
        ' against 0.6 of the maximum AG C.
        Plant(app, 1, 0.1, 0.1 * maxAG, bgc, 1)
        Plant(app, 2, 0.2, 0.6 * maxAG, bgc, 1)
        app.CallSub("AGPlantGrowth", CShort(150))
        Dim shortGrowth As Double = app.At("PIP", 1, 1, 1) / (0.1 * maxAG)
        Dim tallGrowth As Double = app.At("PIP", 1, 2, 1) / (0.6 * maxAG)
        Assert.True(shortGrowth > 1 And shortGrowth < tallGrowth, shortGrowth & " " & tallGrowth)
        ' Two stems are counted; a modifier sum between 1 and 2 means at least one stem was slowed
        ' by light.
        Assert.Equal(2, app.At("RGRLgtModNum", 1))
        Assert.True(app.At("RGRLgtModSum", 1) > 1 And app.At("RGRLgtModSum", 1) < 2)

        ' YearInit for year 2 must clear both light-modifier tallies.
        app.CallSub("YearInit", CShort(2))
        Assert.Equal(0, app.At("RGRLgtModNum", 1))
        Assert.Equal(0, app.At("RGRLgtModSum", 1))
    End Sub

    <Theory, InlineData("Mondrian40"), InlineData("Mondrian42"), InlineData("Mondrian43")>
    Public Sub EachStochasticRunStartsFromTheInitialMineralN(ByVal program As String)
        Dim app As New MondrianApp(program)
        app.StartRun()
        Dim start As Double = app.At("RNP", 1)
        Assert.True(start > 0)
        ' The mineral N pool is spoiled before the second run starts, so the restored value can
        ' only come from RunInit.
        app.SetAt("RNP", 999, 1)
        app.CallSub("RunInit", 2, 1)
        Assert.Equal(start, app.At("RNP", 1))
    End Sub

    <Theory, InlineData("Mondrian42"), InlineData("Mondrian43")>
    Public Sub InputsCanBeReadAgainInOneProcess(ByVal program As String)
        Dim app As New MondrianApp(program)
        app.Begin(batch:=False)
        app.CallSub("ReadInputs")
        ' Reading the inputs twice must leave one subset, not one per read.
        app.CallSub("ReadInputs")
        Assert.Equal(1, app.Value("ninsubset"))
    End Sub

    <Theory, InlineData("Mondrian40"), InlineData("Mondrian42"), InlineData("Mondrian43")>
    Public Sub PoolsWithoutNOrCPassOnNoN(ByVal program As String)
        Dim app As New MondrianApp(program)
        app.StartRun()
        'Standing dead with C but no N falls in late winter without N.
        Plant(app, 1, 0.1, 0, 0.5 * app.At("maxPlantBGC", 1), 0)
        ' Pool 6 holds C and pool 7 holds no N.
        app.SetAt("PIP", 5, 1, 1, 6)
        app.SetAt("PIP", 0, 1, 1, 7)
        ' On day 70, C is expected to fall while N stays exactly 0.
        app.CallSub("Litterfall", CShort(1), CShort(70))
        Assert.True(app.At("PIP", 1, 1, 6) < 5)
        Assert.Equal(0, app.At("PIP", 1, 1, 7))
        'An empty MUCK pool mineralises nothing.
        app.SetAt("GCP", 0, 1, 1, 9)
        ' Both pools given as the MUCK pool are emptied. After day 150 all ten pools of the cell
        ' must stay finite and the mineral N must stay a number, so no rate may divide zero by
        ' zero.
        app.SetAt("GCP", 0, 1, 1, 10)
        app.CallSub("DetritalDyn", CShort(1), CShort(150))
        Assert.All(Enumerable.Range(1, 10), Sub(k) Assert.False(Double.IsNaN(app.At("GCP", 1, 1, k)) Or Double.IsInfinity(app.At("GCP", 1, 1, k)), "pool " & k))
        Assert.False(Double.IsNaN(app.At("RNP", 1)))
    End Sub

    <Theory, InlineData("Mondrian40"), InlineData("Mondrian42"), InlineData("Mondrian43")>
    Public Sub RhizomesWithoutStemsCountAYearWhateverDayTheSeasonEnds(ByVal program As String)
        Dim app As New MondrianApp(program)
        app.StartRun()
        ' GSend is converted to its field's own type because reflection will not convert it. Day
        ' 275 then falls two days before the season's end.
        app.SetValue("GSend", Convert.ChangeType(277, app.Value("GSend").GetType()))
        ' A stem with no AG C and 1e-6 BG C is expected to get no stem on day 275 and a count of 1
        ' in pgr column 5.
        Plant(app, 1, 0.1, 0, 0.000001, 0)
        app.CallSub("AGStemEstablish", CShort(275))
        Assert.Equal(0, app.At("PIP", 1, 1, 1))
        Assert.Equal(1, app.At("pgr", 1, 1, 5))
    End Sub

    <Theory, InlineData("Mondrian40"), InlineData("Mondrian42"), InlineData("Mondrian43")>
    Public Sub GenetsOfOneBatchAreScatteredIndependently(ByVal program As String)
        Dim app As New MondrianApp(program)
        app.StartRun()
        ' The genet batch is placed after the existing genets. At least 50 stems must result, with
        ' no two sharing an x coordinate.
        app.CallSub("DistrRandom", CShort(1), CShort(50), CShort(app.At("igenmax", 1) + 1))
        Dim n As Integer = CInt(app.At("iindmax", 1))
        Dim xs = Enumerable.Range(1, n).Select(Function(i) app.At("pil", 1, i, 1)).ToList()
        Assert.True(n >= 50)
        Assert.Equal(n, xs.Distinct().Count())
    End Sub

    <Fact>
    Public Sub Mondrian40NeighbourhoodLitterWeighsTheDecayRateOfEachCellItFallsIn()
        Dim app As New MondrianApp("Mondrian40")
        app.StartRun()
        ' With LitSpatDistr 2 and the stem at (0.1, 0.1), 16 units of litter should add 8 to the
        ' stem's own cell and 1 to the diagonal neighbour (2, 2).
        app.SetValue("LitSpatDistr", 2S)
        app.SetAt("pil", 0.1, 1, 1, 1)
        app.SetAt("pil", 0.1, 1, 1, 2)
        Dim own As Double = app.At("gckcalcs", 1, 1, 1)
        Dim neighbour As Double = app.At("gckcalcs", 2, 2, 1)
        app.CallSub("LitterfallSpat", 16.0F, 1.0F, 1, 1)
        Assert.Equal(8, app.At("gckcalcs", 1, 1, 1) - own, 4)
        Assert.Equal(1, app.At("gckcalcs", 2, 2, 1) - neighbour, 4)
    End Sub

    <Fact>
    Public Sub Mondrian40LitterCoolsOrganicMatterDecompositionWithTeffLitOM()
        Dim app As New MondrianApp("Mondrian40")
        app.StartRun()
        app.SetValue("TeffLitOMparm", 0.05F)
        app.SetValue("TeffOM", True)
        Dim msomC As New List(Of Double)
        For Each litterEffect In {False, True}
            ' RunInit resets the pools on each pass, so the two DetritalDynCell calls start alike.
            ' They differ only in TeffLitOM, and pool 5 must end higher when litter is counted.
            app.CallSub("RunInit", 1, 1)
            app.SetValue("TeffLitOM", litterEffect)
            app.CallSub("DetritalDynCell", CShort(1), CShort(1), CShort(150), 1.0F, 20.0F)
            msomC.Add(app.At("GCP", 1, 1, 5))
        Next
        Assert.True(msomC(1) > msomC(0), String.Join(" ", msomC))
    End Sub

    <Fact>
    Public Sub Mondrian40HandPlacedPlantsStartEveryRun()
        Dim app As New MondrianApp("Mondrian40")
        ' ParaWith sets the last comma field of parameter row 457 to 1 in a copy of the shipped
        ' file.
        app.RunAll(batch:=False, details:=False, parafile:=app.ParaWith(New Dictionary(Of Integer, String) From {{457, "1"}}))
        ' Column 1 is read as the year. The two year-1 rows are one per stochastic run.
        Dim firstYears = app.BGCRows().Where(Function(r) r(1) = "1").ToList()
        Assert.Equal(2, firstYears.Count)
        'Species 3 is off in the seed file: only DistrDesign1 places it.
        Assert.All(firstYears, Sub(r) Assert.True(CDbl(r(4)) > 0))
    End Sub

    <Fact>
    Public Sub Mondrian43BranchingFileListsLivingRhizomesEveryBrVisFreqYears()
        Dim app As New MondrianApp("Mondrian43")
        ' Parameter row 587 is set to 2 in a 3-year run. Every BrVis row after the "irun," header
        ' must then be for year 2, and rows from both runs must appear.
        app.RunAll(batch:=False, details:=True, parafile:=app.ParaWith(New Dictionary(Of Integer, String) From {{587, "2"}}))
        Dim rows = app.Result("ResultsBrVis").SkipWhile(Function(l) Not l.StartsWith("irun,")).Skip(1) _
            .Select(Function(l) l.Split(","c).Select(Function(c) CDbl(c)).ToArray()).ToList()
        Assert.Equal({2.0}, rows.Select(Function(r) r(1)).Distinct())
        Assert.Equal({1.0, 2.0}, rows.Select(Function(r) r(0)).Distinct())
        Assert.Contains(rows, Function(r) r(9) > 0 And r(10) > 0)   'a daughter rhizome beside its living parent
        ' Columns 3 and 4 must both stay between 0 and 4.
        Assert.All(rows, Sub(r) Assert.True(r(3) >= 0 And r(3) <= 4 And r(4) >= 0 And r(4) <= 4))
    End Sub

End Class

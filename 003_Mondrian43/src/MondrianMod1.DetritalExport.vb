' Each step removes a fixed fraction of carbon and nitrogen from every cell's GCP pools, then adds
' the summed loss to yearly per-area export tallies and takes it out of the ecosystem balances.
Option Strict Off
Option Explicit On
Partial Module MondrianMod1
	
	Private Sub DetritalExport() 'this pertains to VB model
		'detritus production and respiration
		Dim x, y As Short
		Dim LocalExpC, LocalExpN, TotalCExp, TotalNExp As Single
        For x = 1 To GridixMax
            For y = 1 To GridiyMax
                ' With DetExpProp 0.365, each cell loses 0.001 of its pool.
                LocalExpC = GCP(x, y, 1) * DetExpProp / 365.0F
                LocalExpN = GCP(x, y, 2) * DetExpProp / 365.0F
                GCP(x, y, 1) = GCP(x, y, 1) - LocalExpC
                GCP(x, y, 2) = GCP(x, y, 2) - LocalExpN
                TotalCExp = TotalCExp + LocalExpC
                TotalNExp = TotalNExp + LocalExpN
            Next y
        Next
		' The sum is divided by GridArea so the yearly tally is per unit area.
		CdetExpYr = CdetExpYr + (TotalCExp) / GridArea
		NdetexpYr = NdetexpYr + (TotalNExp) / GridArea
		EcosCinout = EcosCinout - TotalCExp
		EcosNinout = EcosNinout - TotalNExp
	End Sub
End Module

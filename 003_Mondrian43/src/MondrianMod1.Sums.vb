' Recomputes module-level totals from the shared PIP and GCP arrays on each call: per-species
' counts and sums over five species, their grand totals, a separate breakdown for species 1, and
' grid-wide sums. Every total is zeroed before it is accumulated, so each call starts from fresh
' values.
Option Strict Off
Option Explicit On

Partial Module MondrianMod1
	''=============================================================================
	Private Sub Sums(ByVal iday As Short)
		
		Dim iind As Integer
		Dim ispp As Short
		Dim j As Short
		Dim i As Short
		
		PIPCsum = 0
		PIPNsum = 0
         
        For ispp = 1 To 5
			SppRhiz(ispp) = 0
			SppCsum(ispp) = 0
			SppNsum(ispp) = 0
			' SppAGCsum and SppStems are reset and rebuilt only when iday equals MGSPrintDay, so
			' on other days they keep their last values.
			If iday = MGSPrintDay Then
				SppAGCsum(ispp) = 0
				SppStems(ispp) = 0
			End If
			For iind = 1 To iindmax(ispp)
				' Only entries with a positive slot 3 count. For example, an entry with slot 1 = 2
				' and slot 3 = 0 adds nothing to these three sums.
				If PIP(ispp, iind, 3) > 0 Then
					SppRhiz(ispp) = SppRhiz(ispp) + 1
					SppCsum(ispp) = SppCsum(ispp) + PIP(ispp, iind, 1) + PIP(ispp, iind, 3) + PIP(ispp, iind, 5)
					SppNsum(ispp) = SppNsum(ispp) + PIP(ispp, iind, 2) + PIP(ispp, iind, 4)
				End If
				If iday = MGSPrintDay Then
					If PIP(ispp, iind, 1) > 0 Then
						SppStems(ispp) = SppStems(ispp) + 1
						SppAGCsum(ispp) = SppAGCsum(ispp) + PIP(ispp, iind, 1)
					End If
				End If
			Next iind
			PIPCsum = PIPCsum + SppCsum(ispp)
			PIPNsum = PIPNsum + SppNsum(ispp)
		Next ispp
		
		ispp = 1
		
		Sp1AGCsum = 0
		Sp1AGNsum = 0
		Sp1BGCsum = 0
		Sp1BGNsum = 0
		Sp1AGnumber = 0
		Sp1BGnumber = 0
        ' Unlike the loop above, this loop adds every entry of species 1, whatever its slot 3
        ' holds. Each count only rises when its slot is positive.
        For iind = 1 To iindmax(ispp)
			Sp1AGCsum = Sp1AGCsum + PIP(ispp, iind, 1)
			If PIP(ispp, iind, 1) > 0 Then
				Sp1AGnumber = Sp1AGnumber + 1
			End If
			Sp1AGNsum = Sp1AGNsum + PIP(ispp, iind, 2)
			Sp1BGCsum = Sp1BGCsum + PIP(ispp, iind, 3) + PIP(ispp, iind, 5)
			If PIP(ispp, iind, 3) > 0 Then
				Sp1BGnumber = Sp1BGnumber + 1
			End If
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
        For i = 1 To GridixMax
			For j = 1 To GridiyMax
				GCPAGlitCsum = GCPAGlitCsum + GCP(i, j, 1)
				GCPAGlitNsum = GCPAGlitNsum + GCP(i, j, 2)
				GCPBGlitCsum = GCPBGlitCsum + GCP(i, j, 7)
				GCPBGlitNsum = GCPBGlitNsum + GCP(i, j, 8)
				' Slots 3 and 4 of each cell are added into one combined total.
				GCPINsum = GCPINsum + GCP(i, j, 3) + GCP(i, j, 4)
				GCPMUCKCsum = GCPMUCKCsum + GCP(i, j, 9)
				GCPMUCKNsum = GCPMUCKNsum + GCP(i, j, 10)
				GCPMSOMCsum = GCPMSOMCsum + GCP(i, j, 5)
				GCPMSOMNsum = GCPMSOMNsum + GCP(i, j, 6)
				
			Next j
		Next i
		
	End Sub
End Module

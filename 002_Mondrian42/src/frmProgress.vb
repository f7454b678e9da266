Imports System.Drawing.Drawing2D

Public Class frmProgress

    ''' <summary>
    ''' Redraws the whole map from the current model arrays on every Paint event, so the picture
    ''' only changes when the form is invalidated or repainted.
    ''' </summary>
    Private Sub frmProgress_Paint(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.PaintEventArgs) _
    Handles MyBase.Paint
        '----------------------------------------------------------------------------------
        ' Purpose: Draw rectangles and dots representing grid cells / patches for screen feedback during MONDRIAN runs for Individual Based Models (IBM)
        '            
        ' Inputs:         Grid Specifications, Species and colours                              
        ' Outputs:        Graphic output: Rectangles and dots on this form                        
        ' Calls:          -                                                     
        ' Date:           Jul 2015

        'Graphics Dimensiond and position 
        Dim g As Graphics = e.Graphics

        'Rectangle
        Dim rpi As Rectangle 'Individual rectangles for patches, species 1:5
        Dim r As Rectangle  'Temporary helper square for legend
        Dim rp As Rectangle 'Rectangle for GCP grid cells

        ' Legend Pens and brushes:
        Dim penGrid As New Pen(Color.Gray) 'Legend: Grid

        'Colours for different species/patch types:
        'Species 1:
        Dim brushs1 As New SolidBrush(System.Drawing.Color.LimeGreen)
        'Species 2:
        Dim brushs2 As New SolidBrush(System.Drawing.Color.Green)
        'Species 3:
        Dim brushs3 As New SolidBrush(System.Drawing.Color.DarkGreen)
        'Species 4:
        Dim brushs4 As New SolidBrush(System.Drawing.Color.LawnGreen)
        'Species 5:
        Dim brushs5 As New SolidBrush(System.Drawing.Color.LightGreen)

        'GCP rectangles for successive 50 {g C} / m2 intervals:
        Dim GCP_color0 As Color = Color.FromArgb(51, 3, 10) 'red 0-100 {g C} / m2 (100%)
        Dim GCP_color1 As Color = Color.FromArgb(66, 4, 13) 'red 100 - 150 {g C} / m2 (75 %)
        Dim GCP_color2 As Color = Color.FromArgb(91, 5, 17) 'red 150 - 200 {g C} / m2 (50%)
        Dim GCP_color3 As Color = Color.FromArgb(110, 6, 21) ' red 200 - 250 {g C} / m2 (25%)
        Dim GCP_color4 As Color = Color.FromArgb(123, 7, 24) 'red 250 - 300 {g C} / m2 (12,5 %)
        Dim GCP_color5 As Color = Color.FromArgb(135, 7, 25) 'red > 300 {g C} / m2 (6,25%)
        Dim SolidBrush0 As SolidBrush = New SolidBrush(GCP_color0) 'Legend: GCP successive 50 {g C} / m2 intervals:
        Dim SolidBrush1 As SolidBrush = New SolidBrush(GCP_color1)
        Dim SolidBrush2 As SolidBrush = New SolidBrush(GCP_color2)
        Dim SolidBrush3 As SolidBrush = New SolidBrush(GCP_color3)
        Dim SolidBrush4 As SolidBrush = New SolidBrush(GCP_color4)
        Dim SolidBrush5 As SolidBrush = New SolidBrush(GCP_color5)

        'Draw background
        g.Clear(Color.Black)


        '---------------------------------------------------------------------------


        ' Calibrated size of cells for screen representation of Lattice-based Agent Based Models:
        Dim cell_size As Integer
        ' Division here is floating point and the result is rounded into an Integer, so 600 / 40
        ' gives 15 but 600 / 7 gives 86, and 7 cells then span 602 pixels. A GridixMax of 0 makes
        ' the conversion throw.
        cell_size = 600 / GridixMax

        ' Draw display of spatial GCP distribution for lattice-based individual based models:
        Dim cell_px As Integer
        Dim cell_py As Integer
        Dim gcp_area As Decimal 'Ground carbon pool per m2 in the current cell

        For i = 1 To GridixMax 'Read x-values of patches from created gcp array
            For j = 1 To GridiyMax 'Read y-values of patches from created GCP array 
                ' Cells are anchored to the right edge at x = 610, so with cell_size 15 and
                ' GridixMax 40, i = 1 starts at 610 - 40 * 15 = 10.
                cell_px = 610 - ((GridixMax + 1 - i) * cell_size)  'For gcp: Define point where left upper corner starts
                ' Rows are anchored to the bottom edge at y = 660 in the same way, counting from
                ' GridiyMax.
                cell_py = 660 - ((GridiyMax + 1 - j) * cell_size) 'For gcp array: Define point where left upper corner starts
                rp = New Rectangle(cell_px, cell_py, cell_size, cell_size) 'x,y,w,h ' Paint square patch for each patch

                'Chose colour for Ground carbon pool for different GCP intervals
                gcp_area = GCP(i, j, 1) / (s ^ 2)

                ' Each bound is an exclusive upper limit, so exactly 100 g C / m2 falls in the 100
                ' - 150 class. For example, with s = 10 and a pool of 12000, the value is 120 and
                ' the cell gets SolidBrush1.
                If gcp_area < 100 Then
                    g.FillRectangle(SolidBrush0, rp)
                ElseIf gcp_area < 150 Then 'GCP 100 - 150 {g C} / m2 (75% red)
                    g.FillRectangle(SolidBrush1, rp)
                ElseIf gcp_area < 200 Then 'GCP 150 - 200 {g C} / m2 (50% red)
                    g.FillRectangle(SolidBrush2, rp)
                ElseIf gcp_area < 250 Then ' 200 - 250 {g C} / m2 (25% red)
                    g.FillRectangle(SolidBrush3, rp)
                ElseIf gcp_area < 300 Then ' 250-300 {g C} / m2 (12.5% red)
                    g.FillRectangle(SolidBrush4, rp)
                Else ' > 300 {g C} / m2 (6.25 % red) 
                    g.FillRectangle(SolidBrush5, rp)
                End If
            Next
        Next


        '----------------------------- DRAW GRID ------------------------------------


        'Grid lines for the cells:
        g.DrawLine(penGrid, 10, 60, 10, 660) 'left verical
        ' Grid lines are anchored to the right and bottom edges, as the filled cells are, so they
        ' meet the cells even when cell_size * GridixMax is not exactly 600.
        For i = 1 To GridixMax Step 1
            cell_px = 610 - ((GridixMax - i) * cell_size)
            g.DrawLine(penGrid, cell_px, 60, cell_px, 660) 'Draw verical cell lines
        Next

        g.DrawLine(penGrid, 10, 60, 610, 60) 'upper horizontal
        For i = 1 To GridiyMax Step 1
            cell_py = 660 - ((GridiyMax - i) * cell_size)
            g.DrawLine(penGrid, 10, cell_py, 610, cell_py) 'Draw horizontal cell lines 
        Next

        'Positions of the individuals:
        Dim PresentX As Decimal 'PresentXLocation
        Dim PresentY As Decimal 'PresentYLocation
        Dim sx As Integer ' for patches
        Dim sy As Integer ' for patches

        'Display individuals of species 1-5
        For i = 1 To 5
            For j = 1 To iindmax(i) 'read values of kp from kp array
                PresentX = pil(i, j, 1) 'Get x coordinate from pil for species i, individual j
                PresentY = pil(i, j, 2) 'Get y coordinate from pil for species i, individual j
                ' An individual with a zero or negative coordinate is not drawn.
                If PresentX > 0 And PresentY > 0 Then
                    ' Maps a model position over the extent s * GridixMax onto 600 pixels. For
                    ' example, s = 10, GridixMax = 40 and x = 200 give 10 + 200 / 400 * 600 = 310.
                    sx = 10 + CInt(PresentX / (s * GridixMax) * 600) 'For all patches
                    sy = 60 + CInt(PresentY / (s * GridiyMax) * 600) 'For all patches

                    ' Both sizes keep the symbol centred on (sx, sy). Species 5 is drawn larger so
                    ' it stays visible.
                    If i < 5 Then
                        rpi = New Rectangle(sx - 3, sy - 3, 7, 7)
                    Else
                        rpi = New Rectangle(sx - 4, sy - 4, 9, 9)
                    End If

                    ' Draw symbol for species i
                    Select Case i
                        ' Species 1 and 3 are squares and species 2, 4 and 5 are circles. The
                        ' legend symbols below must use the same shapes.
                        Case 1
                            g.FillRectangle(brushs1, rpi)
                        Case 2
                            g.FillEllipse(brushs2, rpi)
                        Case 3
                            g.FillRectangle(brushs3, rpi)
                        Case 4
                            g.FillEllipse(brushs4, rpi)
                        Case 5
                            g.FillEllipse(brushs5, rpi)
                    End Select
                End If
            Next

        Next

        '----------------------------- DRAW LEGEND ------------------------------------

        'Legend symbols for the five species:
        r = New Rectangle(720, 105, 7, 7)
        g.FillRectangle(brushs1, r)
        r = New Rectangle(720, 136, 7, 7)  'ref: x,y,w,h values
        g.FillEllipse(brushs2, r)
        r = New Rectangle(720, 167, 7, 7)
        g.FillRectangle(brushs3, r)
        r = New Rectangle(720, 198, 7, 7)
        g.FillEllipse(brushs4, r)
        ' Starting one pixel further left keeps this 9-pixel circle centred at x = 723.5, the same
        ' centre as the 7-pixel symbols above.
        r = New Rectangle(719, 228, 9, 9)
        g.FillEllipse(brushs5, r)

        'Draw rectangles for the GCP classes
        r = New Rectangle(700, 300, 50, 15) '1.0 red
        'Legend: GCP successive 50 {g C} / m2 intervals:
        g.FillRectangle(SolidBrush0, r)
        ' Each swatch sits beside the designer label for its class, so the swatch order must
        ' follow the label y positions from 296 to 456.
        r = New Rectangle(700, 331, 50, 15) '0.75 red
        'Legend: GCP successive 50 {g C} / m2 intervals:
        g.FillRectangle(SolidBrush1, r)
        r = New Rectangle(700, 362, 50, 15)
        'Legend: GCP successive 50 {g C} / m2 intervals:
        g.FillRectangle(SolidBrush2, r)
        r = New Rectangle(700, 393, 50, 15)
        'Legend: GCP successive 50 {g C} / m2 intervals:
        g.FillRectangle(SolidBrush3, r)
        r = New Rectangle(700, 424, 50, 15)
        'Legend: GCP successive 50 {g C} / m2 intervals:
        g.FillRectangle(SolidBrush4, r)
        r = New Rectangle(700, 455, 50, 15)
        'Legend: GCP successive 50 {g C} / m2 intervals:
        g.FillRectangle(SolidBrush5, r)

        For Each d As IDisposable In New IDisposable() {penGrid, brushs1, brushs2, brushs3, brushs4, brushs5, SolidBrush0, SolidBrush1, SolidBrush2, SolidBrush3, SolidBrush4, SolidBrush5}
            d.Dispose()
        Next
    End Sub

End Class

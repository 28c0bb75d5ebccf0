''' <summary>
''' Fills the help window's text box on load with fixed usage steps in the order the tool is meant
''' to be used: browse and validate input, points and tracks, isolation points, locking, table of
''' control, then simulation.
''' </summary>
Public Class Help

    Private Sub Help_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' vbCrLf separates the lines, and the doubled vbCrLf after the title leaves one blank line
        ' before step 1.
        TextBox1.Text = "HOW TO USE A_TOC" & vbCrLf & vbCrLf &
            "1. BROWSE the input workbook (sheets STN, RTE, GEO, SIG, PT, LOCKING_DEF, TOC_RULE_BOOK and ERRORS) and enter the station name." & vbCrLf &
            "2. VALIDATE INPUT: every problem is written to the ERRORS sheet of the input workbook. Clear them before going on." & vbCrLf &
            "3. POINTS AND TRACKS: writes E_CT_<station name>.xlsx with the routes' points, tracks, crank handles, level crossings and siding points." & vbCrLf &
            "4. ISOLATION POINTS: with the E_CT file picked, choose a route and add or remove its isolation points and fouling tracks, then SAVE." & vbCrLf &
            "5. LOCKING: with the E_CT file picked, fills the route's indirect, on-road, side collision and overlap locks." & vbCrLf &
            "6. TOC: with the E_CT file picked, select the template range of TOC_RULE_BOOK; the table of control is written to the TOC sheet." & vbCrLf &
            "7. SIMULATION: opens the simulation screen."
    End Sub

End Class

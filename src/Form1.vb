' Builds a colour picker window entirely in code and turns one current colour into a palette of
' swatch cards. A colour comes in from the RGB trackbars, the hex box, the random button or a
' clicked card. Each of these paths stores it in CurrentColor, calls UpdateColorUI to refresh the
' left-panel readouts, then calls GeneratePalette to rebuild the cards. GeneratePalette asks
' GetHarmonyColors for the colours of the chosen rule; that method converts to HSV, shifts hue,
' saturation or value, and converts back. The Updating flag is shared state that stops
' UpdateColorUI's own trackbar writes from feeding back into the trackbar handler.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Public Class Form1

    Private pnlPreview As Panel
    Private lblHex, lblRGB, lblHSV, lblKnownColor As Label
    Private txtHexInput As TextBox
    Private btnGenerate, btnCopy, btnRandom As Button
    Private cmbHarmony As ComboBox
    Private pnlPalette As FlowLayoutPanel
    Private trkR, trkG, trkB As TrackBar
    Private lblR, lblG, lblB As Label
    ''' <summary>
    ''' Starting colour. The hex box and the hex, RGB and HSV label texts set in
    ''' InitializeRuntimeControls are written to match it, since (86, 124, 230) is #567CE6, and
    ''' UpdateColorUI overwrites them once construction ends.
    ''' </summary>
    Private CurrentColor As Color = Color.FromArgb(86, 124, 230)
    ''' <summary>
    ''' True only while UpdateColorUI is writing the trackbars, so TrackBars_ValueChanged ignores
    ''' the ValueChanged events that those writes raise.
    ''' </summary>
    Private Updating As Boolean
    ''' <summary>
    ''' One generator shared by the random button and by the rules that randomise saturation and
    ''' value, so those palettes change on every rebuild.
    ''' </summary>
    Private ReadOnly rnd As New Random()

    ''' <summary>
    ''' H is in degrees from 0 up to but not including 360; S and V are fractions from 0 to 1. The
    ''' readouts multiply S and V by 100.
    ''' </summary>
    Private Structure HSV
        Public H, S, V As Double
    End Structure

    Public Sub New()
        Text = "Palette Alchemy 1.0"
        Size = New Size(940, 720)
        StartPosition = FormStartPosition.CenterScreen
        BackColor = Color.FromArgb(245, 246, 250)
        Font = New Font("Segoe UI", 9)
        Icon = My.Resources.p2
        ' The controls must exist before UpdateColorUI writes to them. That call moves the
        ' trackbars, which start at 128, to CurrentColor's channels.
        InitializeRuntimeControls()
        UpdateColorUI(CurrentColor)
    End Sub

    ''' <summary>
    ''' Lays out the left panel from top to bottom, with y as a running vertical cursor that each
    ''' block advances by its height plus spacing. Moving one block means shifting y for everything
    ''' after it.
    ''' </summary>
    Private Sub InitializeRuntimeControls()
        Dim pnlLeft As New Panel With {.Dock = DockStyle.Left, .Width = 320, .BackColor = Color.White, .Padding = New Padding(20)}
        Controls.Add(pnlLeft)

        Dim y As Integer = 25
        Dim lblTitle As New Label With {.Text = "Palette Alchemy", .Font = New Font("Segoe UI", 14, FontStyle.Bold), .AutoSize = True, .Location = New Point(20, y), .ForeColor = Color.FromArgb(30, 30, 30)}
        pnlLeft.Controls.Add(lblTitle)
        y += 45

        Dim lblH As New Label With {.Text = "Harmony Rule", .Location = New Point(20, y), .AutoSize = True, .ForeColor = Color.Gray}
        pnlLeft.Controls.Add(lblH)
        y += 22
        cmbHarmony = New ComboBox With {.Location = New Point(20, y), .Width = 280, .DropDownStyle = ComboBoxStyle.DropDownList, .FlatStyle = FlatStyle.Flat, .BackColor = Color.FromArgb(245, 245, 245)}
        ' GetHarmonyColors matches these strings exactly in its Select Case, so renaming an item
        ' here means renaming its Case there as well.
        cmbHarmony.Items.AddRange(New Object() {"Complementary", "Analogous", "Triadic", "Split Complementary", "Tetradic (Rectangle)", "Square", "Shades", "Monochromatic", "Pastel", "Neon", "Warm", "Cool", "Muted", "Gradient", "Earth", "Vintage", "CyberPunk", "Material Design", "Sunset", "Ocean", "Forest", "Candy", "Autumn", "Winter", "Spring", "Summer"})
        cmbHarmony.SelectedIndex = 0
        pnlLeft.Controls.Add(cmbHarmony)
        y += 50

        lblR = New Label With {.Text = "R: 128", .Location = New Point(20, y), .AutoSize = True, .ForeColor = Color.Crimson, .Font = New Font("Segoe UI", 8, FontStyle.Bold)}
        ' Value is set in the initializer before AddHandler runs, so the starting 128 raises no
        ' handled event.
        trkR = New TrackBar With {.Location = New Point(20, y + 18), .Width = 280, .Minimum = 0, .Maximum = 255, .TickStyle = TickStyle.None, .Value = 128}
        pnlLeft.Controls.Add(lblR)
        pnlLeft.Controls.Add(trkR)
        AddHandler trkR.ValueChanged, AddressOf TrackBars_ValueChanged
        y += 65

        lblG = New Label With {.Text = "G: 128", .Location = New Point(20, y), .AutoSize = True, .ForeColor = Color.ForestGreen, .Font = New Font("Segoe UI", 8, FontStyle.Bold)}
        trkG = New TrackBar With {.Location = New Point(20, y + 18), .Width = 280, .Minimum = 0, .Maximum = 255, .TickStyle = TickStyle.None, .Value = 128}
        pnlLeft.Controls.Add(lblG)
        pnlLeft.Controls.Add(trkG)
        AddHandler trkG.ValueChanged, AddressOf TrackBars_ValueChanged
        y += 65

        lblB = New Label With {.Text = "B: 128", .Location = New Point(20, y), .AutoSize = True, .ForeColor = Color.RoyalBlue, .Font = New Font("Segoe UI", 8, FontStyle.Bold)}
        trkB = New TrackBar With {.Location = New Point(20, y + 18), .Width = 280, .Minimum = 0, .Maximum = 255, .TickStyle = TickStyle.None, .Value = 128}
        pnlLeft.Controls.Add(lblB)
        pnlLeft.Controls.Add(trkB)
        AddHandler trkB.ValueChanged, AddressOf TrackBars_ValueChanged
        y += 75

        Dim lblHexColor As New Label With {.Text = "Hex Color", .Location = New Point(20, y), .AutoSize = True, .ForeColor = Color.Gray}
        pnlLeft.Controls.Add(lblHexColor)
        y += 22
        txtHexInput = New TextBox With {.Text = "#567CE6", .Location = New Point(20, y), .Width = 190, .BorderStyle = BorderStyle.FixedSingle, .Font = New Font("Consolas", 10)}
        pnlLeft.Controls.Add(txtHexInput)
        btnGenerate = New Button With {.Text = "Apply", .Location = New Point(220, y - 1), .Width = 80, .Height = 24, .FlatStyle = FlatStyle.Flat, .BackColor = Color.FromArgb(86, 124, 230), .ForeColor = Color.White, .Cursor = Cursors.Hand}
        btnGenerate.FlatAppearance.BorderSize = 0
        AddHandler btnGenerate.Click, AddressOf BtnGenerate_Click
        pnlLeft.Controls.Add(btnGenerate)
        y += 55

        btnRandom = New Button With {.Text = "Random Color", .Location = New Point(20, y), .Width = 135, .Height = 36, .FlatStyle = FlatStyle.Flat, .BackColor = Color.FromArgb(240, 240, 240), .Cursor = Cursors.Hand}
        AddHandler btnRandom.Click, AddressOf BtnRandom_Click
        pnlLeft.Controls.Add(btnRandom)
        btnCopy = New Button With {.Text = "Copy Hex", .Location = New Point(165, y), .Width = 135, .Height = 36, .FlatStyle = FlatStyle.Flat, .BackColor = Color.FromArgb(86, 124, 230), .ForeColor = Color.White, .Cursor = Cursors.Hand}
        btnCopy.FlatAppearance.BorderSize = 0
        AddHandler btnCopy.Click, AddressOf BtnCopy_Click
        pnlLeft.Controls.Add(btnCopy)
        y += 60

        Dim lblPreview As New Label With {.Text = "Selected Preview", .Location = New Point(20, y), .AutoSize = True, .ForeColor = Color.Gray}
        pnlLeft.Controls.Add(lblPreview)
        y += 22
        pnlPreview = New Panel With {.Location = New Point(20, y), .Size = New Size(280, 80), .BorderStyle = BorderStyle.None, .BackColor = CurrentColor}
        pnlLeft.Controls.Add(pnlPreview)
        lblHex = New Label With {.Text = "#567CE6", .Location = New Point(20, y + 90), .AutoSize = True, .Font = New Font("Consolas", 11, FontStyle.Bold), .ForeColor = Color.FromArgb(40, 40, 40)}
        pnlLeft.Controls.Add(lblHex)
        lblKnownColor = New Label With {.Text = "N/A", .Location = New Point(175, y + 90), .AutoSize = True, .Font = New Font("Consolas", 9), .ForeColor = Color.Gray}
        pnlLeft.Controls.Add(lblKnownColor)
        lblRGB = New Label With {.Text = "RGB(86, 124, 230)", .Location = New Point(20, y + 115), .AutoSize = True, .Font = New Font("Consolas", 9), .ForeColor = Color.Gray}
        pnlLeft.Controls.Add(lblRGB)
        lblHSV = New Label With {.Text = "HSV(224, 63, 90)", .Location = New Point(20, y + 140), .AutoSize = True, .Font = New Font("Consolas", 9), .ForeColor = Color.Gray}
        pnlLeft.Controls.Add(lblHSV)

        ' This panel is not docked. It sits at a fixed point just right of the 320 pixel left
        ' panel and is sized for the default window.
        Dim pnlRight As New Panel With {.Dock = DockStyle.None, .Location = New Point(330, 10), .Size = New Size(580, 660), .BorderStyle = BorderStyle.FixedSingle, .Padding = New Padding(30), .BackColor = Color.FromArgb(245, 246, 250)}
        Controls.Add(pnlRight)
        Dim lblP As New Label With {.Text = "Generated Palette", .Font = New Font("Segoe UI", 14, FontStyle.Bold), .AutoSize = True, .Location = New Point(30, 25), .ForeColor = Color.FromArgb(30, 30, 30)}
        pnlRight.Controls.Add(lblP)
        ' A card is 140 wide plus a 12 pixel margin on each side, 164 pixels in all. Three cards
        ' fit across the 520 pixel width, and further rows scroll.
        pnlPalette = New FlowLayoutPanel With {.Location = New Point(30, 65), .Size = New Size(520, 560), .AutoScroll = True, .FlowDirection = FlowDirection.LeftToRight, .BorderStyle = BorderStyle.FixedSingle, .WrapContents = True}
        pnlRight.Controls.Add(pnlPalette)
        ' The handler is attached only now. Setting SelectedIndex to 0 earlier therefore triggered
        ' no rebuild, and any later rebuild finds pnlPalette already created.
        AddHandler cmbHarmony.SelectedIndexChanged, AddressOf GeneratePalette
    End Sub

    ''' <summary>
    ''' Scans every KnownColor value, system colours included, and returns the name with the
    ''' smallest squared RGB distance; alpha is ignored. An exact match scores 0. Because the test
    ''' is strict less-than, a tie keeps the earlier enum value.
    ''' </summary>
    Private Function GetNearestKnownColor(c As Color) As String
        Dim nearestName As String = ""
        Dim minDistance As Double = Double.MaxValue
        For Each kc As KnownColor In [Enum].GetValues(GetType(KnownColor))
            Dim known As Color = Color.FromKnownColor(kc)
            ' CInt turns the Byte channels into Integers so that a negative difference stays
            ' representable; for example 86 - 100 = -14, which adds 196.
            Dim distance = Math.Pow(CInt(c.R) - CInt(known.R), 2) + Math.Pow(CInt(c.G) - CInt(known.G), 2) + Math.Pow(CInt(c.B) - CInt(known.B), 2)
            If distance < minDistance Then
                minDistance = distance
                nearestName = known.Name
            End If
        Next
        Return nearestName
    End Function

    ''' <summary>
    ''' All three trackbars share this handler. It rebuilds the colour from all three current values
    ''' because any one of them may have moved.
    ''' </summary>
    Private Sub TrackBars_ValueChanged(sender As Object, e As EventArgs)
        ' Skips the events raised by UpdateColorUI's own writes. Without this check, setting trkR
        ' would rebuild CurrentColor from the new red with the old green and blue, and the palette
        ' would be rebuilt once per bar.
        If Updating Then Return
        CurrentColor = Color.FromArgb(trkR.Value, trkG.Value, trkB.Value)
        UpdateColorUI(CurrentColor)
        GeneratePalette(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Accepts surrounding spaces and an optional '#' or '0x' mark, then 3 or 6 hex digits. For
    ''' example ' #567CE6 ' splits into 56, 7C and E6, giving (86, 124, 230). Any other length, or a
    ''' non-hex digit rejected by Convert.ToInt32, throws, and BtnGenerate_Click reports the error.
    ''' </summary>
    Private Function ParseHex(text As String) As Color
        ' Replace removes these marks anywhere in the text, not only at the front. It matches only
        ' the lowercase '0x'.
        text = text.Trim().Replace("#", "").Replace("0x", "")
        ' The short form doubles each digit, so 'F0A' becomes 'FF00AA'.
        If text.Length = 3 Then text = text(0) & text(0) & text(1) & text(1) & text(2) & text(2)
        If text.Length <> 6 Then Throw New Exception()
        Dim r As Integer = Convert.ToInt32(text.Substring(0, 2), 16)
        Dim g As Integer = Convert.ToInt32(text.Substring(2, 2), 16)
        Dim b As Integer = Convert.ToInt32(text.Substring(4, 2), 16)
        Return Color.FromArgb(r, g, b)
    End Function

    ''' <summary>
    ''' Parsing, the readout update and the rebuild share one Try. CurrentColor is assigned only
    ''' after ParseHex returns, so a bad entry leaves the colour unchanged.
    ''' </summary>
    Private Sub BtnGenerate_Click(sender As Object, e As EventArgs)
        Try
            CurrentColor = ParseHex(txtHexInput.Text)
            UpdateColorUI(CurrentColor)
            GeneratePalette(Nothing, Nothing)
        Catch
            MessageBox.Show("Invalid hex color.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub BtnRandom_Click(sender As Object, e As EventArgs)
        ' Next(256) returns 0 through 255, the full channel range.
        CurrentColor = Color.FromArgb(rnd.Next(256), rnd.Next(256), rnd.Next(256))
        UpdateColorUI(CurrentColor)
        GeneratePalette(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Copies the readout label rather than the text box, so the clipboard gets the normalised
    ''' uppercase #RRGGBB form.
    ''' </summary>
    Private Sub BtnCopy_Click(sender As Object, e As EventArgs)
        Clipboard.SetText(lblHex.Text)
        btnCopy.Text = "Copied!"
        ' Each click creates its own timer. Its Tick handler restores the caption, then stops and
        ' disposes that timer, so it fires once.
        Dim t As New Timer With {.Interval = 1200}
        AddHandler t.Tick, Sub(s, ev)
                               btnCopy.Text = "Copy Hex"
                               t.Stop()
                               t.Dispose()
                           End Sub
        t.Start()
    End Sub

    ''' <summary>
    ''' Pushes c into every left-panel readout, including the hex box. The box therefore shows the
    ''' normalised form of whatever was typed.
    ''' </summary>
    Private Sub UpdateColorUI(c As Color)
        ' This must be set before the trackbar writes and cleared after them;
        ' TrackBars_ValueChanged depends on it.
        Updating = True
        trkR.Value = Math.Min(255, Math.Max(0, CInt(c.R)))
        trkG.Value = Math.Min(255, Math.Max(0, CInt(c.G)))
        trkB.Value = Math.Min(255, Math.Max(0, CInt(c.B)))
        lblR.Text = "R: " & c.R
        lblG.Text = "G: " & c.G
        lblB.Text = "B: " & c.B
        pnlPreview.BackColor = c
        ' X2 gives two uppercase hex digits per channel with a leading zero, so 5 becomes 05.
        lblHex.Text = $"#{c.R:X2}{c.G:X2}{c.B:X2}"
        lblRGB.Text = $"RGB({c.R}, {c.G}, {c.B})"
        Dim hsvValue = RGBtoHSV(c)
        ' CInt rounds to the nearest whole number, with halves going to the even neighbour. For
        ' (86, 124, 230) this prints 224, 63 and 90.
        lblHSV.Text = $"HSV ({CInt(hsvValue.H)}, {CInt(100 * hsvValue.S)}, {CInt(100 * hsvValue.V)})"
        lblKnownColor.Text = GetNearestKnownColor(c)
        txtHexInput.Text = lblHex.Text
        Updating = False
    End Sub

    ''' <summary>
    ''' The signature matches EventHandler so that this method can serve as the combo box's
    ''' SelectedIndexChanged handler. Direct callers pass Nothing for both arguments, which are
    ''' never read.
    ''' </summary>
    Private Sub GeneratePalette(sender As Object, e As EventArgs)
        ' Clear does not dispose the old cards. Disposing a card disposes its children, but not
        ' the fonts that its labels were given, so those are disposed after it.
        For Each card In pnlPalette.Controls.Cast(Of Control).ToList()
            ' The fonts are gathered before Dispose, while the labels can still be reached through
            ' the card.
            Dim fonts = card.Controls.OfType(Of Label).Select(Function(l) l.Font).ToList()
            ' Disposing a card removes it from pnlPalette.Controls. That is why the loop walks a
            ' ToList copy rather than the live collection.
            card.Dispose()
            fonts.ForEach(Sub(font) font.Dispose())
        Next
        pnlPalette.Controls.Clear()
        ' The selected item's text is the rule name that GetHarmonyColors switches on.
        Dim colors = GetHarmonyColors(CurrentColor, cmbHarmony.SelectedItem.ToString())
        For Each swatch In colors
            Dim card As New Panel With {.Size = New Size(140, 220), .Margin = New Padding(12), .BackColor = Color.White, .Cursor = Cursors.Hand}
            ' CreateRoundRectRgn leaves out the right and bottom edges, so the region is one pixel
            ' larger than the 140 by 220 card to cover it fully. The corners use a 12 by 12
            ' ellipse.
            ' Region.FromHrgn copies the native region, so its handle is deleted here.
            Dim hRgn = CreateRoundRectRgn(0, 0, 141, 221, 12, 12)
            card.Region = Region.FromHrgn(hRgn)
            DeleteObject(hRgn)
            ' The top 100 pixels show the swatch. The four text labels sit below it, at 22 pixel
            ' steps starting from y 110.
            Dim pnlTop As New Panel With {.Size = New Size(140, 100), .Location = New Point(0, 0), .BackColor = swatch}
            card.Controls.Add(pnlTop)
            Dim hex = $"#{swatch.R:X2}{swatch.G:X2}{swatch.B:X2}"
            Dim lblHex As New Label With {.Text = hex, .Location = New Point(10, 110), .AutoSize = True, .Font = New Font("Consolas", 10, FontStyle.Bold), .ForeColor = Color.FromArgb(50, 50, 50)}
            card.Controls.Add(lblHex)
            Dim lblRGB As New Label With {.Text = $"RGB ({swatch.R}, {swatch.G}, {swatch.B})", .Location = New Point(10, 132), .AutoSize = True, .Font = New Font("Segoe UI", 8), .ForeColor = Color.Gray}
            card.Controls.Add(lblRGB)
            Dim hsvValue = RGBtoHSV(swatch)
            Dim lblHSV As New Label With {.Text = $"HSV ({CInt(hsvValue.H)}, {CInt(100 * hsvValue.S)}, {CInt(100 * hsvValue.V)})", .Location = New Point(10, 154), .AutoSize = True, .Font = New Font("Segoe UI", 8), .ForeColor = Color.Gray}
            card.Controls.Add(lblHSV)
            Dim lblKnown As New Label With {.Text = GetNearestKnownColor(swatch), .Location = New Point(10, 176), .AutoSize = True, .Font = New Font("Segoe UI", 8), .ForeColor = Color.Gray}
            card.Controls.Add(lblKnown)
            AddHandler card.Click, Sub(s, ev)
                                       ' swatch is a fresh variable on each iteration, so every
                                       ' handler keeps its own card's colour.
                                       CurrentColor = swatch
                                       UpdateColorUI(swatch)
                                       GeneratePalette(Nothing, Nothing)
                                   End Sub
            ' The swatch panel covers the top of the card and receives its own clicks. It needs
            ' the same handler as the card so that a click anywhere selects the colour.
            AddHandler pnlTop.Click, Sub(s, ev)
                                         CurrentColor = swatch
                                         UpdateColorUI(swatch)
                                         GeneratePalette(Nothing, Nothing)
                                     End Sub
            pnlPalette.Controls.Add(card)
        Next
    End Sub

    ''' <summary>
    ''' Converts base to HSV once, then builds the list for the named rule; a name with no Case
    ''' returns an empty list. The geometric rules rotate the hue at the base saturation and value.
    ''' The themed rules blend the base hue with fixed target hues and set their own saturation and
    ''' value.
    ''' </summary>
    Private Function GetHarmonyColors(base As Color, harmony As String) As List(Of Color)
        Dim list As New List(Of Color)
        Dim hsvValue = RGBtoHSV(base)
        Dim h = hsvValue.H
        Dim s = hsvValue.S
        Dim v = hsvValue.V

        Select Case harmony
            Case "Complementary"
                list.Add(base)
                ' Mod keeps the rotated hue below 360. Base (86, 124, 230) has a hue of about
                ' 224.2, so its complement is 44.2, which HSVtoRGB turns into (230, 192, 86).
                list.Add(HSVtoRGB((h + 180) Mod 360, s, v))
            Case "Analogous"
                ' VB's Mod keeps the sign of its left operand, so 360 is added first. For hue 10,
                ' (10 - 30 + 360) Mod 360 is 340, whereas (10 - 30) Mod 360 would be -20.
                list.Add(HSVtoRGB((h - 30 + 360) Mod 360, s, v))
                list.Add(base)
                list.Add(HSVtoRGB((h + 30) Mod 360, s, v))
            Case "Triadic"
                list.Add(base)
                list.Add(HSVtoRGB((h + 120) Mod 360, s, v))
                list.Add(HSVtoRGB((h + 240) Mod 360, s, v))
            Case "Split Complementary"
                list.Add(base)
                list.Add(HSVtoRGB((h + 150) Mod 360, s, v))
                list.Add(HSVtoRGB((h + 210) Mod 360, s, v))
            Case "Tetradic (Rectangle)"
                list.Add(base)
                ' Offsets 0, 60, 180 and 240 form two complementary pairs that are 60 degrees
                ' apart.
                list.Add(HSVtoRGB((h + 60) Mod 360, s, v))
                list.Add(HSVtoRGB((h + 180) Mod 360, s, v))
                list.Add(HSVtoRGB((h + 240) Mod 360, s, v))
            Case "Square"
                list.Add(base)
                list.Add(HSVtoRGB((h + 90) Mod 360, s, v))
                list.Add(HSVtoRGB((h + 180) Mod 360, s, v))
                list.Add(HSVtoRGB((h + 270) Mod 360, s, v))
            Case "Shades"
                For i = 0 To 5
                    ' Hue and saturation stay fixed while value steps down by 0.15 per card: 1,
                    ' 0.85, 0.7, 0.55, 0.4, 0.25.
                    Dim newV = Math.Max(0.1, 1 - i * 0.15)
                    list.Add(HSVtoRGB(h, s, newV))
                Next
            Case "Monochromatic"
                For i = 0 To 5
                    ' The same stepping is applied to saturation at the base value, giving six
                    ' cards from fully saturated down to 0.25.
                    Dim newS = Math.Max(0.1, 1 - i * 0.15)
                    list.Add(HSVtoRGB(h, newS, v))
                Next
            Case "Pastel"
                ' Saturation is scaled to 40 percent and capped at 0.3, and value is raised to at
                ' least 0.95; for s = 0.626 this gives 0.25. Twelve hues then go round the wheel
                ' in 30 degree steps, with saturation cycling through full, 0.9 and 0.8 of that
                ' value.
                Dim base_sat = Math.Min(0.3, s * 0.4)
                Dim base_val = Math.Max(0.95, v)
                For i = 0 To 11
                    Dim nh = (h + 30 * i) Mod 360
                    Dim ns = base_sat
                    Dim variation = (i Mod 3)
                    If variation = 1 Then ns *= 0.9
                    If variation = 2 Then ns *= 0.8
                    list.Add(HSVtoRGB(nh, ns, base_val))
                Next
            Case "Pastel2"
                list.Add(MakePastel(base))
                list.Add(MakePastel(HSVtoRGB((h + 20) Mod 360, s, v)))
                list.Add(MakePastel(HSVtoRGB((h + 40) Mod 360, s, v)))
                list.Add(MakePastel(HSVtoRGB((h + 180) Mod 360, s, v)))
                list.Add(MakePastel(HSVtoRGB((h + 200) Mod 360, s, v)))
                list.Add(MakePastel(HSVtoRGB((h + 220) Mod 360, s, v)))
            Case "Pastel3"
                Dim base_sat = Math.Min(0.35, s * 0.45)
                Dim base_val = Math.Max(0.92, v)
                list.Add(HSVtoRGB(h, base_sat, base_val))
                list.Add(HSVtoRGB((h + 20) Mod 360, base_sat * 0.95, base_val))
                list.Add(HSVtoRGB((h + 40) Mod 360, base_sat * 0.9, base_val))
                list.Add(HSVtoRGB((h + 180) Mod 360, base_sat, base_val))
                list.Add(HSVtoRGB((h + 200) Mod 360, base_sat * 0.95, base_val))
                list.Add(HSVtoRGB((h + 220) Mod 360, base_sat * 0.9, base_val))
            Case "Neon"
                For Each offset In {0, 20, 45, 70, 95, 120, 150, 180, 220, 260, 300, 330}
                    ' All twelve uneven offsets use full saturation and value, so the base
                    ' colour's own saturation and value are discarded.
                    list.Add(HSVtoRGB((h + offset) Mod 360, 1, 1))
                Next
            Case "Neon2"
                For i = 0 To 11
                    Dim nh = (h + 30 * i) Mod 360
                    Dim ns = 1.0
                    Dim nv As Double
                    If i Mod 2 = 0 Then nv = 1.0 Else nv = 0.95
                    list.Add(HSVtoRGB(nh, ns, nv))
                Next
            Case "Warm"
                For Each offset In {0, 8, 18, 30, 42, 50, 15, 5, 25, 35, 55, 60}
                    ' Blends 25 percent of the base hue with 75 percent of the offset, keeping
                    ' results near a fixed band; for h = 224.2, offsets 0 to 60 give hues 56 to
                    ' 101. NextDouble returns values from 0 up to but not including 1, so
                    ' saturation falls between 0.75 and 0.95 and value between 0.85 and just under
                    ' 1.
                    Dim nh = (h * 0.25 + offset * 0.75) Mod 360
                    list.Add(HSVtoRGB(nh, 0.75 + rnd.NextDouble() * 0.2, 0.85 + rnd.NextDouble() * 0.15))
                Next
            Case "Cool"
                For Each offset In {160, 175, 190, 205, 220, 235, 250, 265, 280, 295, 210, 180}
                    ' Uses the same 25/75 blend, here toward offsets 160 to 295; for h = 224.2 the
                    ' hues run from 176 to 277.
                    Dim nh = (h * 0.25 + offset * 0.75) Mod 360
                    Dim ns = 0.7 + rnd.NextDouble() * 0.25
                    Dim nv = 0.85 + rnd.NextDouble() * 0.15
                    list.Add(HSVtoRGB(nh, ns, nv))
                Next
            Case "Muted"
                ' sats and vals are read with the same index as the 30 degree hue step. Each must
                ' keep at least 12 entries to cover the loop's bound of 11.
                Dim sats = {0.22, 0.25, 0.28, 0.32, 0.35, 0.38, 0.3, 0.26, 0.24, 0.34, 0.4, 0.27}
                Dim vals = {0.62, 0.66, 0.7, 0.68, 0.6, 0.64, 0.72, 0.58, 0.74, 0.65, 0.69, 0.63}
                For i As Integer = 0 To 11
                    Dim nh As Double = (h + i * 30) Mod 360
                    list.Add(HSVtoRGB(nh, sats(i), vals(i)))
                Next
            Case "Muted2"
                For i = 0 To 11
                    Dim nh = (h + 30 * i) Mod 360
                    Dim ns = 0.2 + rnd.NextDouble() * 0.25
                    Dim nv = 0.55 + rnd.NextDouble() * 0.2
                    list.Add(HSVtoRGB(nh, ns, nv))
                Next
            Case "Earth"
                For Each offset In {28, 35, 42, 48, 55, 70, 90, 105, 120, 18, 15, 30}
                    ' The blend here is 20/80. Saturation lands between 0.35 and 0.6, and value
                    ' between 0.45 and 0.75.
                    Dim nh = (h * 0.2 + offset * 0.8) Mod 360
                    Dim ns = 0.35 + rnd.NextDouble() * 0.25
                    Dim nv = 0.45 + rnd.NextDouble() * 0.3
                    list.Add(HSVtoRGB(nh, ns, nv))
                Next
            Case "Vintage"
                For Each offset In {20, 35, 48, 65, 90, 145, 185, 205, 225, 280, 335, 8}
                    ' Uses the 25/75 blend with saturation from 0.3 to 0.5 and value from 0.6 to
                    ' 0.8.
                    Dim nh = (h * 0.25 + offset * 0.75) Mod 360
                    Dim ns = 0.3 + rnd.NextDouble() * 0.2
                    Dim nv = 0.6 + rnd.NextDouble() * 0.2
                    list.Add(HSVtoRGB(nh, ns, nv))
                Next
            Case "CyberPunk"
                For Each offset In {320, 300, 285, 260, 235, 205, 180, 165, 140, 90, 35, 345}
                    ' The blend is 15/85, and saturation and value both land between 0.9 and 1.
                    ' Math.Min caps them at 1.
                    Dim nh = (h * 0.15 + offset * 0.85) Mod 360
                    Dim ns = 0.9 + rnd.NextDouble() * 0.1
                    Dim nv = 0.9 + rnd.NextDouble() * 0.1
                    list.Add(HSVtoRGB(nh, Math.Min(1, ns), Math.Min(1, nv)))
                Next
            Case "Material Design"
                ' There are sixteen hues, so this rule yields 16 cards. i Mod 4 cycles saturation
                ' through 0.65, 0.72, 0.79 and 0.86, and value through 0.9, 0.85, 0.8 and 0.75.
                Dim hues = {0, 340, 300, 275, 245, 220, 195, 185, 175, 145, 105, 75, 55, 42, 30, 15}
                For i = 0 To hues.Length - 1
                    Dim nh = (h * 0.15 + hues(i) * 0.85) Mod 360
                    Dim ns = 0.65 + (i Mod 4) * 0.07
                    Dim nv As Double
                    Select Case i Mod 4
                        Case 0 : nv = 0.9
                        Case 1 : nv = 0.85
                        Case 2 : nv = 0.8
                        Case Else : nv = 0.75
                    End Select
                    list.Add(HSVtoRGB(nh, Math.Min(1, ns), nv))
                Next
            Case "Sunset"
                ' These are parallel tables: entry i of hues, sats and vals makes card i. The loop
                ' runs to hues.Length - 1, so sats and vals must be at least as long as hues. With
                ' the 12/88 blend, h = 224.2 and hue 275 give 26.9 + 242 = 268.9.
                Dim hues = {275, 295, 315, 335, 350, 5, 15, 25, 35, 45, 50, 55}
                Dim sats = {0.7, 0.72, 0.78, 0.8, 0.82, 0.8, 0.76, 0.72, 0.75, 0.7, 0.65, 0.6}
                Dim vals = {0.38, 0.45, 0.58, 0.68, 0.72, 0.76, 0.82, 0.88, 0.92, 0.95, 0.98, 1.0}
                For i = 0 To hues.Length - 1
                    Dim nh = (h * 0.12 + hues(i) * 0.88) Mod 360
                    list.Add(HSVtoRGB(nh, sats(i), vals(i)))
                Next
            Case "Ocean"
                Dim hues = {195, 200, 205, 190, 185, 180, 175, 170, 165, 155, 185, 210}
                Dim sats = {0.9, 0.88, 0.85, 0.82, 0.78, 0.74, 0.7, 0.65, 0.7, 0.75, 0.45, 0.6}
                Dim vals = {0.32, 0.38, 0.45, 0.52, 0.6, 0.68, 0.75, 0.78, 0.72, 0.65, 0.9, 0.82}

                For i = 0 To hues.Length - 1
                    ' Uses the same table scheme and 12/88 blend as Sunset, with the tables biased
                    ' toward cyan and blue hues.
                    Dim nh = (h * 0.12 + hues(i) * 0.88) Mod 360
                    list.Add(HSVtoRGB(nh, sats(i), vals(i)))
                Next
            Case "Forest"
                Dim hues = {75, 90, 100, 110, 120, 130, 140, 150, 160, 105, 30, 45}
                Dim sats = {0.55, 0.6, 0.58, 0.65, 0.68, 0.72, 0.78, 0.82, 0.85, 0.62, 0.48, 0.45}
                Dim vals = {0.72, 0.65, 0.58, 0.62, 0.68, 0.52, 0.45, 0.38, 0.32, 0.75, 0.4, 0.55}
                For i = 0 To hues.Length - 1
                    Dim nh = (h * 0.12 + hues(i) * 0.88) Mod 360
                    list.Add(HSVtoRGB(nh, sats(i), vals(i)))
                Next
            Case "Candy"
                ' From Candy onward the base hue's weight drops to 10 percent; h = 224.2 and hue
                ' 335 give 22.4 + 301.5 = 323.9.
                Dim hues = {335, 350, 315, 285, 250, 220, 195, 175, 145, 105, 55, 25}
                Dim sats = {0.65, 0.7, 0.62, 0.68, 0.72, 0.75, 0.65, 0.6, 0.55, 0.7, 0.65, 0.72}
                Dim vals = {0.95, 0.98, 0.96, 0.9, 0.92, 0.95, 0.94, 0.93, 0.9, 0.95, 0.98, 0.96}
                For i = 0 To hues.Length - 1
                    Dim nh = (h * 0.1 + hues(i) * 0.9) Mod 360
                    list.Add(HSVtoRGB(nh, sats(i), vals(i)))
                Next
            Case "Autumn"
                Dim hues = {5, 10, 18, 25, 30, 38, 45, 50, 58, 70, 85, 30}
                Dim sats = {0.78, 0.72, 0.75, 0.78, 0.82, 0.8, 0.75, 0.7, 0.68, 0.6, 0.55, 0.5}
                Dim vals = {0.55, 0.6, 0.65, 0.72, 0.85, 0.88, 0.9, 0.92, 0.78, 0.6, 0.52, 0.42}
                For i = 0 To hues.Length - 1
                    Dim nh = (h * 0.1 + hues(i) * 0.9) Mod 360
                    list.Add(HSVtoRGB(nh, sats(i), vals(i)))
                Next
            Case "Winter"
                Dim hues = {205, 215, 225, 235, 250, 275, 190, 180, 145, 120, 340, 355}
                Dim sats = {0.35, 0.42, 0.55, 0.7, 0.55, 0.4, 0.38, 0.32, 0.65, 0.72, 0.65, 0.7}
                Dim vals = {0.95, 0.9, 0.82, 0.6, 0.72, 0.82, 0.92, 0.96, 0.45, 0.38, 0.72, 0.62}
                For i = 0 To hues.Length - 1
                    Dim nh = (h * 0.1 + hues(i) * 0.9) Mod 360
                    list.Add(HSVtoRGB(nh, sats(i), vals(i)))
                Next
            Case "Spring"
                Dim hues = {55, 70, 90, 110, 125, 145, 165, 180, 195, 320, 340, 275}
                Dim sats = {0.65, 0.62, 0.68, 0.58, 0.65, 0.62, 0.42, 0.45, 0.45, 0.45, 0.5, 0.35}
                Dim vals = {0.98, 0.95, 0.92, 0.88, 0.85, 0.82, 0.92, 0.94, 0.95, 0.95, 0.92, 0.94}
                For i = 0 To hues.Length - 1
                    Dim nh = (h * 0.1 + hues(i) * 0.9) Mod 360
                    list.Add(HSVtoRGB(nh, sats(i), vals(i)))
                Next
            Case "Summer"
                Dim hues = {190, 200, 210, 220, 175, 165, 145, 320, 340, 5, 30, 48}
                Dim sats = {0.75, 0.7, 0.72, 0.68, 0.78, 0.7, 0.65, 0.65, 0.75, 0.72, 0.78, 0.7}
                Dim vals = {0.92, 0.95, 0.94, 0.9, 0.88, 0.86, 0.82, 0.94, 0.9, 0.95, 0.95, 0.98}
                For i = 0 To hues.Length - 1
                    Dim nh = (h * 0.1 + hues(i) * 0.9) Mod 360
                    list.Add(HSVtoRGB(nh, sats(i), vals(i)))
                Next
        End Select
        Return list
    End Function

    ''' <summary>
    ''' Scales the channels to 0..1. V is the largest channel, S is the spread divided by V (0 for
    ''' black), and H depends on which channel is largest. For (86, 124, 230): max 0.902 (blue), min
    ''' 0.337, H = 60 * -0.264 + 240 = 224.2, S = 0.626.
    ''' </summary>
    Private Function RGBtoHSV(c As Color) As HSV
        Dim r = c.R / 255.0
        Dim g = c.G / 255.0
        Dim b = c.B / 255.0
        Dim max = Math.Max(r, Math.Max(g, b))
        Dim min = Math.Min(r, Math.Min(g, b))
        Dim result As New HSV
        result.V = max
        result.S = If(max = 0, 0, (max - min) / max)
        ' Greys have max equal to min, so H keeps its default of 0 and the division by d is
        ' skipped.
        If max <> min Then
            Dim d = max - min
            ' Adding 360 and taking Mod turns a negative result such as -60 into 300, and 360 into
            ' 0. When two channels tie for the maximum, a later If overwrites, but at such a tie
            ' both formulas give the same hue.
            If max = r Then result.H = (60 * ((g - b) / d) + 360) Mod 360
            If max = g Then result.H = (60 * ((b - r) / d) + 120) Mod 360
            If max = b Then result.H = (60 * ((r - g) / d) + 240) Mod 360
        End If
        Return result
    End Function

    ''' <summary>
    ''' Reverses RGBtoHSV: i picks the 60 degree sector and f the position within it, while p, q and
    ''' t are the falling and rising channel levels. For h = 44.2, s = 0.626, v = 0.902: i = 0 and f
    ''' = 0.737, so r, g, b = 0.902, 0.753, 0.337, which is (230, 192, 86).
    ''' </summary>
    Private Function HSVtoRGB(h As Double, s As Double, v As Double) As Color
        Dim i = Convert.ToInt32(Math.Floor(h / 60)) Mod 6
        Dim f = (h / 60) - Math.Floor(h / 60)
        Dim p = v * (1 - s)
        Dim q = v * (1 - f * s)
        Dim t = v * (1 - (1 - f) * s)
        Dim r, g, b As Double

        Select Case i
            Case 0 : r = v : g = t : b = p
            Case 1 : r = q : g = v : b = p
            Case 2 : r = p : g = v : b = t
            Case 3 : r = p : g = q : b = v
            Case 4 : r = t : g = p : b = v
            Case Else : r = v : g = p : b = q
        End Select

        ' CInt rounds each scaled channel to the nearest integer, with halves going to even. s and
        ' v must stay within 0 to 1, or Color.FromArgb throws on a channel outside 0 to 255.
        Return Color.FromArgb(CInt(r * 255), CInt(g * 255), CInt(b * 255))
    End Function

    Private Function MakePastel(c As Color) As Color
        Dim hsvValue = RGBtoHSV(c)
        hsvValue.S = Math.Min(0.35, hsvValue.S * 0.45)
        hsvValue.V = Math.Max(0.92, hsvValue.V)
        Return HSVtoRGB(hsvValue.H, hsvValue.S, hsvValue.V)
    End Function

    ''' <summary>
    ''' Native GDI call that returns a handle to a rounded-rectangle region. GeneratePalette copies
    ''' it into a Region.
    ''' </summary>
    <Runtime.InteropServices.DllImport("Gdi32.dll")>
    Private Shared Function CreateRoundRectRgn(nLeftRect As Integer, nTopRect As Integer, nRightRect As Integer, nBottomRect As Integer, nWidthEllipse As Integer, nHeightEllipse As Integer) As IntPtr
    End Function

    ''' <summary>
    ''' Frees the native region handle once Region.FromHrgn has copied it.
    ''' </summary>
    <Runtime.InteropServices.DllImport("Gdi32.dll")>
    Private Shared Function DeleteObject(hObject As IntPtr) As Boolean
    End Function
End Class

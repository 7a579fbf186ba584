Imports System.Reflection
Imports Xunit

' Each test creates Form1 as the program does and drives it through its own controls and
' handlers, which are private fields and methods, so they are reached by reflection.
Public Class Form1Tests
    Private Const Flags = BindingFlags.NonPublic Or BindingFlags.Instance

    Private Shared Function Field(f As Form1, name As String) As Object
        Return GetType(Form1).GetField(name, Flags).GetValue(f)
    End Function

    ''' <summary>
    ''' Calls a private method of Form1 and rethrows the exception from inside the method rather
    ''' than the reflection wrapper, so a failing test reports the method's own error.
    ''' </summary>
    Private Shared Function Invoke(f As Form1, name As String, ParamArray args() As Object) As Object
        Try
            Return GetType(Form1).GetMethod(name, Flags).Invoke(f, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ' The text of the last message box that the form of a test raised.
    Private shown As String

    ' The program shows Form1 at start; buttons take clicks only once it is shown. A message box
    ' is modal, so a timer that ticks inside its loop reads the text that Mono's message box form
    ' keeps and closes it: a job that ends in a message fails its test instead of hanging it.
    Private Function Open() As Form1
        Dim f As New Form1()
        f.Show()
        ' A Windows Forms timer ticks on the UI thread's message loop, and a modal message box
        ' runs such a loop, so the tick fires while PerformClick is still blocked inside the box.
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               ' Every open form other than f counts as a message box. ToList
                               ' copies the collection first because closing a form removes it
                               ' from Application.OpenForms during the loop.
                               For Each box In Application.OpenForms.Cast(Of Form).Where(Function(o) o IsNot f).ToList()
                                   shown = box.GetType().GetField("msgbox_text", Flags).GetValue(box)
                                   box.Close()
                               Next
                           End Sub
        ' Disposing the timer with the form stops its ticks once the Using block of each test
        ' ends.
        AddHandler f.Disposed, Sub() t.Dispose()
        t.Start()
        Return f
    End Function

    ' The hex label of each card in the palette panel, in order.
    Private Shared Function CardHexes(f As Form1) As String()
        ' Index 1 of each card is its hex label. Index 0 is the colour strip that the click test
        ' uses.
        Return CType(Field(f, "pnlPalette"), Control).Controls.Cast(Of Control).Select(Function(card) card.Controls(1).Text).ToArray()
    End Function

    <Fact>
    Public Sub StartShowsTheDefaultColour()
        Using f = Open()
            Assert.Equal("Palette Alchemy 1.0", f.Text)
            ' The placeholder icon is blank, unlike the default window icon.
            Assert.Equal(0, f.Icon.ToBitmap().GetPixel(16, 16).A)
            ' 86, 124 and 230 are 0x56, 0x7C and 0xE6. For HSV, V = 230/255 rounds to 90 and S =
            ' (230-86)/230 rounds to 63. Blue is the largest channel, so H = 60*((86-124)/144+4),
            ' about 224.
            Assert.Equal("#567CE6", Field(f, "lblHex").Text)
            Assert.Equal("RGB(86, 124, 230)", Field(f, "lblRGB").Text)
            Assert.Equal("HSV (224, 63, 90)", Field(f, "lblHSV").Text)
            Assert.Equal("RoyalBlue", Field(f, "lblKnownColor").Text)
            Assert.Equal({86, 124, 230}, {Field(f, "trkR").Value, Field(f, "trkG").Value, Field(f, "trkB").Value})
            Assert.Equal("#567CE6", Field(f, "txtHexInput").Text)
            ' The palette starts with no cards until a colour is applied or a rule is chosen.
            Assert.Empty(CardHexes(f))
        End Using
    End Sub

    <Fact>
    Public Sub HarmonyRuleBuildsItsCards()
        Using f = Open()
            ' Setting SelectedItem raises the combo's selection change, which rebuilds the cards
            ' without a click. A 120-degree hue step here just rotates the channels, so 86,124,230
            ' becomes 230,86,124.
            Field(f, "cmbHarmony").SelectedItem = "Triadic"
            Assert.Equal({"#567CE6", "#E6567C", "#7CE656"}, CardHexes(f))
            ' A rebuild disposes the old cards and the fonts of their labels.
            Dim oldCard = CType(Field(f, "pnlPalette"), Control).Controls(0)
            Dim oldFont = oldCard.Controls(1).Font
            Field(f, "cmbHarmony").SelectedItem = "Square"
            Assert.True(oldCard.IsDisposed)
            ' Using a disposed Font throws, so this only passes if the label's font was disposed
            ' along with its card.
            Assert.ThrowsAny(Of Exception)(Sub() oldFont.GetHeight())
        End Using
    End Sub

    <Fact>
    Public Sub SliderSetsTheColourAndRebuilds()
        Using f = Open()
            ' Setting Value raises the slider's change event. 200 is 0xC8. The second card is the
            ' complement: each channel becomes max+min minus itself, so 230+124-200 = 154 (0x9A),
            ' and the result is #9AE67C.
            Field(f, "trkR").Value = 200
            Assert.Equal("R: 200", Field(f, "lblR").Text)
            Assert.Equal("#C87CE6", Field(f, "lblHex").Text)
            Assert.Equal("#C87CE6", Field(f, "txtHexInput").Text)
            Assert.Equal({"#C87CE6", "#9AE67C"}, CardHexes(f))
        End Using
    End Sub

    <Fact>
    Public Sub ApplyTakesShorthandInLowerCase()
        Using f = Open()
            ' Shorthand doubles each digit, so 5, c and e become 55, CC and EE. The input box is
            ' then rewritten in upper case with a '#'.
            Field(f, "txtHexInput").Text = "5ce"
            Field(f, "btnGenerate").PerformClick()
            Assert.Equal("#55CCEE", Field(f, "txtHexInput").Text)
            Assert.Equal("#55CCEE", Field(f, "lblHex").Text)
            Assert.Equal(2, CardHexes(f).Length)
            Assert.Equal("#55CCEE", CardHexes(f)(0))
        End Using
    End Sub

    <Fact>
    Public Sub ApplyRejectsTextItCannotRead()
        Using f = Open()
            ' G is not a hex digit. PerformClick returns only after the timer in Open closes the
            ' modal box and stores its text in shown. The colour and cards stay as they were.
            Field(f, "txtHexInput").Text = "#12345G"
            Field(f, "btnGenerate").PerformClick()
            Assert.Equal("Invalid hex color.", shown)
            Assert.Equal("#567CE6", Field(f, "lblHex").Text)
            Assert.Empty(CardHexes(f))
        End Using
    End Sub

    <Fact>
    Public Sub RandomColourIsShownWithItsPalette()
        Using f = Open()
            Field(f, "btnRandom").PerformClick()
            ' The random value is unknown, so only agreement between the label, the input and the
            ' first card is checked.
            Dim hex = Field(f, "lblHex").Text
            Assert.Equal(hex, Field(f, "txtHexInput").Text)
            Assert.Equal(hex, CardHexes(f)(0))
        End Using
    End Sub

    <Fact>
    Public Sub CopyHexCopiesAndTurnsBack()
        Using f = Open()
            Field(f, "btnCopy").PerformClick()
            Assert.Equal("#567CE6", Clipboard.GetText())
            Assert.Equal("Copied!", Field(f, "btnCopy").Text)
            ' Spinning on DoEvents keeps the message loop running, so queued events such as a
            ' timer tick can restore the caption. Sleeping would block them.
            Dim until = Now.AddSeconds(2)
            While Now < until
                Application.DoEvents()
            End While
            Assert.Equal("Copy Hex", Field(f, "btnCopy").Text)
        End Using
    End Sub

    <Fact>
    Public Sub ClickingACardStripPicksItsColour()
        Using f = Open()
            ' Applying the default text builds two cards. Controls(1) is the second card, and its
            ' first child is the strip.
            Field(f, "btnGenerate").PerformClick()
            Dim strip = CType(Field(f, "pnlPalette"), Control).Controls(1).Controls(0)
            ' The strip is a plain Control with no PerformClick, so its protected OnClick is
            ' invoked to raise Click.
            GetType(Control).GetMethod("OnClick", Flags).Invoke(strip, {EventArgs.Empty})
            ' #E6C056 is the complement of 86,124,230: 316-86 = 230, 316-124 = 192 and 316-230 =
            ' 86. The rebuild then puts the old base colour second.
            Assert.Equal("#E6C056", Field(f, "lblHex").Text)
            Assert.Equal({"#E6C056", "#567CE6"}, CardHexes(f))
        End Using
    End Sub

    <Fact>
    Public Sub RgbAndHsvConvertBothWays()
        ' The form is never shown here; only its conversion methods are called.
        Using f As New Form1()
            ' One colour in each 60-degree sector; the last one needs the +360 wrap in RGBtoHSV.
            Dim hues = {25, 85, 145, 205, 265, 325}
            Dim colours = {Color.FromArgb(230, 120, 40), Color.FromArgb(150, 230, 40), Color.FromArgb(40, 230, 120),
                           Color.FromArgb(40, 150, 230), Color.FromArgb(120, 40, 230), Color.FromArgb(230, 40, 150)}
            For i = 0 To 5
                Dim hsv = Invoke(f, "RGBtoHSV", colours(i))
                ' CInt rounds the hue. For example, 230,120,40 gives 60*(80/190), about 25.26,
                ' which rounds to 25.
                Assert.Equal(hues(i), CInt(hsv.H))
                ' The round trip must reproduce the exact ARGB value, not just a near match.
                Assert.Equal(colours(i).ToArgb(), Invoke(f, "HSVtoRGB", hsv.H, hsv.S, hsv.V).ToArgb())
            Next
            Dim grey = Invoke(f, "RGBtoHSV", Color.FromArgb(128, 128, 128))
            ' A grey has equal channels, so hue and saturation are 0 and only V carries the level.
            Assert.Equal({0.0, 0.0, 128 / 255.0}, {grey.H, grey.S, grey.V})
            Dim black = Invoke(f, "RGBtoHSV", Color.Black)
            Assert.Equal({0.0, 0.0, 0.0}, {black.H, black.S, black.V})
            ' Hue 360 must land on red, the same as hue 0.
            Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb(), Invoke(f, "HSVtoRGB", 360.0, 1.0, 1.0).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub ParseHexReadsItsFormsAndRejectsTheRest()
        Using f As New Form1()
            For Each hexText In {"#567CE6", "567CE6", "567ce6", "0x567CE6", " #567ce6 "}
                Assert.Equal(Color.FromArgb(86, 124, 230).ToArgb(), Invoke(f, "ParseHex", hexText).ToArgb())
            Next
            Assert.Equal(Color.FromArgb(85, 204, 238).ToArgb(), Invoke(f, "ParseHex", "5CE").ToArgb())
            ' The rejects are empty text, five digits, seven digits, non-hex letters and an
            ' upper-case 0X prefix.
            For Each hexText In {"", "567CE", "#567CE6F", "GGGGGG", "0X567CE6"}
                Assert.ThrowsAny(Of Exception)(Sub() Invoke(f, "ParseHex", hexText))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub HarmonyRulesOffsetTheHueAndCountTheirColours()
        Using f As New Form1()
            Dim base = Color.FromArgb(86, 124, 230)
            ' For the base colour h is about 224.17, and every expected hue below is measured from
            ' it.
            Dim h As Double = Invoke(f, "RGBtoHSV", base).H
            Dim offsets As New Dictionary(Of String, Integer()) From {
                {"Complementary", {0, 180}}, {"Analogous", {330, 0, 30}}, {"Triadic", {0, 120, 240}},
                {"Split Complementary", {0, 150, 210}}, {"Tetradic (Rectangle)", {0, 60, 180, 240}}, {"Square", {0, 90, 180, 270}}}
            For Each rule In offsets
                Dim colours = CType(Invoke(f, "GetHarmonyColors", base, rule.Key), List(Of Color))
                Assert.Equal(rule.Value.Length, colours.Count)
                For i = 0 To colours.Count - 1
                    ' Adding 720 keeps the dividend positive, because VB's Mod takes the sign of
                    ' the dividend. A result just above 0 or just below 360 both mean within one
                    ' degree. For example, Analogous offset 330 with hue 194.17 gives
                    ' 194.17-224.17-330+720 = 360, which is 0 after Mod.
                    Dim miss = (Invoke(f, "RGBtoHSV", colours(i)).H - h - rule.Value(i) + 720) Mod 360
                    Assert.True(miss < 1 OrElse miss > 359, $"{rule.Key} colour {i}")
                Next
            Next
            ' These are the rules the combo lists that aren't hue offsets. Gradient yields no
            ' colours from a single base, and any rule not named here is expected to give 12.
            Dim counts As New Dictionary(Of String, Integer) From {
                {"Shades", 6}, {"Monochromatic", 6}, {"Material Design", 16}, {"Gradient", 0}}
            For Each name As String In CType(Field(f, "cmbHarmony"), ComboBox).Items
                If offsets.ContainsKey(name) Then Continue For
                Dim expected = If(counts.ContainsKey(name), counts(name), 12)
                ' The rule name is the failure message, so a wrong count says which rule broke.
                Assert.True(expected = Invoke(f, "GetHarmonyColors", base, name).Count, name)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub NearestKnownColourName()
        Using f As New Form1()
            ' 250,5,5 sits closest to Red's 255,0,0 among the known colours.
            Assert.Equal("Red", Invoke(f, "GetNearestKnownColor", Color.FromArgb(250, 5, 5)))
            ' Aqua and Cyan share one value; the first entry of the enum wins the tie.
            Assert.Equal("Aqua", Invoke(f, "GetNearestKnownColor", Color.FromArgb(0, 255, 255)))
        End Using
    End Sub
End Class

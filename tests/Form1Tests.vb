''' <summary>
''' Drives the real Form1 as a user does: the list box has the focus and forwards the letter keys.
''' The BASS stand-in writes what would sound to standard error, which each test reads.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Each window a test opens is kept here so that Dispose can close it, which lets the form stop
    ''' and free its streams between tests.
    ''' </summary>
    Private ReadOnly forms As New List(Of microjam.Form1)
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test starts reading from an
    ''' empty log.
    ''' </summary>
    Private ReadOnly played As New IO.StringWriter

    Public Sub New()
        ' The redirection is process-wide, so every play, freq, stop and free line the stub writes
        ' lands in this writer.
        Console.SetError(played)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each form As microjam.Form1 In forms
            form.Close()
        Next
    End Sub

    ''' <summary>Opens the window, selects a scale other than the first, toggles the named check boxes and types the keys.</summary>
    Private Function Play(ByVal scale As Integer, ByVal typed As String, ParamArray toggled() As String) As microjam.Form1
        Dim form As New microjam.Form1
        forms.Add(form)
        form.Show()
        Dim list As ListBox = form.Controls("ListBox1")
        ' Index 0 is already selected when the window opens, so it is set only for the other
        ' scales.
        If scale > 0 Then list.SelectedIndex = scale
        For Each name As String In toggled
            Dim box As CheckBox = form.Controls(name)
            ' This flips whatever state the box starts in, so a name given twice leaves the box
            ' unchanged.
            box.Checked = Not box.Checked
        Next
        Return Press(form, typed)
    End Function

    Private Shared Function Press(ByVal form As microjam.Form1, ByVal typed As String) As microjam.Form1
        ' OnKeyPress is protected on Control, so it is reached by reflection. Calling it on the
        ' list box raises its KeyPress handlers with no message loop and no real focus.
        Dim onKeyPress = GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each key As Char In typed
            ' Keys go one at a time in string order, so "aa" presses the same key twice.
            onKeyPress.Invoke(form.Controls("ListBox1"), {New KeyPressEventArgs(key)})
        Next
        Return form
    End Function

    Private Shared Function Shown(ByVal form As microjam.Form1, ByVal label As String) As String
        Return form.Controls(label).Text
    End Function

    <Fact>
    Public Sub StartOpensTheWindowWithThirteenScalesTheFirstSelected()
        Dim form As microjam.Form1 = Play(0, "")
        Dim list As ListBox = form.Controls("ListBox1")
        Assert.Equal("Ultratonal Music", form.Text)
        Assert.Equal(13, list.Items.Count)
        Assert.Equal(0, list.SelectedIndex)
    End Sub

    <Fact>
    Public Sub ChoosingAScaleSetsItsDegreesAndStartingOctave()
        Dim form As microjam.Form1 = Play(9, "ajk")
        Assert.Equal("1:1.831:2: original was 1.831:2:", Shown(form, "Label1"))
        Assert.Contains("PIANO56.wav 22050 Hz", played.ToString())
    End Sub

    <Fact>
    Public Sub KeysPlayTheSampleAndAKeyHeldAgainIsOnlyRetuned()
        Assert.Equal("1: original was ", Shown(Play(0, "a"), "Label1"))
        Assert.Contains("PIANO56.wav 11025 Hz", played.ToString())
        Assert.Equal("1:1.12:1.2: original was 1.12:1.2:", Shown(Play(0, "asd", "CheckBox5"), "Label1"))
        Dim before As Integer = Regex.Matches(played.ToString(), "play ").Count
        Play(0, "aa")
        ' The second "a" adds only one play line. The pattern below also needs the last line of
        ' output to be a freq line on the handle of that play.
        Assert.Equal(before + 1, Regex.Matches(played.ToString(), "play ").Count)
        Assert.Matches("play (\d+) .*\n(.*\n)*freq \1 11025 Hz\s*$", played.ToString())
        ' "[" plays at 197568 Hz, so its 2 s sample ends within half a second.
        Dim ended As microjam.Form1 = Play(0, "[")
        ' This takes the handle from the last play line, which is the stream that "[" just
        ' started.
        Dim first As String = Regex.Match(played.ToString(), "play (\d+) .* 197568 Hz\s*$").Groups(1).Value
        ' After 0.6 s the stub counts 0.6 × 197568 ≈ 118541 frames played, which is more than the
        ' half second the comment above allows. Its IsActive therefore reports the stream as
        ' stopped.
        Threading.Thread.Sleep(600)
        Press(ended, "[")
        ' The ended stream must be freed, and a new one set to 197568 Hz and played, in that order
        ' and at the very end of the output.
        Assert.Matches("free " & first & "\s+freq \d+ 197568 Hz\s+play \d+ .* 197568 Hz\s*$", played.ToString())
    End Sub

    <Fact>
    Public Sub TheHeldChordShowsItsRatiosToTheLowestThenTheOriginals()
        Assert.Equal("1:1.5:2: original was 1.5:2:", Shown(Play(0, "afh"), "Label1"))
    End Sub

    <Fact>
    Public Sub AvoidingDissonanceRaisesOnlyMarkedDegreesThatStandTooClose()
        Assert.Equal("1:1.12:1.22416: original was 1.12:1.22416:", Shown(Play(11, "asd", "CheckBox1", "CheckBox5"), "Label1"))
        ' 22050 × 1.22416 = 26992.728, which is shown to two places.
        Assert.Contains("26992.73 Hz", played.ToString())
        Assert.Equal("1:1.12:1.2: original was 1.12:1.2:", Shown(Play(0, "asd", "CheckBox1", "CheckBox5"), "Label1"))
    End Sub

    <Fact>
    Public Sub SmoothingDeclustersOnlyStackedSeconds()
        ' Both steps are narrower than 1.15 here (1.12, and 1.2 / 1.12 ≈ 1.071), so the three
        ' notes pass the clusterchord rule.
        Assert.Equal("1:...DECLUSTERED...1.12:1.2: original was 1.12:1.2:", Shown(Play(0, "asd"), "Label1"))
        Assert.DoesNotContain("DECLUSTERED", Shown(Play(0, "asg"), "Label1"))
        Assert.Equal("1:...DECLUSTERED...1.12:1.22416: original was 1.12:1.22416:", Shown(Play(11, "asd", "CheckBox1"), "Label1"))
    End Sub

    <Fact>
    Public Sub CorrectionsRetuneLowThirdsHighFifthsAndSixths()
        Assert.Equal("1:1.369306: original was 1.3646:", Shown(Play(8, "dh", "CheckBox3"), "Label1"))
        Assert.Equal("1:1.5066: original was 1.514171:", Shown(Play(5, "sg", "CheckBox2"), "Label1"))
        Assert.Equal("1:1.608: original was 1.634821:", Shown(Play(9, "sj", "CheckBox4"), "Label1"))
        ' This counts freq lines whose next line is not a play line, which means a sounding stream
        ' was retuned. That gives one for each of the three corrections above.
        Assert.Equal(3, Regex.Matches(played.ToString(), "freq \d+ .*\n(?!play)").Count)
        Assert.Equal("1:1.5: original was 1.5:", Shown(Play(0, "af", "CheckBox2"), "Label1"))
    End Sub

    <Fact>
    Public Sub EqualBeatingShowsWhenBothPairsBeatAlike()
        ' For 1, 1.5 and 2 the two beat rates are each 0.5 times the base, giving a ratio of 1.
        ' For "asd" the ratio is 0.12 / 0.08 = 1.5.
        Assert.Equal("Equal beating", Shown(Play(0, "afh"), "Label2"))
        Assert.Equal("", Shown(Play(0, "asd"), "Label2"))
        Assert.Equal("", Shown(Play(0, "afh", "CheckBox6"), "Label2"))
    End Sub

    <Fact>
    Public Sub ClosingStopsAndFreesEveryStream()
        Play(0, "afh").Close()
        Dim streams As MatchCollection = Regex.Matches(played.ToString(), "play (\d+)")
        ' There are three keys and so three streams, and each must later show both a stop line and
        ' a free line.
        Assert.Equal(3, streams.Count)
        For Each handle As Match In streams
            Assert.Contains("stop " & handle.Groups(1).Value & Environment.NewLine, played.ToString())
            Assert.Contains("free " & handle.Groups(1).Value & Environment.NewLine, played.ToString())
        Next
    End Sub

    <Fact>
    Public Sub WithoutTheSampleNothingPlaysAndTheWindowStaysUsable()
        Dim folder As String = Environment.CurrentDirectory
        ' From the temp folder the sample file is not found, so the stub's StreamCreateFile
        ' returns 0 and no play line is written.
        Environment.CurrentDirectory = IO.Path.GetTempPath()
        Try
            Assert.Equal(" original was ", Shown(Play(0, "a"), "Label1"))
        Finally
            Environment.CurrentDirectory = folder
        End Try
        Assert.DoesNotContain("play", played.ToString())
    End Sub
End Class

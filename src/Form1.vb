' Turns key presses into pitched playback of one wave sample through the BASS library, then
' retunes the notes that are still sounding. Form1_KeyPress maps the key to a ratio from the
' selected scale and passes playsound to the streamthread helper, which starts or retunes that
' key's stream at ratio × 44100 samples per second. It then waits for the done flag and calls
' realign. realign collects the active streams in key order and adjusts their ratios through the
' checkbox-enabled passes. It writes changed rates back to BASS and shows new and original ratios
' in Label1.
Imports Un4seen.Bass
Public Class Form1
    Private bassgo As Boolean = False
    Public Structure param
        Dim name As String
        Dim done As Boolean
    End Structure
    Public Structure notestruct
        Dim orignotes As Single
        Dim notes As Single
        Dim stream As Integer
        Dim negative As Boolean
        Dim bent As Boolean
    End Structure
    ''' <summary>
    ''' One slot per key position in notekeys; only slots 0 to 21 are ever filled. A slot keeps its
    ''' stream handle across presses, so a key still sounding is retuned rather than restarted.
    ''' </summary>
    Dim sfile(60) As soundfile

    Structure soundfile
        Dim name As String
        Dim ratio As Single
        Dim stream As Integer
        Dim active As Boolean
        Dim done As Boolean
    End Structure

    Dim s As New streamthread
    'baby scale
    Dim notekeys() As String = {"a", "s", "d", "f", "g", "h", "j", "k", "l", ";", "'", "q", "w", "e", "r", "t", "y", "u", "i", "o", "p", "["}
    ''' <summary>
    ''' Scale the keys currently use, as frequency ratios; starts equal to babyscale1 and is
    ''' replaced by the list box handler. Negative entries mark notes that realign's dissonance pass
    ''' may push away from the note below; playback uses the absolute value.
    ''' </summary>
    Dim scalem() As Single = {1, 1.12, 1.2, 1.5, 1.673}
    Dim babyscale1() As Single = {1, 1.12, 1.2, 1.5, 1.673}
    Dim babyscale2() As Single = {1, 1.12, 1.338, 1.5, 1.673}
    Dim babyscale3() As Single = {1, 1.12, 1.338, 1.5, 1.793}
    Dim babyscale4() As Single = {1, 1.2, 1.338, 1.5, 1.793}
    Dim babyscale5() As Single = {1, 1.226, 1.338, 1.5, 1.793}
    Dim babyscale6() As Single = {1, 1.20528, 1.338, 1.5, 1.825}
    Dim babyscale7() As Single = {1, 1.226, 1.338, 1.5, 1.831}
    Dim arabscale() As Single = {1, 1.12, 1.226, 1.338, 1.5, 1.673, 1.831}
    Dim hybridscale() As Single = {1, 1.12, 1.226, 1.338, 1.5, 1.673, 1.793}
    Dim warpeddiatonicscale() As Single = {1, 1.114, -1.173, 1.34, 1.493, 1.674, -1.778}
    Dim dimension() As Single = {1, 1.12, -1.2, 1.338, 1.5, 1.673, -1.793}
    Dim cantonesescale() As Single = {-1, 1.145, 1.272, 1.4264, 1.594, 1.7844, 1.9044}
    Dim dimensionECT3() As Single = {1, 1.0516, 1.12, -1.2, 1.338, 1.434, 1.5, 1.5939, 1.673, -1.792, 1.868}
    ''' <summary>
    ''' Ratio of the first key; 0.25 for the five-tone scales and 0.5 for the longer ones.
    ''' </summary>
    Dim startoctave As Single = 0.25
    Dim scaleindex As Integer
    Dim streamindex As Integer
    Dim octave As Single


    ''' <summary>
    ''' file is late-bound and passed ByRef, so the stream handle and done flag are written back to
    ''' the caller's soundfile. Setting done last is what ends the polling loop in Form1_KeyPress.
    ''' </summary>
    Public Sub playsound(ByRef file)
        '-- if file has finished playing, then stop and free it
        If Not file.Stream = Nothing And Bass.BASS_ChannelIsActive(file.stream) = BASSActive.BASS_ACTIVE_STOPPED Then
            Bass.BASS_ChannelStop(file.stream)
            Bass.BASS_StreamFree(file.stream)
            file.stream = Nothing
        End If

        If Not file.Stream = Nothing And Bass.BASS_ChannelIsActive(file.stream) Then
            'Uh, oh. Keyboard jamming! We're going to either have to resort to midi.. or to C++... 
            'to get concurrency.. unless we use mouse events.
            Bass.BASS_ChannelSetAttribute(file.Stream, BASSAttribute.BASS_ATTRIB_FREQ, (Math.Abs(file.ratio)) * 44100.0)
        ElseIf Not Bass.BASS_ChannelIsActive(file.stream) Or file.stream = Nothing Then
            '-- if not playing, then load the file and play 
            file.stream = Bass.BASS_StreamCreateFile(file.name, 0, 0, 0)
            ' Sample rate sets pitch: a ratio of 0.25 plays at 11025 samples per second, a quarter
            ' of the speed of ratio 1.
            Bass.BASS_ChannelSetAttribute(file.Stream, BASSAttribute.BASS_ATTRIB_FREQ, (Math.Abs(file.ratio)) * 44100.0)
            Bass.BASS_ChannelPlay(file.Stream, False)
        End If
        file.done = True
    End Sub
    Private Sub initbass()
        ' Device -1 is the default output, opened at 44100 Hz; bassgo becomes True only if this
        ' succeeds.
        If (Bass.BASS_Init(-1, 44100, BASSInit.BASS_DEVICE_DEFAULT, IntPtr.Zero)) Then
            bassgo = True
        End If
    End Sub
    Private Sub killbass(ByVal st)
        Bass.BASS_StreamFree(st.Stream)
        Bass.BASS_Free()
    End Sub
    Private Sub Form1_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Stops output and frees every nonzero stream before BASS_Free releases the library.
        Bass.BASS_Stop()
        For fileindex As Integer = 0 To sfile.Length - 1
            If sfile(fileindex).stream Then
                Bass.BASS_StreamFree(sfile(fileindex).stream)
            End If
        Next fileindex
        Bass.BASS_Free()
    End Sub
    Private Sub realign()
        Dim firstnote As Single = 0
        Dim currentnote As Single = 0
        Dim i As Integer
        Dim hightone As Single
        Dim hightwo As Single
        Dim hightre As Single
        Dim highest As Single
        Dim lowest As Single
        Dim fixit As Single
        Dim cc As clusterchord
        Dim displaystring As String
        Dim notes() As notestruct
        Dim actualoriginit As Single = 0
        displaystring = ""
        Dim highindex As Integer = 0
        Dim becomeorig As Boolean = False
        cc = New clusterchord
        highest = -1
        lowest = 1.00000E+15
        Dim eb As equalbeating
        eb = New equalbeating
        ' 129 slots, more than the 22 key positions, so the passes below never run past the array.
        ReDim notes(128)
        Label1.Text = ""
        For fileindex As Integer = 0 To sfile.Length - 1
            sfile(fileindex).active = False
            ' BASS_ACTIVE_STOPPED is zero, so a note counts as active when it has a stream that is
            ' playing, stalled or paused.
            If Not sfile(fileindex).stream = Nothing AndAlso Not (Bass.BASS_ChannelIsActive(sfile(fileindex).stream)) = Nothing Then sfile(fileindex).active = True
        Next fileindex

        For fileindex As Integer = 0 To sfile.Length - 1
            ' A negative ratio is made positive only while it is copied, and the note is flagged
            ' negative. The sign is restored at the bottom of the loop, so the next key press
            ' still sees the marker.
            If sfile(fileindex).ratio < 0 Then
                sfile(fileindex).ratio = -sfile(fileindex).ratio
                becomeorig = True
            End If
            If (sfile(fileindex).active = True) Then
                notes(highindex).bent = False
                ' The first active note becomes the reference that displayed ratios are divided
                ' by. It is collected without its stream, and the write-back loop starts at index
                ' 1, so it is never retuned.
                If (firstnote = 0) Then
                    firstnote = sfile(fileindex).ratio
                    actualoriginit = firstnote
                    displaystring = "1:"
                    notes(highindex).notes = sfile(fileindex).ratio
                    notes(highindex).orignotes = sfile(fileindex).ratio
                    highindex += 1
                Else
                    notes(highindex).notes = sfile(fileindex).ratio
                    notes(highindex).stream = sfile(fileindex).stream
                    notes(highindex).orignotes = sfile(fileindex).ratio
                    notes(highindex).negative = becomeorig
                    highindex += 1
                End If
            End If
            If (becomeorig) Then
                sfile(fileindex).ratio = -sfile(fileindex).ratio
                becomeorig = False
            End If
        Next fileindex

        i = 0
        ' Marks the slot after the last collected note.
        notes(highindex).notes = -1
        'dissonance algo
        Do While i < highindex - 1
            ' Notes are in key order, so neighbours ascend in pitch. If the upper one came from a
            ' negative scale entry and lies less than 1.09 above the lower, it is raised to
            ' exactly 1.093 times it. For example, 1.0 and 1.05 becomes 1.0 and 1.093. It is
            ' marked bent so the write-back happens even though orignotes is updated to match.
            If (CheckBox1.Checked = True) AndAlso (notes(i + 1).notes / notes(i).notes < 1.09 AndAlso notes(i + 1).negative) Then
                notes(i + 1).notes = notes(i).notes * 1.093
                notes(i + 1).orignotes = notes(i + 1).notes
                notes(i + 1).bent = True
            End If
            i += 1
        Loop

        Label2.Text = ""


        'Smooth cluster algo
        If CheckBox5.Checked = True Then
            ' highest and lowest are reset only here, not per triple, so they carry extremes
            ' across every triple that cc.check accepts.
            lowest = 1.00000E+15
            highest = -1
            i = 0
            Do While i < highindex - 2
                If cc.check(notes(i).notes, notes(i + 1).notes, notes(i + 2).notes) Then
                    hightone = notes(i).orignotes / notes(i).notes
                    hightwo = notes(i + 1).orignotes / notes(i + 1).notes
                    hightre = notes(i + 2).orignotes / notes(i + 2).notes
                    If hightone > highest Then highest = hightone
                    If hightwo > highest Then highest = hightwo
                    If hightre > highest Then highest = hightre
                    If hightone < lowest Then lowest = hightone
                    If hightwo < lowest Then lowest = hightwo
                    If hightre < lowest Then lowest = hightre
                    ' Each note in the triple is scaled by the product of the largest and smallest
                    ' original/current factors. The move is kept only if cc.flip gives under
                    ' 1.0075 for all three notes; otherwise all three return to their original
                    ' ratios.
                    fixit = highest * lowest
                    notes(i).notes *= fixit ^ 1
                    notes(i + 1).notes *= fixit ^ 1
                    notes(i + 2).notes *= fixit ^ 1
                    If (cc.flip(notes(i).orignotes, notes(i).notes) < 1.0075) And (cc.flip(notes(i + 1).orignotes, notes(i + 1).notes) < 1.0075) And (cc.flip(notes(i + 2).orignotes, notes(i + 2).notes) < 1.0075) Then
                        displaystring = displaystring & "...DECLUSTERED..."
                        ' When the triple starts at the reference note, firstnote moves with it so
                        ' displayed ratios stay relative to the moved reference.
                        If i = 0 Then firstnote *= fixit
                    Else
                        notes(i).notes = notes(i).orignotes
                        notes(i + 1).notes = notes(i + 1).orignotes
                        notes(i + 2).notes = notes(i + 2).orignotes
                    End If
                End If
                i += 1
            Loop
        End If

        ' Each note k in turn becomes the reference for itself and every higher note. Ratios
        ' inside a checkbox's window are snapped to a fixed value. Snapping is in place, so later
        ' references see already-adjusted notes. Within each pair, CheckBox3 and CheckBox4 run on
        ' the j = 1 pass before CheckBox2 on j = 2.
        For k As Integer = 0 To highindex - 2
            i = k
            currentnote = notes(k).notes
            Do While i < highindex
                For j As Integer = 1 To 2
                    If (CheckBox3.Checked = True And j = 1) Then
                        ' Window about 1.26875 to 1.2857: a ratio of 1.27 becomes 1.28008. The
                        ' result stays below 9/7, so the next test does not fire again.
                        If (notes(i).notes / currentnote < 9 / 7 And notes(i).notes / currentnote > 1.2687499999999998) Then
                            notes(i).notes = currentnote * 1.2800819252432156
                        End If
                        If ((notes(i).notes / currentnote) > 9 / 7 And (notes(i).notes / currentnote) < 1.31) Then
                            notes(i).notes = currentnote * 1.3333
                        End If
                        ' Window 1.36 up to 1.38: 1.365 becomes 1.3693062.
                        If (notes(i).notes / currentnote >= 68 / 50 And (notes(i).notes / currentnote) < 69 / 50) Then
                            notes(i).notes = currentnote * 1.3693062
                        End If
                    End If

                    If (CheckBox2.Checked = True And j = 2) Then
                        ' Just above 3/2, up to about 1.54015: 1.52 becomes 1.5066. The next
                        ' window takes 1.55 to 1.56239.
                        If (notes(i).notes / currentnote > 3 / 2 And (notes(i).notes / currentnote) < 1.5401534653465347) Then
                            notes(i).notes = currentnote * 1.5066
                        End If
                        If (notes(i).notes / currentnote > 1.5401534653465347 And (notes(i).notes / currentnote) < 1.5714) Then
                            notes(i).notes = currentnote * 1.56239442
                        End If
                        ' Just below the target, between 1.475 and about 1.49343, a ratio is
                        ' raised to that upper bound.
                        If (notes(i).notes / currentnote < 1.4934289127837514 And (notes(i).notes / currentnote) > 59 / 40) Then
                            notes(i).notes = currentnote * 1.4934289127837514
                        End If
                    End If

                    If (CheckBox4.Checked = True And j = 1) Then
                        ' 1.62 to 1.64 snaps to 1.608, and 1.74 to 1.76 snaps to 1.75.
                        If (notes(i).notes / currentnote > 81 / 50 And (notes(i).notes / currentnote) < 41 / 25) Then
                            notes(i).notes = currentnote * 1.608
                        End If
                        If (notes(i).notes / currentnote > 87 / 50 And (notes(i).notes / currentnote) < 44 / 25) Then
                            notes(i).notes = currentnote * 1.75
                        End If
                    End If
                Next
                i += 1
            Loop
        Next

        'Equal beating algo
        If CheckBox6.Checked = True Then
            i = 0
            Dim compnumber As Single
            Do While i < highindex - 2
                ' Set to 1.005 before every call. Label2 was cleared above, so it reads "Equal
                ' beating" only if some triple in this call passed eb.equalbeat.
                compnumber = 1.005
                If eb.equalbeat(notes(i).notes, notes(i + 1).notes, notes(i + 2).notes, compnumber) Then
                    Label2.Text = "Equal beating"
                End If
                i += 1
            Loop
        End If

        i = 1
        Do While (i < highindex)
            ' Label1 builds as "1:" followed by each ratio to the reference. For example, notes
            ' 0.25 and 0.3 give "1:1.2:" and, after the originals, " original was 1.2:".
            displaystring = displaystring & (notes(i).notes / firstnote).ToString & ":"
            ' Only notes whose ratio a pass changed, or that were bent, get a new sample rate; the
            ' others keep the rate playsound gave them.
            If Not (notes(i).notes = notes(i).orignotes) Or (notes(i).bent) Then

                ' A ratio of 1 plays the sample at 44100 Hz.
                Bass.BASS_ChannelSetAttribute(notes(i).stream, BASSAttribute.BASS_ATTRIB_FREQ, notes(i).notes * 44100.0)
            End If
            i += 1
        Loop
        i = 1
        displaystring = displaystring & " original was "
        For j As Integer = 1 To highindex - 1
            displaystring = displaystring & (notes(i).orignotes / actualoriginit).ToString & ":"
            i += 1
        Next
        Label1.Text = displaystring

    End Sub
    Private Sub Form1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Counters restart on every press and walk the whole key list, so a key's ratio depends
        ' only on its position. With a five-entry scale and start 0.25, "a" is 0.25, "h" (position
        ' 5) wraps to octave 0.5 giving 0.5, and "j" gives 1.12 × 0.5 = 0.56.
        scaleindex = 0
        streamindex = 0
        octave = startoctave
        Dim j As Integer
        Dim found As Boolean = False
        For Each b As Char In notekeys
            If e.KeyChar = b Then
                sfile(streamindex).name = "PIANO56.wav"
                sfile(streamindex).ratio = scalem(scaleindex) * octave
                sfile(streamindex).done = False
                j = streamindex
                found = True

                s.callthis(AddressOf playsound, "sound1", sfile(streamindex))
            End If
            scaleindex += 1
            streamindex += 1
            ' The octave doubles each time the scale wraps, so seven-entry scales double every
            ' seven keys and the eleven-entry scale every eleven.
            If scaleindex >= scalem.Length Then
                octave = octave * 2
                scaleindex = 0
            End If
        Next
        If found Then
            ' Polls every 10 ms until playsound has marked the slot done, so realign sees the new
            ' or retuned stream.
            Do Until sfile(j).done
                System.Threading.Thread.Sleep(10)
            Loop
        End If
        realign()
    End Sub
   
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ListBox1.Items.Add(" Baby scale 1")
        ListBox1.Items.Add(" Baby scale 2")
        ListBox1.Items.Add(" Baby scale 3")
        ListBox1.Items.Add(" Baby scale 4")
        ListBox1.Items.Add(" Baby scale 5 advanced")
        ListBox1.Items.Add(" Baby scale 6 advanced")
        ListBox1.Items.Add(" Baby scale 7 advanced")
        ListBox1.Items.Add(" Warped diatonic scale")
        ListBox1.Items.Add(" Hybrid scale")
        ListBox1.Items.Add(" Arab scale")
        ListBox1.Items.Add(" Cantonese scale")
        ListBox1.Items.Add(" Dimension 9-tone scale")
        ListBox1.Items.Add(" Dimension ECT 12-tone scale")
        ' SelectedIndex starts at -1, so this selects the first entry. That fires the selection
        ' handler and sets scalem and startoctave before BASS is initialised.
        ListBox1.SelectedIndex = ListBox1.SelectedIndex + 1

        initbass()
    End Sub

  
    Private Sub ListBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ListBox1.KeyPress
        ' Forwards keys so notes still play while the list box has focus.
        Form1_KeyPress(sender, e)
    End Sub
    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedValueChanged
        ' Each test compares the exact item text, including its leading space. Scales not listed
        ' with 0.5 keep the 0.25 start set here.
        startoctave = 0.25
        If ListBox1.Text = " Baby scale 1" Then scalem = babyscale1
        If ListBox1.Text = " Baby scale 2" Then scalem = babyscale2
        If ListBox1.Text = " Baby scale 3" Then scalem = babyscale3
        If ListBox1.Text = " Baby scale 4" Then scalem = babyscale4
        If ListBox1.Text = " Baby scale 5 advanced" Then scalem = babyscale5
        If ListBox1.Text = " Baby scale 6 advanced" Then scalem = babyscale6
        If ListBox1.Text = " Baby scale 7 advanced" Then scalem = babyscale7
        If ListBox1.Text = " Arab scale" Then
            scalem = arabscale
            startoctave = 0.5
        End If
        If ListBox1.Text = " Hybrid scale" Then
            scalem = hybridscale
            startoctave = 0.5
        End If
        If ListBox1.Text = " Warped diatonic scale" Then
            scalem = warpeddiatonicscale
            startoctave = 0.5
        End If
        'Cantonese scale: 
        If ListBox1.Text = " Cantonese scale" Then
            scalem = cantonesescale
            startoctave = 0.5
        End If
        'Dimension 9 tone scale
        If InStr(ListBox1.Text, "Dimension 9") > 0 Then
            scalem = dimension
            startoctave = 0.5
        End If
        If InStr(ListBox1.Text, "Dimension ECT") > 0 Then
            scalem = dimensionECT3
            startoctave = 0.5
        End If
    End Sub
End Class

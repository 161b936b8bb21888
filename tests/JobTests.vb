' The jobs share pcscd, the reader and the screen, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>One test for each job of the station, then the rules that programming rests on.</summary>
Public Class JobTests
    ''' <summary>
    ''' The xdotool searches in Launch and ClickAt find the station window by the exact title
    ''' checked here, and typed scans land in whichever control holds focus, so both must hold for
    ''' the other tests.
    ''' </summary>
    <Fact>
    Public Sub StartOpensWindowWithFirstReaderAndFocusInYellowField()
        Using form = Open()
            Assert.Equal("NFC Programming", form.Text)
            Assert.Equal(Reader, Find(Of ComboBox)(form, "cbReader").SelectedItem)
            Assert.Same(Find(Of TextBox)(form, "BTData"), form.ActiveControl)
        End Using
    End Sub

    <Fact>
    Public Sub StartWithoutPcscServiceShowsItsMessageInRed()
        ' With pcscd stopped, making a context fails with the service-not-running code, so the
        ' form opens with that text as its only log line.
        StopPcscd()
        Try
            Using form = Open()
                Dim message = GetScardErrMsg(&H8010001D)
                Assert.Equal({message}, Log(form))
                ' Colours are compared by ToArgb because a named Color such as Color.Red does not
                ' equal the unnamed colour read back from the selection, even when the two have
                ' the same value.
                Assert.Equal(Color.Red.ToArgb(), ColorOf(form, message).ToArgb())
                Assert.True(form.Visible)
            End Using
        Finally
            ' Restarting in Finally, and waiting until a context can be made, keeps pcscd up for
            ' the tests that follow even when an assert fails.
            StartPcscd()
        End Try
    End Sub

    <Fact>
    Public Sub ScanProgramsTagAndPasses()
        Using New Tag()
            Dim program = Launch()
            ' xdotool types the address into the focused field of the separate station process, 50
            ' ms per key, as a barcode scanner would.
            Xdo("type --delay 50 001F20A1B2C3")
            ' Exit code 2 marks a passed tag; the other tests expect 3 for a failure and 0 for a
            ' plain quit.
            Assert.Equal(2, ExitCode(program))
            Dim pages = ReadTag()
            ' The address bytes 00 1F 20 A1 B2 C3 reach the tag in reverse order: C3 B2 A1 20 fill
            ' page 0F, and 1F 00 start page 10.
            Assert.Equal("C3 B2 A1 20", Page(pages, &HF))
            Assert.Equal("1F 00 16 09", Page(pages, &H10))
        End Using
    End Sub

    <Fact>
    Public Sub ScanWithoutTagShowsConnectFailureAndStaysOpen()
        ' With a tag, this form would program it and end the test run.
        Assert.False(CardPresent(), "a tag is on the reader")
        Using form = Open()
            Find(Of TextBox)(form, "BTData").Text = "001F20A1B2C3"
            Application.DoEvents()
            ' With no card on the reader, the connect fails with the no-card code, so its text
            ' must appear in red while the form stays open.
            Dim message = GetScardErrMsg(&H8010000C)
            Assert.Contains(message, Log(form))
            Assert.Equal(Color.Red.ToArgb(), ColorOf(form, message).ToArgb())
            Assert.True(form.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ProgramButtonWritesItsOwnRecordOnceTheTagIsThere()
        ' Offset opens a form in this process, so the button's position is measured before the
        ' station is launched.
        Dim button = Offset("BTN_start")
        Dim program = Launch()
        Xdo("type --delay 50 001F20A1B2C3")
        Thread.Sleep(1000)
        ' With no tag, the scan cannot finish, so the station must still be running after a
        ' second; the tag arrives only after this check.
        Assert.False(program.HasExited)
        Using New Tag()
            ClickAt(button)
            Assert.Equal(2, ExitCode(program))
            Dim pages = ReadTag()
            Assert.Equal("C3 B2 A1 20", Page(pages, &HF))
            ' Each page takes 12 characters in the dump, so &H14 * 12 starts page 14, and 35
            ' characters cover pages 14 to 16 without the last space.
            Assert.Equal("6D 20 43 43 33 30 30 30 65 00 00 00", pages.Substring(&H14 * 12, 35))
        End Using
    End Sub

    <Theory>
    <InlineData("001F20A1B2")>
    <InlineData("001F20A1B2CG")>
    Public Sub AddressThatIsNotTwelveHexDigitsIsRefusedBeforeAnyWrite(address As String)
        Using tag As New Tag(), form = Open()
            Dim field = Find(Of TextBox)(form, "BTData")
            Dim shown As String = Nothing
            ' The message box is modal and blocks Click; this timer ticks inside the box's loop,
            ' copies the box's private string fields through reflection and closes it, so Click
            ' returns.
            Using timer As New System.Windows.Forms.Timer() With {.Interval = 200}
                AddHandler timer.Tick, Sub()
                                           Dim box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(open) open IsNot form)
                                           If box Is Nothing Then Return
                                           shown = String.Join("|", box.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(box)))
                                           box.Close()
                                       End Sub
                timer.Start()
                ' Twelve characters already start the scan handler, as a scanner's would.
                field.Text = address
                Click(form, "BTN_start")
            End Using
            Assert.Contains("please Input Correct BT Address:XXXXXXXXXXXX", shown)
            Assert.Equal("", field.Text)
            Assert.Equal("00 00 00 00", Page(ReadTag(), 4))
        End Using
    End Sub

    <Fact>
    Public Sub MpModeDisablesManualControls()
        Using form = Open()
            ' Switching to the other mode first makes the asserts see the effect of the click on
            ' MP mode itself, whatever mode the form opens in.
            Menu(form, "Debug mode")
            Menu(form, "MP mode")
            For Each name In {"cbReader", "mMsg", "bInit", "bReset", "bConnect", "bBinRead", "bBinUpd"}
                Assert.False(Find(Of Control)(form, name).Enabled, name)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub DebugModeEnablesManualControls()
        Using form = Open()
            Menu(form, "MP mode")
            Menu(form, "Debug mode")
            For Each name In {"tBinBlk", "tBinLen", "cbReader", "mMsg", "bInit", "bReset", "bConnect", "bBinRead"}
                Assert.True(Find(Of Control)(form, name).Enabled, name)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub InitializeFillsReaderListAgain()
        Using form = Open()
            Menu(form, "Debug mode")
            Dim readers = Find(Of ComboBox)(form, "cbReader")
            ' Emptying the list first shows that the selected reader comes from a fresh listing,
            ' not the one made at start.
            readers.Items.Clear()
            Click(form, "bInit")
            Assert.Equal(Reader, readers.SelectedItem)
            Assert.False(Find(Of Button)(form, "bInit").Enabled)
            Assert.True(Find(Of Button)(form, "bConnect").Enabled)
            Assert.True(Find(Of Button)(form, "bClear").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ConnectReportsReaderInGreen()
        Using tag As New Tag(), form = Open()
            ' Reset turns the block functions off; Initialize makes a context again.
            Menu(form, "Debug mode")
            ShowAdvancedTab(form)
            Click(form, "bReset")
            Click(form, "bInit")
            Click(form, "bConnect")
            Assert.Equal(Color.Green.ToArgb(), ColorOf(form, "Successful connection to " & Reader).ToArgb())
            Assert.True(Find(Of GroupBox)(form, "gbBinOps").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ReadBlockLogsEightReadsOfSixteenBytes()
        Using tag As New Tag(), form = Open()
            Menu(form, "Debug mode")
            ShowAdvancedTab(form)
            Click(form, "bConnect")
            Find(Of RichTextBox)(form, "mMsg").Clear()
            Click(form, "bBinRead")
            Dim expected = Enumerable.Range(0, 8).SelectMany(Function(read) {"<FF B0 00 " & Hex(read * 4).PadLeft(2, "0"c) & " 10 ", ">" & String.Concat(Enumerable.Repeat("00 ", 16)) & "90 00 "})
            Assert.Equal(expected, Log(form))
        End Using
    End Sub

    <Fact>
    Public Sub ClearEmptiesLog()
        Using form = Open()
            Find(Of RichTextBox)(form, "mMsg").Text = "old"
            ShowAdvancedTab(form)
            Click(form, "bClear")
            ' Log drops empty lines, so an emptied box gives an empty array.
            Assert.Empty(Log(form))
        End Using
    End Sub

    <Fact>
    Public Sub ResetReleasesAndReturnsToReady()
        Using form = Open()
            Menu(form, "Debug mode")
            ShowAdvancedTab(form)
            Click(form, "bReset")
            Assert.Equal({"Program ready"}, Log(form))
            Assert.Equal(Color.Green.ToArgb(), ColorOf(form, "Program ready").ToArgb())
            Assert.True(Find(Of Button)(form, "bInit").Enabled)
            Assert.False(Find(Of Button)(form, "bConnect").Enabled)
            Assert.False(Find(Of Button)(form, "bClear").Enabled)
            Assert.False(Find(Of GroupBox)(form, "gbBinOps").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub QuitEndsProcess()
        ' Both offsets are taken with tab 1 shown; the tab header is clicked first so that bQuit
        ' is visible when it is clicked.
        Dim advanced = Offset("TabControl1", 1)
        Dim quit = Offset("bQuit", 1)
        Dim program = Launch()
        ClickAt(advanced)
        ClickAt(quit)
        Assert.Equal(0, ExitCode(program))
    End Sub

    <Fact>
    Public Sub LengthFieldSetsMostCharactersOfYellowField()
        Using form = Open()
            Menu(form, "Debug mode")
            Dim length = Find(Of TextBox)(form, "tBinLen")
            length.Text = "12"
            Assert.Equal(12, Find(Of TextBox)(form, "BTData").MaxLength)
            ' A length that is not a number leaves the limit at its last value, 12.
            length.Text = "x"
            Assert.Equal(12, Find(Of TextBox)(form, "BTData").MaxLength)
        End Using
    End Sub

    <Fact>
    Public Sub AddressNotStartingWith001F20Fails()
        Using New Tag()
            Dim program = Launch()
            ' This address does not start with 001F20, so the station must fail the scan with code
            ' 3.
            Xdo("type --delay 50 112233445566")
            Assert.Equal(3, ExitCode(program))
        End Using
    End Sub

    ' A tag of pages 00 to 1A refuses the last write, to page 1B; one with page 08 locked refuses
    ' an earlier write.
    <Theory>
    <InlineData("27")>
    <InlineData("45 8")>
    Public Sub FailedWriteFailsWithoutReadBack(tagArguments As String)
        Using New Tag(tagArguments)
            Dim program = Launch()
            Xdo("type --delay 50 001F20A1B2C3")
            Assert.Equal(3, ExitCode(program))
        End Using
    End Sub
End Class

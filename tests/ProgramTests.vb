''' <summary>
''' Drives the real main window from xUnit tests: compile writes a rule file to a fresh folder,
''' types its path, presses a button and reads back the .csv table. The expected tables give a row
''' for each state and input whose first matching rule moves to another state, with undefined names
''' written as -1. Both buttons give the same rows and differ only in header names.
''' </summary>
Public Class ProgramTests

    ''' <summary>
    ''' Two bits make inputs 0 to 3, with OPEN as bit 0, so CLOSED leaves on inputs 1 and 3 and
    ''' OPENED on 0 and 2. The reader must accept the leading # line and the tab before the second
    ''' rule.
    ''' </summary>
    Private Const DOOR As String = "# a door" & vbLf & "$NAME: door" & vbLf & "$IDX: 7" & vbLf &
        "$N_STATES: 2" & vbLf & "$N_BITS: 2" & vbLf & "$BIT: 0: OPEN" & vbLf & "$BIT: 1: LOCK" & vbLf &
        "$STATE: 0: CLOSED" & vbLf & "$STATE: 1: OPENED" & vbLf & "$EVENT: 0: BEEP" & vbLf & "$RULES" & vbLf &
        "CLOSED: OPEN: OPENED: BEEP" & vbLf & vbTab & "OPENED: NOT OPEN: CLOSED: BEEP" & vbLf & "$DO" & vbLf

    Private Shared ReadOnly Property main_form As FrmMain
        Get
            Return Global.ZalnoLia.My.MyProject.Forms.FrmMain
        End Get
    End Property

    ''' <summary>
    ''' Types the rule file's path into the main window and presses one of its buttons, as a user
    ''' does; returns the lines of the .csv written beside the rule file.
    ''' </summary>
    Private Shared Function compile(ByVal sz_rules As String, ByVal b_transitions As Boolean) As String()
        ' A new folder per call keeps one test's machine.csv from being read by another.
        Dim sz_dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(sz_dir)
        File.WriteAllText(Path.Combine(sz_dir, "machine.rul"), sz_rules)
        ' Show runs Load, which writes the proposed path into TxtRuleFile, so the test path is
        ' typed only after it.
        main_form.Show()
        main_form.TxtRuleFile.Text = Path.Combine(sz_dir, "machine.rul")
        If b_transitions Then main_form.BtnTransitions.PerformClick() Else main_form.BtnInputs.PerformClick()
        main_form.Close()
        Return File.ReadAllLines(Path.Combine(sz_dir, "machine.csv"))
    End Function

    <Fact>
    Public Sub The_start_shows_the_shipped_messages_and_the_proposed_path()
        Dim sz_messages() As String = File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Message_ITA.txt"))
        main_form.Show()

        Assert.Equal(sz_messages(0), main_form.Text)
        Assert.Equal(sz_messages(3), main_form.BtnTransitions.Text)
        Assert.Equal("./default.rul", main_form.TxtRuleFile.Text)
        main_form.Close()
    End Sub

    <Fact>
    Public Sub A_message_file_gives_line_n_as_message_n()
        Dim sz_file As String = Path.GetTempFileName()
        File.WriteAllText(sz_file, "zero" & vbLf & "uno" & vbLf & "due" & vbLf)

        Dim messages As New FileMessage(sz_file)
        Assert.Equal("zero", messages(0))
        Assert.Equal("due", messages(2))
    End Sub

    <Fact>
    Public Sub The_inputs_button_writes_the_inputs_table()
        Assert.Equal({"index;state;input;event;next_state", "7;0;1;0;1", "7;0;3;0;1", "7;1;0;0;0", "7;1;2;0;0"},
                     compile(DOOR, False))
    End Sub

    <Fact>
    Public Sub The_transitions_button_writes_the_transitions_table()
        Assert.Equal({"index;from_state;input;event;to_state", "7;0;1;0;1", "7;0;3;0;1", "7;1;0;0;0", "7;1;2;0;0"},
                     compile(DOOR, True))
    End Sub

    ''' <summary>
    ''' Bits A (bit 0) and NOTB (bit 1, not negated: NOT needs its space). In S0 the first rule
    ''' wins over the second; in S1 the rule that stays there ends the search before the ALL_STATES
    ''' rules; NOPE and GONE are not defined. Both buttons write the same rows.
    ''' </summary>
    <Fact>
    Public Sub The_rules_decide_the_rows()
        Dim sz_rules As String = "$IDX: 1" & vbLf & "$N_STATES: 3" & vbLf & "$N_BITS: 2" & vbLf &
            "$BIT: 0: A" & vbLf & "$BIT: 1: NOTB" & vbLf & "$STATE: 0: S0" & vbLf & "$STATE: 1: S1" & vbLf &
            "$STATE: 2: S2" & vbLf & "$EVENT: 0: E0" & vbLf & "$RULES" & vbLf &
            "S0: A: S1: E0" & vbLf & "S0: A: S2: E0" & vbLf & "S1: NOTB: S1: E0" & vbLf &
            "ALL_STATES: NOT A: S2: NOPE" & vbLf & "ALL_STATES: NOTB: GONE: E0" & vbLf & "$DO" & vbLf

        For Each b_transitions As Boolean In {False, True}
            ' In S2, inputs 0 and 2 match NOT A but lead back to S2, which writes no row. Input 3
            ' fails NOT A and has NOTB set, so the last rule gives 1;2;3;0;-1, with GONE read as
            ' -1.
            Assert.Equal({"1;0;0;-1;2", "1;0;1;0;1", "1;0;2;-1;2", "1;0;3;0;1", "1;1;0;-1;2", "1;2;3;0;-1"},
                         compile(sz_rules, b_transitions).Skip(1))
        Next
    End Sub

    <Fact>
    Public Sub Fifteen_bits_give_32768_inputs()
        Dim sz_rules As String = "$IDX: 3" & vbLf & "$N_STATES: 1" & vbLf & "$N_BITS: 15" & vbLf &
            String.Concat(Enumerable.Range(0, 15).Select(Function(i) "$BIT: " & i & ": B" & i & vbLf)) &
            "$STATE: 0: S0" & vbLf & "$EVENT: 0: E0" & vbLf & "$RULES" & vbLf & "ALL_STATES: B14: GONE: E0" & vbLf & "$DO" & vbLf

        For Each b_transitions As Boolean In {False, True}
            Dim sz_lines() As String = compile(sz_rules, b_transitions)
            ' B14 is bit 14, worth 16384, so 16384 of the 32768 inputs match: inputs 16384 to
            ' 32767. With the header that makes 16385 lines.
            Assert.Equal({"16385", "3;0;16384;0;-1", "3;0;32767;0;-1"}, {sz_lines.Length.ToString, sz_lines(1), sz_lines.Last()})
        Next
    End Sub
End Class

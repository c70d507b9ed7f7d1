' Turns a text rule file that describes one state machine into a CSV transition table.
' Read_rule_file parses the file line by line into the shared lists and counts of General. Each
' $DO line triggers evaluate, which opens the CSV through open_mac_file, tries every state against
' every combination of input bits, and writes one row per state change through write_mac_file
' before calling close_mac_file. The writer is a single module-level field, so the three file
' procedures must run in open, write, close order, and only one output file can be open at a time.
Imports System.IO
Module M_files
    Dim sz_tokens() As String
    Dim objWriter As StreamWriter

    Dim sz_file_name As String

    ''' <summary>
    ''' Directive lines are split on colons. $NAME, $IDX, $N_STATES and $N_BITS take the second
    ''' field, while $BIT, $STATE and $EVENT append the third field, so the order of those lines
    ''' gives each name its index. Nothing here clears the lists, so a second $DO block in the same
    ''' file also sees earlier entries. Bits, States, Events_to_send and Rules must already exist
    ''' before this runs.
    ''' </summary>
    Sub Read_rule_file(ByVal sz_filename As String)  ' read the file with rules
        Dim sz_line, sz_keyword As String
        Dim n_line As Short = 0
        Dim mOneRule As Rule
        Dim read_state_rule As Boolean = False

        ' Kept so that evaluate can place the CSV beside the rule file.
        sz_file_name = sz_filename

        If System.IO.File.Exists(sz_filename) = True Then
            Dim objReader As New System.IO.StreamReader(sz_filename)
            Do While objReader.Peek() <> -1
                sz_line = Trim(objReader.ReadLine())
                n_line = n_line + 1
                If Not String.IsNullOrEmpty(sz_line) Then
                    ' Lines whose first character is # are comments and are skipped.
                    If Trim(sz_line)(0) = "#" Then

                    Else
                        ' tabs characters are not accepted: they are removed
                        If InStr(sz_line, vbTab) > 0 Then

                            ' Tabs are deleted, not turned into spaces, so two words separated
                            ' only by a tab merge into one.
                            sz_line = sz_line.Replace(vbTab, String.Empty)

                        End If

                        sz_tokens = sz_line.Split(":")
                        ' Keywords and every stored name are uppercased, which makes the file
                        ' case-insensitive and lets evaluate compare names with plain equality.
                        sz_keyword = Trim(UCase(Trim(sz_tokens(0))))

                        Select Case sz_keyword

                            Case "$DEFINITIONS"
                                read_state_rule = False

                            Case "$NAME"
                                sz_state_machine_name = UCase(Trim(sz_tokens(1)))

                            Case "$IDX"
                                ' my_CInt yields -9999 for an empty field and -9998 for an
                                ' unparsable one instead of raising an error.
                                n_state_machine_index = L_my_convert.my_CInt(Trim(sz_tokens(1)))

                            Case "$N_STATES"
                                n_states = L_my_convert.my_CInt(Trim(sz_tokens(1)))

                            Case "$N_BITS"
                                n_bits = L_my_convert.my_CInt(Trim(sz_tokens(1)))

                            Case "$BIT"
                                Bits.Add(UCase(Trim(sz_tokens(2))))

                            Case "$STATE"
                                States.Add(UCase(Trim(sz_tokens(2))))

                            Case "$EVENT"
                                Events_to_send.Add(UCase(Trim(sz_tokens(2))))

                            Case "$RULES"
                                read_state_rule = True

                            Case "$DO"
                                read_state_rule = False
                                ' Evaluation runs as soon as $DO is read, so every definition and
                                ' rule it needs must come earlier in the file.
                                evaluate()

                            Case Else
                                'rule line
                                If read_state_rule = True Then
                                    ' A rule line has the form state:expression:next_state:event
                                    ' and needs all four fields; the state may be ALL_STATES.
                                    ' Because Rule is a structure, Add stores a copy, so reusing
                                    ' mOneRule for the next line leaves stored rules unchanged.
                                    mOneRule.state = UCase(Trim(sz_keyword))
                                    mOneRule.expression = UCase(Trim(sz_tokens(1)))

                                    mOneRule.next_state = UCase(Trim(sz_tokens(2)))
                                    mOneRule.event_to_send = UCase(Trim(sz_tokens(3)))
                                    Rules.Add(mOneRule)
                                Else
                                    MsgBox("bad keyword or no rule on line : " & sz_line, vbCritical, "ERROR on line : " & n_line.ToString)

                                End If
                        End Select

                    End If
                End If
            Loop
            objReader.Close()
        Else
            ' For a missing file only a message is shown, and nothing is parsed or written.
            MsgBox(Message.msg(4), vbCritical, sz_filename)
        End If

    End Sub

    Sub open_mac_file(ByVal sz_filename As String, ByVal sz_init As String)

        '   The file is opened

        Try
            objWriter = New System.IO.StreamWriter(sz_filename)

            objWriter.WriteLine(sz_init)
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, sz_filename)
        End Try

    End Sub

    Sub write_mac_file(ByVal sz_line As String)

        '   Write one line

        Try
            objWriter.WriteLine(sz_line)
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, " output file")
        End Try

    End Sub
    Sub close_mac_file()

        '   The file is closed

        Try
            objWriter.Close()
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, " output file (close)")
        End Try

    End Sub
    ''' <summary>
    ''' For each state and input value, the first rule in file order whose state matches (or is
    ''' ALL_STATES) and whose bit test holds decides the outcome; later rules are not examined.
    ''' </summary>
    Private Sub evaluate()
        Dim sz_state As String
        Dim sz_string_to_print As Object
        Dim i_state, i_input, i_bit, i_atom, i_log_elem As Integer
        Dim b_value(20) As Boolean
        Dim b_not As Boolean

        Dim bit_to_look As String

        FrmMain.TextBox1.Text = ""

        ' The CSV takes the rule file's folder and base name, so rules\door.txt becomes
        ' rules\door.csv. Its first line is the header string from IniRead.
        Call open_mac_file(Path.GetDirectoryName(sz_file_name) & "\" & Path.GetFileNameWithoutExtension(sz_file_name) & ".csv", IniRead.sz_file_init_inputs)

        For i_state = 0 To n_states - 1

            ' States(i_state) requires $N_STATES to be no larger than the number of $STATE lines
            ' read.
            sz_state = States(i_state)
            For i_input = 0 To (2 ^ n_bits) - 1

                i_bit = 1
                For i_atom = 0 To n_bits - 1
                    ' Bit i_atom of i_input becomes b_value(i_atom): with n_bits = 3 and i_input =
                    ' 5 (binary 101) the values are True, False, True. The array holds 21 entries,
                    ' which bounds n_bits.
                    b_value(i_atom) = CBool(i_input And i_bit)
                    i_bit = i_bit << 1
                Next

                ' The box is replaced for every input, so it shows only the trace of the latest
                ' one.
                FrmMain.TextBox1.Text = " state " & i_state.ToString & " - " & sz_state & " --- input : " & i_input.ToString

                For Each OneRule As Rule In Rules
                    i_log_elem = -1
                    If OneRule.state = "ALL_STATES" Or OneRule.state = sz_state Then
                        If OneRule.state = sz_state Then

                            FrmMain.TextBox1.Text = FrmMain.TextBox1.Text & " state " & i_state.ToString & " - " & sz_state & " --- input : " & i_input.ToString
                            FrmMain.TextBox1.Text = FrmMain.TextBox1.Text & "   parliamo della regola " & Rules.IndexOf(OneRule) & vbCrLf

                        End If

                        ' trova la regola corrispondente al bit in esame
                        b_not = False
                        bit_to_look = OneRule.expression
                        ' An expression is one bit name, optionally preceded by NOT and a space;
                        ' only NOT at the very start counts as negation.
                        If InStr(bit_to_look, "NOT ") = 1 Then
                            b_not = True
                            bit_to_look = Trim(bit_to_look.Replace("NOT ", ""))

                        End If
                        i_log_elem = Bits.FindIndex(Function(sz_bit) bit_to_look.Equals(sz_bit))

                        ' An unknown bit name ends the rule search for this input, so no row is
                        ' written for it.
                        If i_log_elem = -1 Then 'did not find element
                            MsgBox("Bit name error - " & bit_to_look & vbCrLf & OneRule.state & " - " & OneRule.expression & " next " & OneRule.next_state, vbCritical, "ERROR - bit " & i_log_elem.ToString & " --  state " & i_state.ToString & " - " & sz_state & " --- input : " & i_input.ToString)
                            Exit For
                        End If

                        ' True when the bit is set and not negated, or clear and negated.
                        If (Not b_not) And b_value(i_log_elem) Or b_not And Not b_value(i_log_elem) Then

                            ' check if the change of state is wanted 
                            sz_string_to_print = ""
                            ' A row is written only when the target state differs from the current
                            ' one, but a rule that keeps the state still ends the search. Rows
                            ' read index;state;input;event;next, so machine 2 in state 1 with
                            ' input 5, event 0 and next state 3 gives 2;1;5;0;3. A name missing
                            ' from its list appears as -1.
                            If Not States.IndexOf(OneRule.next_state) = i_state Then
                                sz_string_to_print = n_state_machine_index.ToString & ";" & i_state.ToString & ";" & i_input.ToString & ";" & Events_to_send.IndexOf(OneRule.event_to_send).ToString & ";" & States.IndexOf(OneRule.next_state).ToString

                                Call write_mac_file(sz_string_to_print)

                            Else
                                sz_string_to_print = "----" & n_state_machine_index.ToString & ";" & i_state.ToString & ";" & i_input.ToString & ";" & Events_to_send.IndexOf(OneRule.event_to_send).ToString & ";" & States.IndexOf(OneRule.next_state).ToString

                            End If

                            Exit For
                        End If

                    End If

                Next

            Next
        Next

        Call close_mac_file()


    End Sub

End Module

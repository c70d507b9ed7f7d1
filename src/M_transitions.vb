' Parses the same rule-file format as M_files and produces the same CSV transition table, but
' starts the CSV with the header from IniRead.sz_file_init_transitions. Read_rule_file_transitions
' fills the shared lists and counts in General and runs evaluate_transitions on each $DO line.
' Output goes through open_mac_file, write_mac_file and close_mac_file of M_files, so it uses that
' module's single writer, not the objWriter declared here. For that reason, output from the two
' modules cannot be open at the same time.
Imports System.IO
Module M_transitions
    Dim sz_tokens() As String
    Dim objWriter As StreamWriter

    Dim sz_file_name As String
    ''' <summary>
    ''' Settings take the second colon-separated field, and $BIT, $STATE and $EVENT append the
    ''' third, so the order of those lines sets the indexes. The lists in General must exist
    ''' beforehand and are only appended to.
    ''' </summary>
    Sub Read_rule_file_transitions(ByVal sz_filename As String)  ' read the  file with rules
        Dim sz_line, sz_keyword As String
        Dim n_line As Short = 0
        Dim mOneRule As Rule
        Dim read_state_rule As Boolean = False

        ' Module-level copy that evaluate_transitions uses to name the CSV.
        sz_file_name = sz_filename

        If System.IO.File.Exists(sz_filename) = True Then
            Dim objReader As New System.IO.StreamReader(sz_filename)
            Do While objReader.Peek() <> -1
                sz_line = Trim(objReader.ReadLine())
                n_line = n_line + 1
                If Not String.IsNullOrEmpty(sz_line) Then
                    ' Lines whose first character is # are comments.
                    If Trim(sz_line)(0) = "#" Then

                    Else
                        ' tabs characters are not accepted: they are removed
                        If InStr(sz_line, vbTab) > 0 Then

                            ' Tabs are removed outright, not replaced by spaces.
                            sz_line = sz_line.Replace(vbTab, String.Empty)

                        End If

                        sz_tokens = sz_line.Split(":")
                        ' Uppercasing every keyword and name lets later comparisons use plain
                        ' equality.
                        sz_keyword = Trim(UCase(Trim(sz_tokens(0))))

                        Select Case sz_keyword

                            Case "$DEFINITIONS"
                                read_state_rule = False

                            Case "$NAME"
                                sz_state_machine_name = UCase(Trim(sz_tokens(1)))

                            Case "$IDX"
                                ' An empty or unparsable number becomes -9999 or -9998 instead of
                                ' an error.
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
                                ' Evaluation runs immediately, so all definitions and rules must
                                ' precede $DO.
                                evaluate_transitions()

                            Case Else
                                'rule line
                                If read_state_rule = True Then
                                    ' Rule lines need four fields,
                                    ' state:expression:next_state:event. Rule is a structure, so
                                    ' Add stores a copy, and reusing mOneRule is harmless.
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
            MsgBox(Message.msg(4), vbCritical, sz_filename)
        End If

    End Sub

    ''' <summary>
    ''' The first rule in file order that matches the state and whose bit test holds decides each
    ''' state and input pair.
    ''' </summary>
    Private Sub evaluate_transitions()
        Dim sz_state As String
        Dim sz_string_to_print As Object
        Dim i_state, i_input, i_bit, i_atom, i_log_elem As Integer
        Dim b_value(20) As Boolean
        Dim b_not As Boolean
        Dim bit_to_look As String
        FrmMain.TextBox1.Text = ""

        ' Writes to the rule file's folder under the same base name with a .csv extension, headed
        ' by the transitions header.
        Call open_mac_file(Path.GetDirectoryName(sz_file_name) & "\" & Path.GetFileNameWithoutExtension(sz_file_name) & ".csv", IniRead.sz_file_init_transitions)


        For i_state = 0 To n_states - 1
            ' $N_STATES must not exceed the number of $STATE lines.
            sz_state = States(i_state)
            For i_input = 0 To (2 ^ n_bits) - 1

                i_bit = 1
                For i_atom = 0 To n_bits - 1
                    ' Each input value is split into its bits, lowest first: with n_bits = 2,
                    ' inputs run 0 to 3, and input 2 gives False, True.
                    b_value(i_atom) = CBool(i_input And i_bit)
                    i_bit = i_bit << 1
                Next

                ' Replaced for each input, so only the latest input's trace stays visible.
                FrmMain.TextBox1.Text = " state " & i_state.ToString & " - " & sz_state & " --- input : " & i_input.ToString


                For Each OneRule As Rule In Rules
                    i_log_elem = -1
                    ' ALL_STATES rules apply in every state, but only exact state matches add a
                    ' trace line.
                    If OneRule.state = "ALL_STATES" Or OneRule.state = sz_state Then
                        If OneRule.state = sz_state Then
                            FrmMain.TextBox1.Text = FrmMain.TextBox1.Text & " state " & i_state.ToString & " - " & sz_state & " --- input : " & i_input.ToString
                            FrmMain.TextBox1.Text = FrmMain.TextBox1.Text & "   parliamo della regola " & Rules.IndexOf(OneRule) & vbCrLf

                        End If

                        ' trova la regola corrispondente al bit in esame
                        b_not = False
                        bit_to_look = OneRule.expression
                        ' NOT followed by a space at the start negates the single bit name that
                        ' follows.
                        If InStr(bit_to_look, "NOT ") = 1 Then
                            b_not = True
                            bit_to_look = Trim(bit_to_look.Replace("NOT ", ""))

                        End If
                        i_log_elem = Bits.FindIndex(Function(sz_bit) bit_to_look.Equals(sz_bit))

                        ' An unknown bit name shows an error and ends the search for this input,
                        ' so no row is written.
                        If i_log_elem = -1 Then 'did not find element
                            MsgBox("Bit name error - " & bit_to_look & vbCrLf & OneRule.state & " - " & OneRule.expression & " next " & OneRule.next_state, vbCritical, "ERROR - bit " & i_log_elem.ToString & " --  state " & i_state.ToString & " - " & sz_state & " --- input : " & i_input.ToString)
                            Exit For
                        End If

                        ' Holds when the bit is set without NOT, or clear with NOT.
                        If (Not b_not) And b_value(i_log_elem) Or b_not And Not b_value(i_log_elem) Then ' this is the rule

                            ' check if the change of state is needed
                            sz_string_to_print = ""
                            ' Only real state changes produce a row: index;state;input;event
                            ' index;next state index, with -1 for a name missing from its list.
                            If Not States.IndexOf(OneRule.next_state) = i_state Then
                                sz_string_to_print = n_state_machine_index.ToString & ";" & i_state.ToString & ";" & i_input.ToString & ";" & Events_to_send.IndexOf(OneRule.event_to_send).ToString & ";" & States.IndexOf(OneRule.next_state).ToString

                                Call write_mac_file(sz_string_to_print)

                            Else
                                sz_string_to_print = "----" & n_state_machine_index.ToString & ";" & i_state.ToString & ";" & i_input.ToString & ";" & Events_to_send.IndexOf(OneRule.event_to_send).ToString & ";" & States.IndexOf(OneRule.next_state).ToString

                            End If
                            ' A matching rule ends the search even when the state does not change.
                            Exit For
                        End If

                    End If

                Next
            Next
        Next

        Call close_mac_file()


    End Sub

End Module

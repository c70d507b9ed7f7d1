''' <summary>
''' Holds the state shared by the rule-file readers: the Rule structure, the lists of state, bit and
''' event names whose positions become CSV indexes, the parsed rules, the machine's name, index and
''' counts, the INI and message objects, and a path helper.
''' </summary>
Module General


    Public Structure Rule
        Dim state As String
        Dim expression As String
        Dim next_state As String
        Dim event_to_send As String
    End Structure

    Public States As List(Of String)
    Public Bits As List(Of String)
    Public Events_to_send As List(Of String)
    Public Rules As List(Of Rule)
    Public sz_state_machine_name As String
    Dim sz_buffer As String
    Dim intreadBYTE As Integer
  
    Dim sz_line As String
    Dim n_line_number, n_answer As Integer
   
    Public n_state_machine_index As Short

    Public n_states As Short
    Public n_bits As Short

    Public IniRead As FileINI
    Public Message As FileMessage

    ''' <summary>
    ''' Returns the path without one trailing "\" or "/".
    ''' </summary>
    Public Function clear_ending_bar(ByVal sz_path As String) As String
        If sz_path.EndsWith("\") Or sz_path.EndsWith("/") Then
            Return sz_path.Substring(0, sz_path.Length - 1)
        End If
        Return sz_path
    End Function
End Module

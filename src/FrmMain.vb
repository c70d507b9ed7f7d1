''' <summary>
''' Loads settings and translated captions when the window opens, then compiles the rule file named
''' in its text box when either button is pressed. Each button first gives the rule readers fresh
''' shared lists, then passes the path to the inputs reader or the transitions reader.
''' </summary>
Public Class FrmMain

    Private Sub FrmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        L_my_convert.Init()
        IniRead = New FileINI(My.Application.Info.DirectoryPath & "\ZalnoLia.ini")
        ' A failed read leaves fields such as Language unset, so the window closes and Exit Sub
        ' stops the steps below from building the message path from them.
        If IniRead.ErrString <> "" Then
            MsgBox(IniRead.ErrString, vbCritical)
            Me.Close()
            Exit Sub
        End If
        Message = New FileMessage(My.Application.Info.DirectoryPath & "\Message_" & IniRead.Language & ".txt")
        Me.Text = Message.msg(0)
        Label1.Text = Message.msg(1)
        BtnInputs.Text = Message.msg(2)
        BtnTransitions.Text = Message.msg(3)
        TxtRuleFile.Text = IniRead.sz_inputpath & IniRead.sz_default_rul_filename
    End Sub

    ''' <summary>
    ''' The readers only add to the shared lists, so each compilation starts with new ones.
    ''' </summary>
    Private Sub new_lists()
        States = New List(Of String)
        Bits = New List(Of String)
        Events_to_send = New List(Of String)
        Rules = New List(Of Rule)
    End Sub

    Private Sub BtnInputs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnInputs.Click
        new_lists()
        Read_rule_file(TxtRuleFile.Text)
    End Sub

    Private Sub BtnTransitions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnTransitions.Click
        new_lists()
        Read_rule_file_transitions(TxtRuleFile.Text)
    End Sub
End Class

' Starts, kills or closes programs from one command string. Run_program splits the string at its
' first space into a file name and arguments. It then passes the arguments to Kill_program or
' Close_program for the KILL and CLOSE verbs, or launches the file with Process.Start. Both stop
' routines look up processes by name and act on every match.
Imports System.Diagnostics
Imports Microsoft.VisualBasic
Module L_Schedule
    ''----------------------------------------------------------------------
    '' Run_program - runs a dos or exe command
    ''----------------------------------------------------------------------
    Public Sub Run_program(ByVal sz_progname As String)
        Dim startInfo As New ProcessStartInfo()
        Dim sz_temp() As String
        ' The split happens at the first space only. "notepad c:\a b.txt" gives FileName notepad
        ' and Arguments "c:\a b.txt", but a program path that itself contains a space is split
        ' inside the path.
        If InStr(sz_progname, " ") Then
            sz_temp = Split(sz_progname, " ", 2)
            startInfo.FileName = sz_temp(0)
            startInfo.Arguments = sz_temp(1)

        Else
            startInfo.FileName = sz_progname
            startInfo.Arguments = ""
        End If

        ' The verb match ignores case and surrounding spaces, so "kill notepad" calls
        ' Kill_program("notepad") and launches nothing.
        If Trim(UCase(startInfo.FileName)) = "KILL" Then
            Kill_program(startInfo.Arguments)
            Exit Sub
        End If
        If Trim(UCase(startInfo.FileName)) = "CLOSE" Then
            Close_program(startInfo.Arguments)
            Exit Sub
        End If
        startInfo.WindowStyle = ProcessWindowStyle.Normal
        Process.Start(startInfo)

    End Sub
    ''----------------------------------------------------------------------
    '' Kill_program - kill all tasks with this name
    ''----------------------------------------------------------------------
    Public Sub Kill_program(ByVal sz_progname As String)
        Dim prog_name As String
        Dim arguments As String
        Dim sz_temp() As String
        If InStr(sz_progname, " ") Then
            sz_temp = Split(sz_progname, " ", 2)
            prog_name = sz_temp(0)
            arguments = sz_temp(1)
        Else
            prog_name = sz_progname
        End If
        Dim p As Process()
        ' GetProcessesByName matches the process name without the .exe extension, and anything
        ' after the first space is ignored.
        p = Process.GetProcessesByName(prog_name)
        For Each thisp As Process In p
            thisp.Kill()
        Next
    End Sub

    ''----------------------------------------------------------------------
    '' Close_program - close all task names that name
    ''----------------------------------------------------------------------
    Public Sub Close_program(ByVal sz_progname As String)
        Dim prog_name As String
        Dim arguments As String
        Dim sz_temp() As String
        If InStr(sz_progname, " ") Then
            sz_temp = Split(sz_progname, " ", 2)
            prog_name = sz_temp(0)
            arguments = sz_temp(1)
        Else
            prog_name = sz_progname
        End If
        Dim p As Process()
        p = Process.GetProcessesByName(prog_name)
        For Each thisp As Process In p
            ' CloseMainWindow only asks processes that have a main window to close; unlike Kill,
            ' the matched processes may keep running.
            thisp.CloseMainWindow()
        Next
    End Sub
End Module

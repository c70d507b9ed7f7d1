''' <summary>
''' Checks FileINI against temporary .ini files: the values the program reads, the defaults for
''' missing keys, the error left by a missing file, and that ScriviIni writes values a new FileINI
''' then reads. Each file gets a GUID name in the temp folder.
''' </summary>
Public Class SettingsTests

    Private Shared Function temp_file(ByVal sz_text As String) As String
        Dim sz_file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".ini")
        If sz_text IsNot Nothing Then File.WriteAllText(sz_file, sz_text)
        Return sz_file
    End Function

    <Fact>
    Public Sub Reads_the_settings_as_the_program_uses_them()
        ' The spaces around Debug and its value are accepted.
        Dim ini As New FileINI(temp_file("[GENERAL]" & vbLf & " Debug = 1 " & vbLf & "Verbose=0" & vbLf &
                                         "inputpath=/rules\" & vbLf & "[RUL]" & vbLf & "init_inputs=a;b;c" & vbLf))

        Assert.Equal("", ini.ErrString)
        Assert.True(ini.b_Debug)
        Assert.True(ini.b_Verbose)
        Assert.Equal("a;b", ini.sz_file_init_inputs)
        ' The trailing backslash on inputpath is dropped. With no Language key or RUL default key,
        ' the values fall back to ITA and \default.rul.
        Assert.Equal("/rules", ini.sz_inputpath)
        Assert.Equal("ITA", ini.Language)
        Assert.Equal("\default.rul", ini.sz_default_rul_filename)
    End Sub

    <Fact>
    Public Sub A_missing_file_leaves_the_fields_unset_and_sets_ErrString()
        ' With Nothing, temp_file returns a path where no file is written, so the read fails.
        Dim sz_file As String = temp_file(Nothing)
        Dim ini As New FileINI(sz_file)

        Assert.Contains(sz_file, ini.ErrString)
        Assert.Null(ini.Language)
        Assert.Null(ini.sz_inputpath)
    End Sub

    <Fact>
    Public Sub A_value_written_is_read_back_by_a_new_FileINI()
        Dim sz_file As String = temp_file("[GENERAL]" & vbLf & "Language=ITA" & vbLf & "[RUL]" & vbLf & "default=\a.rul" & vbLf)
        Dim ini As New FileINI(sz_file)

        Assert.True(ini.ScriviIni("GENERAL", "Language", "ENG", sz_file))
        Assert.True(ini.ScriviIni("GENERAL", "inputpath", "/rules", sz_file))
        Dim ini_again As New FileINI(sz_file)
        Assert.Equal("ENG", ini_again.Language)
        Assert.Equal("/rules", ini_again.sz_inputpath)
        ' The RUL default survives the writes to GENERAL.
        Assert.Equal("\a.rul", ini_again.sz_default_rul_filename)
    End Sub
End Class

''' <summary>
''' Converts text to numbers without raising errors, and records the current culture's decimal
''' separator.
''' </summary>
Module L_my_convert

    Dim sz_dec_sep, sz_other, sz_a As String

    Public Sub Init() ' The init routine to define separator.
        ' Formatting 0.1 with .# gives .1 or ,1 depending on culture, and its first character is
        ' the separator.
        sz_a = Format(0.1, ".#")
        sz_dec_sep = Left(sz_a, 1)

        If sz_dec_sep = "." Then
            sz_other = ","
        Else
            sz_other = "."
        End If
    End Sub

    Public Function dec_separator() As String

        Return sz_dec_sep

    End Function

    Public Function other_separator() As String

        Return sz_other

    End Function
    Public Function my_CInt(ByVal sz As String) As Integer

        ' Empty text returns -9999 and unconvertible text -9998, which callers cannot tell apart
        ' from genuine values.
        If sz = "" Then
            Return -9999
        End If

        Try
            Return CInt(Trim(sz))
        Catch Ex As Exception
            Return -9998

        End Try

    End Function

    Public Function my_CDbl(ByVal sz As String) As Double

        If sz = "" Then
            Return -9999999.0
        End If

        Try
            Return CDbl(Trim(sz))
        Catch Ex As Exception
            Return -9999998.0

        End Try

    End Function

End Module

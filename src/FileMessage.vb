''' <summary>
''' Loads a text file into a zero-based array of lines and exposes it through a default indexed
''' property, so the first line is message 0. An out-of-range index shows a message box; reading
''' then returns "Error" and writing is ignored.
''' </summary>
Public Class FileMessage
    Private mMsg As String()

    ''' <summary>
    ''' One message per line: line n is message n.
    ''' </summary>
    Public Sub New(ByVal szNameFile As String)
        mMsg = System.IO.File.ReadAllLines(szNameFile)
    End Sub

    Default Public Property Msg(ByVal nIndex As Integer) As Object
        Get
            If nIndex > mMsg.GetUpperBound(0) Or nIndex < 0 Then
                MsgBox("Error The Message " & nIndex & " Not exist")
                Msg = "Error"
            Else
                Msg = mMsg(nIndex)
            End If
        End Get
        Set(ByVal Value As Object)
            If nIndex > mMsg.GetUpperBound(0) Or nIndex < 0 Then
                MsgBox("Error The Message " & nIndex & " Not exist")
            Else
                mMsg(nIndex) = Value
            End If
        End Set
    End Property
End Class

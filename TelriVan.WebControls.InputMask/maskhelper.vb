''' <summary>
''' Static digit helpers used by MaskBox. The Char overload of IsNumeric accepts only the ten ASCII
''' digits '0' through '9', and GetNumeric builds on it to return just those characters in their
''' original order. For example, "(555) 12_-" gives "55512", and a string with no digits gives "".
''' The String overload instead reports whether Int32.Parse accepts the whole string, so a sign,
''' surrounding spaces or a value beyond Int32 range changes its answer.
''' </summary>
Public Class MaskHelper
    '*********************** Public **********************

    ' Test whether a entire string is numeric
    Public Shared Function IsNumeric(ByVal value As String) As Boolean
        Try
            System.Int32.Parse(value)
            Return True
        Catch ex As System.Exception
            Return False
        End Try
    End Function

    ' Test whether a character is numeric
    Public Shared Function IsNumeric(ByVal value As Char) As Boolean
        Select Case value
            Case "0"
                Return True
            Case "1"
                Return True
            Case "2"
                Return True
            Case "3"
                Return True
            Case "4"
                Return True
            Case "5"
                Return True
            Case "6"
                Return True
            Case "7"
                Return True
            Case "8"
                Return True
            Case "9"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ' Get numeric characters from a string
    Public Shared Function GetNumeric(ByVal value As String)
        ' Set up derived text.
        Dim NewText As String = ""
        Dim c As Char
        For Each c In value
            If IsNumeric(c) Then
                NewText += c
            End If
        Next
        Return NewText
    End Function

End Class

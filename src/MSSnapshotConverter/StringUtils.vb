' Parses a setting string into a Boolean; an empty string yields the default.
Option Strict On
Option Explicit On

Module StringUtils

    Public Function convertToBool(ByVal val As String, ByVal defaultVal As Boolean) As Boolean
        If Len(val) = 0 Then
            convertToBool = defaultVal
        ElseIf val = "-1" Then
            convertToBool = True
        Else
            Dim firstToken As String = CStr(val(0))
            ' A first character outside these cases leaves the function result unset, so "X"
            ' returns False rather than defaultVal.
            Select Case firstToken.ToUpper()
                Case "0", "F", "N"
                    convertToBool = False
                Case "1", "T", "Y"
                    convertToBool = True
            End Select
        End If
    End Function

End Module

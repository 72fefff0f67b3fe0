' Turns a setting string into a Boolean: an empty string or Nothing gives defaultVal, "-1" gives
' True, and otherwise the first character decides, case-insensitively, e.g. "yes" gives True.
Option Strict On

Module StringUtils

    Public Function convertToBool(ByVal val As String, ByVal defaultVal As Boolean) As Boolean
        convertToBool = defaultVal

        If Len(val) = 0 Then
            Return defaultVal
        End If

        ' Checked before the first-character test, because a leading "-" matches no case there and
        ' would fall to defaultVal.
        If val = "-1" Then
            Return True
        End If

        Select Case CStr(val(0)).ToUpper()

            Case "0", "F", "N"
                Return False
            Case "1", "T", "Y"
                Return True
            Case Else
                Return defaultVal
        End Select
    End Function

End Module

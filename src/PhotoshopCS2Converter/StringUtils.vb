''' <summary>
''' Maps a settings string to Boolean: empty gives the default and "-1" gives True; otherwise a
''' first character of 0/F/N gives False and 1/T/Y gives True, in any case, so "yes" is True and
''' "maybe" False.
''' </summary>
Module StringUtils


    Public Function convertToBool(ByVal val As String, ByVal defaultVal As Boolean) As Boolean
        If Len(val) = 0 Then
            Return defaultVal
        ElseIf (val = "-1") Then
            'Hack for backwards compatibility with Java settings layer.
            Return True
        Else
            Select Case (CStr(val.Chars(0)).ToUpper())
                Case "0", "F", "N"
                    Return False
                Case "1", "T", "Y"
                    Return True
            End Select
        End If
        Return False
    End Function

End Module

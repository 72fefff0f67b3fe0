' Parses a string as a Boolean, with a fallback value for empty input.
Imports System
Module StringUtils

    ''' <summary>
    ''' Nothing or an empty string gives defaultVal and "-1" gives True; otherwise only the first
    ''' character counts, case-insensitively. So "yes" is True and "false" is False, while an
    ''' unrecognised start such as "x" gives False rather than defaultVal.
    ''' </summary>
    Public Function convertToBool(ByVal val As String, ByVal defaultVal As Boolean) As Boolean

        If (Len(val) = 0) Then
            Return defaultVal
        Else

            If val = "-1" Then
                Return True
            End If

            Select Case CStr(val(0)).ToUpper()

                Case "0"
                    Return False
                Case "F"
                    Return False
                Case "N"
                    Return False
                Case "1"
                    Return True
                Case "T"
                    Return True
                Case "Y"
                    Return True

            End Select

        End If
        Return False
    End Function
End Module

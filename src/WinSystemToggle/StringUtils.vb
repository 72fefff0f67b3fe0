Module StringUtils
	''' -----------------------------------------------------------------------------
	''' <summary>
	'''		Converts a string to a boolean value.
	''' </summary>
	''' <param name="val">The string to convert.</param>
	''' <returns>The boolean value.</returns>
	''' <remarks>
	'''		True values str[0] is in ('1','t','y').
	'''		False values str[0] is in ('0','f','n').
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Public Function convertToBool(ByVal val As String, ByVal defaultVal As Boolean) As Boolean
		' Nothing also has length 0 and returns defaultVal.
		If Len(val) = 0 Then
			convertToBool = defaultVal
		ElseIf val = "-1" Then  ' Catch VB's true value
			convertToBool = True
		Else
			' Any other first character, such as "x", returns False, not defaultVal.
			Select Case CStr(val.Chars(0)).ToUpper()
				Case "0", "F", "N"
					convertToBool = False
				Case "1", "T", "Y"
					convertToBool = True
			End Select
		End If
	End Function

End Module

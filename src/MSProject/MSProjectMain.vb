' Entry point: initializes the helper, stops if engine setup fails, and otherwise converts and
' then finishes.
Option Strict Off
Imports System.Management

Module MSProjectMain
    Sub Main()
        Dim helper As New ConversionHelper()

        If Not helper.initEngine() Then
            Exit Sub
        End If

        Dim converter As New MSProjectConverterCls(helper)
        converter.convert()
        converter.finish()
    End Sub
End Module

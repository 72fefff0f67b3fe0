' Acts as the entry point. With the exact argument -getPresetList it only prints InDesign's PDF
' preset names; otherwise it initialises the engine and, only if that succeeds, runs init, convert
' and finish in that order.
Imports System
Module InDesignMain

    Public m_isLightUsage As Boolean = False

    Sub Main()
        Dim helper As New ConversionHelper()
        Dim convertor As InDesignConvertCls

        For Each s As [String] In System.Environment.GetCommandLineArgs()
            If ("-getPresetList" = s) Then
                m_isLightUsage = True
                Exit For
            End If
        Next

        convertor = New InDesignConvertCls()
        If Not m_isLightUsage Then
            If (Not helper.initEngine()) Then
                Return
            Else
                convertor.init(helper)
                convertor.convert()
                convertor.finish()
            End If
        Else
            convertor.outputPDFPresets()
        End If

        convertor = Nothing

    End Sub

End Module

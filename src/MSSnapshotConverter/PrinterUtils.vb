Imports System.Management

''' <summary>
''' The system's printers through WMI (Win32_Printer): the default printer, and the PostScript
''' printer whose port writes to the conversion's output file.
''' </summary>
Module PrinterUtils

    Private Function findPrinter(ByVal name As String) As ManagementObject
        Dim printer As ManagementObject
        For Each printer In New ManagementClass("Win32_Printer").GetInstances()
            If String.Compare(CStr(printer("Name")), name, True) = 0 Then
                Return printer
            End If
        Next
        Return Nothing
    End Function

    Private Function findDefaultPrinter() As ManagementObject
        Dim printer As ManagementObject
        For Each printer In New ManagementClass("Win32_Printer").GetInstances()
            If CBool(printer("Default")) Then
                Return printer
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The default printer's name, or "" when there is none.
    ''' </summary>
    Public Function getCurrentDefaultPrinter() As String
        Dim printer As ManagementObject = findDefaultPrinter()
        If printer Is Nothing Then
            Return ""
        End If
        Return CStr(printer("Name"))
    End Function

    ''' <summary>
    ''' Makes the named printer the default; an empty or unknown name changes nothing.
    ''' </summary>
    Public Function setDefaultPrinter(ByVal name As String) As Boolean
        If Len(name) = 0 Then
            Return False
        End If
        Dim printer As ManagementObject = findPrinter(name)
        If printer Is Nothing Then
            Console.WriteLine("Printer not found: " & name)
            Return False
        End If
        Return CInt(printer.InvokeMethod("SetDefaultPrinter", Nothing)) = 0
    End Function

    ''' <summary>
    ''' Points the PostScript printer (PostscriptPrinterName) at the output file (PrinterPortPath)
    ''' and makes it the default printer. On failure the step's result records it.
    ''' </summary>
    Public Function setSystemPrinterToRefine(ByVal helper As ConversionHelper) As Boolean
        Dim printer As ManagementObject = Nothing
        If Len(helper.m_printerName) > 0 And Len(helper.m_printerPortPath) > 0 Then
            printer = findPrinter(helper.m_printerName)
        End If
        If printer Is Nothing Then
            helper.m_results.setFailure("!csNativePrinterNotConfigured," & helper.m_printerName)
            Return False
        End If
        printer("PortName") = helper.m_printerPortPath
        printer.Put()
        If CInt(printer.InvokeMethod("SetDefaultPrinter", Nothing)) <> 0 Then
            helper.m_results.setFailure("!csNativePrinterNotConfigured," & helper.m_printerName)
            Return False
        End If
        Console.WriteLine("Default printer: " & helper.m_printerName & " on " & helper.m_printerPortPath)
        Return True
    End Function

    ''' <summary>
    ''' Whether the default printer sends its jobs straight to its port instead of spooling them.
    ''' </summary>
    Public Function isPrintingDirectToPrinter() As Boolean
        Dim printer As ManagementObject = findDefaultPrinter()
        Return printer IsNot Nothing AndAlso CBool(printer("Direct"))
    End Function

    ''' <summary>
    ''' Sets the default printer's paper to the document's paper size (the Office paper size code).
    ''' </summary>
    Public Sub setPrinterPaperSize(ByVal paperSize As Integer)
        Dim printer As ManagementObject = findDefaultPrinter()
        If printer Is Nothing Then
            Console.WriteLine("No default printer to set the paper size on")
            Return
        End If
        printer("DefaultPaperType") = paperSize.ToString()
        printer.Put()
    End Sub

End Module

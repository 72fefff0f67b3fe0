''' <summary>
''' Initializes the conversion helper and, only if that succeeds, runs one conversion and then
''' finishes it.
''' </summary>
Module PhotoShopMain
   <STAThread()> _
   Public Sub Main()
      Dim helper As New ConversionHelper()
      If helper.initEngine() = True Then
         Dim converter As New PhotoshopConverterCls(helper)
         converter.convert()
         converter.finish()
      End If
   End Sub
End Module

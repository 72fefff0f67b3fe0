' Holds the outcome of one conversion step and writes it out for the calling process. Each set
' method overwrites the message, format and code, so the last call wins; publishResults then
' copies all fields into a binder and serializes it to the given path. Codes 1 and 2 are success
' values, 5 is incomplete, and negative values are failures.
Imports Microsoft.VisualBasic
Public Class StepResult
   Public m_resultMsg As String
   Public m_resultExtension As String
   Public m_resultFormat As String
   Public m_resultFile As String
   Public m_resultCode As Integer
   Public m_additionalData As String

   Private Const CONVERSION_FORCE_INCOMPLETE As Integer = 5
   Private Const CONVERSION_IOX_SUCCESS As Integer = 2
   Private Const CONVERSION_GEN_SUCCESS As Integer = 1
   Private Const CONVERSION_NO_CODE As Integer = 0
   Private Const CONVERSION_GEN_FAILURE As Integer = -1
   Private Const CONVERSION_FORCE_PASSTHRU As Integer = -2
   Private Const CONVERSION_FORCE_FAILURE As Integer = -3
   Private Const CONVERSION_SECONDARY_FAILURE As Integer = -4

   Public Sub New()

   End Sub

   ''' <summary>
   ''' A Nothing message becomes "!csStepSuccess" and a Nothing format becomes
   ''' "application/unknown"; a Nothing file leaves the earlier file and extension in place.
   ''' </summary>
   Public Sub setResults(ByVal resultMsg As String, ByVal resultFormat As String, ByVal resultFile As String, ByVal resultCode As Integer)
      If IsNothing(resultMsg) Then resultMsg = "!csStepSuccess"
      If Not IsNothing(resultFile) Then
         m_resultFile = resultFile
         m_resultExtension = FileUtils.getExtension(resultFile)
      End If
      If IsNothing(resultFormat) Then
         m_resultFormat = "application/unknown"
      Else
         m_resultFormat = resultFormat
      End If
      m_resultMsg = resultMsg
      m_resultCode = resultCode
   End Sub
   Public Sub setSuccessfulResults(ByVal resultFormat As String, ByVal resultFile As String)
      Call setResults(Nothing, resultFormat, resultFile, StepResult.CONVERSION_GEN_SUCCESS)
   End Sub
   Public Sub setIncomplete(ByVal msg As String)
      CommunicationUtils.writeLogEntry(msg)
      Call setResults(msg, Nothing, Nothing, StepResult.CONVERSION_FORCE_INCOMPLETE)
   End Sub
   Public Sub setFailure(ByVal msg As String)
      CommunicationUtils.writeLogEntry(msg)
      ' setFailure("x") logs x and leaves code -3 with format application/unknown, keeping any
      ' file set earlier.
      Call setResults(msg, Nothing, Nothing, StepResult.CONVERSION_FORCE_FAILURE)
   End Sub
   Public Sub publishResults(ByVal resultPath As String)
      Dim outBinder As New DataBinder()
      outBinder.putLocal("ErrorStatusCode", m_resultCode.ToString())
      ' The message and the file path pass through convertToJavaStylePath before being stored.
      outBinder.putLocal("LastErrorDescription", FileUtils.convertToJavaStylePath(m_resultMsg))
      outBinder.putLocal("OutExtension", m_resultExtension)
      outBinder.putLocal("OutFormat", m_resultFormat)
      outBinder.putLocal("ResultFilePath", FileUtils.convertToJavaStylePath(m_resultFile))
      outBinder.putLocal("AdditionalData", m_additionalData)
      ' The binder is written to resultPath before it is echoed to the console.
      DataBinderSerializer.serializeDataBinder(resultPath, outBinder)
      Console.WriteLine("Results binder: " & outBinder.ToString())
   End Sub
End Class

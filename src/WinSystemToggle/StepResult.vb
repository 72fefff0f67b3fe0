''' <summary>
''' Holds the outcome of one conversion step and writes it out as a results binder. setResults fills
''' the fields, using "!csStepSuccess" for a missing message and "application/unknown" for a missing
''' format, and takes the extension from the result file. A Nothing file leaves the earlier file and
''' extension unchanged. setSuccessfulResults, setIncomplete and setFailure pass codes 1, 5 and -3,
''' and the last two also log the message. publishResults copies the public fields, including
''' m_additionalData set directly by callers, into a new DataBinder, serializes it to the given path
''' and echoes it.
''' </summary>
Public Class StepResult
	Public m_resultMsg As String
	Public m_resultExtension As String
	Public m_resultFormat As String
	Public m_resultFile As String
	Public m_resultCode As Integer
	Private Const CONVERSION_FORCE_INCOMPLETE As Integer = 5
	Private Const CONVERSION_IOX_SUCCESS As Integer = 2
	Private Const CONVERSION_GEN_SUCCESS As Integer = 1
	Private Const CONVERSION_NO_CODE As Integer = 0
	Private Const CONVERSION_GEN_FAILURE As Integer = -1
	Private Const CONVERSION_FORCE_PASSTHRU As Integer = -2
	Private Const CONVERSION_FORCE_FAILURE As Integer = -3
	Private Const CONVERSION_SECONDARY_FAILURE As Integer = -4
	Public m_additionalData As String

	Public Sub New()

	End Sub

	Public Sub setResults(ByVal resultMsg As String, ByVal resultFormat As String, ByVal resultFile As String, ByVal resultCode As Integer)
		If IsNothing(resultMsg) Then
			resultMsg = "!csStepSuccess"
		End If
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
		setResults(Nothing, resultFormat, resultFile, CONVERSION_GEN_SUCCESS)
	End Sub

	Public Sub setIncomplete(ByVal msg As String)
		CommunicationUtils.writeLogEntry(msg)
		setResults(msg, Nothing, Nothing, CONVERSION_FORCE_INCOMPLETE)
	End Sub
	Public Sub setFailure(ByVal msg As String)
		CommunicationUtils.writeLogEntry(msg)
		setResults(msg, Nothing, Nothing, CONVERSION_FORCE_FAILURE)
	End Sub

	Public Sub publishResults(ByVal resultPath As String)
		Dim resultBinder As New DataBinder
		resultBinder.putLocal("ErrorStatusCode", m_resultCode.ToString)
		resultBinder.putLocal("LastErrorDescription", FileUtils.convertToJavaStylePath(m_resultMsg))
		resultBinder.putLocal("OutExtension", m_resultExtension)
		resultBinder.putLocal("OutFormat", m_resultFormat)
		resultBinder.putLocal("ResultFilePath", FileUtils.convertToJavaStylePath(m_resultFile))
		resultBinder.putLocal("AdditionalData", m_additionalData)
		DataBinderSerializer.serializeDataBinder(resultPath, resultBinder)
		Console.WriteLine("Results binder: " + resultBinder.toString())
	End Sub

End Class

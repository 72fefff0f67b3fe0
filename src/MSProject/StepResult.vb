''' <summary>
''' Holds the outcome of one conversion step: a message, format, file path with its extension, and a
''' numeric code. setSuccessfulResults, setIncomplete and setFailure all route through setResults
''' with fixed codes, and the latter two also log the message. publishResults later writes the
''' fields to a binder file at a given path.
''' </summary>
Public Class StepResult
    ' These constants define the valid code values for step results.
    Const CONVERSION_FORCE_INCOMPLETE As Integer = 5
    Const CONVERSION_IOX_SUCCESS As Integer = 2
    Const CONVERSION_GEN_SUCCESS As Integer = 1
    Const CONVERSION_NO_CODE As Integer = 0
    Const CONVERSION_GEN_FAILURE As Integer = -1
    Const CONVERSION_FORCE_PASSTHRU As Integer = -2
    Const CONVERSION_FORCE_FAILURE As Integer = -3
    Const CONVERSION_SECONDARY_FAILURE As Integer = -4

    Public m_resultMsg As String
    Public m_resultExtension As String
    Public m_resultFormat As String
    Public m_resultFile As String
    Public m_resultCode As Integer
    ''' <summary>
    ''' Published as-is; nothing in this class assigns it.
    ''' </summary>
    Public m_additionalData As String

    ''' <summary>
    ''' A Nothing resultFile leaves the earlier file and extension in place. So setFailure after
    ''' setSuccessfulResults("application/postscript", path) gives code -3, format
    ''' "application/unknown" and the failure message, yet keeps that path and its extension.
    ''' </summary>
    Public Sub setResults(ByVal resultMsg As String, _
                 ByVal resultFormat As String, _
                 ByVal resultFile As String, _
                 ByVal resultCode As Integer)

        If IsNothing(resultMsg) Then
            resultMsg = "!csStepSuccess"
        End If

        If (Not IsNothing(resultFile)) Then
            m_resultFile = resultFile
            m_resultExtension = FileUtils.getExtension(resultFile)
        End If

        If (IsNothing(resultFormat)) Then
            m_resultFormat = "application/unknown"
        Else
            m_resultFormat = resultFormat
        End If

        m_resultMsg = resultMsg
        m_resultCode = resultCode
    End Sub

    Public Sub setSuccessfulResults(ByVal resultFormat As String, _
                 ByVal resultFile As String)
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

    ''' <summary>
    ''' Writes the six fields under fixed keys, converting the message and file path to Java-style
    ''' paths, saves the binder at resultPath, and echoes it to the console.
    ''' </summary>
    Public Sub publishResults(ByVal resultPath As String)
        Dim outBinder As New DataBinder
        outBinder.putLocal("ErrorStatusCode", m_resultCode.ToString())
        outBinder.putLocal("LastErrorDescription", FileUtils.convertToJavaStylePath(m_resultMsg))
        outBinder.putLocal("OutExtension", m_resultExtension)
        outBinder.putLocal("OutFormat", m_resultFormat)
        outBinder.putLocal("ResultFilePath", FileUtils.convertToJavaStylePath(m_resultFile))
        outBinder.putLocal("AdditionalData", m_additionalData)

        DataBinderSerializer.serializeDataBinder(resultPath, outBinder)

        Console.WriteLine("Results binder: " + outBinder.ToString())
    End Sub
End Class

' Holds the outcome of one conversion step (message, format, file, extension and integer code) and
' writes it out through a DataBinder. The success, failure and incomplete setters all go through
' setResults; failure and incomplete also log their message first. A step marked incomplete keeps
' its code when success is later reported.
Option Strict On
Option Explicit On

Public Class StepResult
    Private Const CONVERSION_FORCE_INCOMPLETE As Integer = 5
    Private Const CONVERSION_IOX_SUCCESS As Integer = 2
    Private Const CONVERSION_GEN_SUCCESS As Integer = 1
    Private Const CONVERSION_NO_CODE As Integer = 0
    Private Const CONVERSION_GEN_FAILURE As Integer = -1
    Private Const CONVERSION_FORCE_PASSTHRU As Integer = -2
    Private Const CONVERSION_FORCE_FAILURE As Integer = -3
    Private Const CONVERSION_SECONDARY_FAILURE As Integer = -4

    Public m_resultMsg As String
    Public m_resultExtension As String
    Public m_resultFormat As String
    Public m_resultFile As String
    Public m_resultCode As Integer

    ' Possible future expansion and general-use:
    Public m_additionalData As String

    ''' <summary>
    ''' A Nothing message becomes "!csStepSuccess" whatever the code, and a Nothing format becomes
    ''' "application/unknown". A Nothing file leaves the earlier file and extension unchanged. For
    ''' example, setSuccessfulResults("application/postscript", "out.ps") followed by
    ''' setFailure("x") leaves code -3, format "application/unknown", and file still "out.ps".
    ''' </summary>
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
        ' This is :NO: an exact inverse to setFailure() because we don't have a user-message
        ' A step already marked incomplete keeps its code and message.
        If m_resultCode = CONVERSION_FORCE_INCOMPLETE Then
            ' In the incomplete case the existing message and code 5 are reused, but the format,
            ' file and extension are still updated.
            setResults(m_resultMsg, resultFormat, resultFile, m_resultCode)
        Else
            setResults(Nothing, resultFormat, resultFile, CONVERSION_GEN_SUCCESS)
        End If
    End Sub

    Public Sub setIncomplete(ByVal msg As String)
        CommunicationUtils.writeLogEntry(msg)

        ' This can be a success or failure (not sure that incomplete is strictly defined)
        setResults(msg, Nothing, Nothing, CONVERSION_FORCE_INCOMPLETE)
    End Sub

    Public Sub setFailure(ByVal msg As String)
        CommunicationUtils.writeLogEntry(msg)

        ' Setting custom failures to be CONVERSION_FORCE_FAILURE
        setResults(msg, Nothing, Nothing, CONVERSION_FORCE_FAILURE)
    End Sub

    ''' <summary>
    ''' The message and file path pass through convertToJavaStylePath before storing.
    ''' m_additionalData is never assigned in this class, so it holds whatever a caller set.
    ''' </summary>
    Public Sub publishResults(ByVal resultPath As String)
        Dim resultsBinder As New DataBinder()
        resultsBinder.putLocal("ErrorStatusCode", m_resultCode.ToString())
        resultsBinder.putLocal("LastErrorDescription", FileUtils.convertToJavaStylePath(m_resultMsg))
        resultsBinder.putLocal("OutExtension", m_resultExtension)
        resultsBinder.putLocal("OutFormat", m_resultFormat)
        resultsBinder.putLocal("ResultFilePath", FileUtils.convertToJavaStylePath(m_resultFile))
        resultsBinder.putLocal("AdditionalData", m_additionalData)
        DataBinderSerializer.serializeDataBinder(resultPath, resultsBinder)
        Console.WriteLine("Results binder: " & resultsBinder.ToString)
    End Sub
End Class

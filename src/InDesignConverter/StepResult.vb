' Holds the outcome of one conversion step and writes it out as a DataBinder file. Converters call
' setSuccessfulResults, setFailure or setIncomplete, and each of these fills the fields through
' setResults with a fixed code. publishResults then serialises those fields under fixed keys to a
' given path.
Imports System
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
    ''' "application/unknown", while a Nothing file leaves the file and extension from any earlier
    ''' call unchanged. For example, setFailure("x") gives code -3 and format application/unknown
    ''' but keeps a file set earlier.
    ''' </summary>
    Public Sub setResults(ByVal resultMsg As String, ByVal resultFormat As String, ByVal resultFile As String,
                          ByVal resultCode As Integer)
        If IsNothing(resultMsg) Then
            resultMsg = "!csStepSuccess"
        End If
        If Not IsNothing(resultFile) Then
            Me.m_resultFile = resultFile
            Me.m_resultExtension = FileUtils.getExtension(resultFile)
        End If
        If IsNothing(resultFormat) Then
            Me.m_resultFormat = "application/unknown"
        Else
            Me.m_resultFormat = resultFormat
        End If
        Me.m_resultMsg = resultMsg
        Me.m_resultCode = resultCode
    End Sub

    Public Sub setSuccessfulResults(ByVal resultFormat As String, ByVal resultFile As String)
        setResults(Nothing, resultFormat, resultFile, CONVERSION_GEN_SUCCESS)
    End Sub

    ''' <summary>
    ''' Both log the message first; incomplete uses code 5 and failure uses -3, against 1 for
    ''' success.
    ''' </summary>
    Public Sub setIncomplete(ByVal msg As String)
        CommunicationUtils.writeLogEntry(msg)
        setResults(msg, Nothing, Nothing, CONVERSION_FORCE_INCOMPLETE)
    End Sub

    Public Sub setFailure(ByVal msg As String)
        CommunicationUtils.writeLogEntry(msg)
        setResults(msg, Nothing, Nothing, CONVERSION_FORCE_FAILURE)
    End Sub

    Public Sub publishResults(ByVal resultPath As String)

        Dim resultBinder As DataBinder = New DataBinder()

        ' The code is written as text, for example "-3" after a failure.
        resultBinder.putLocal("ErrorStatusCode", Me.m_resultCode.ToString())
        resultBinder.putLocal("LastErrorDescription", FileUtils.convertToJavaStylePath(Me.m_resultMsg))
        resultBinder.putLocal("OutExtension", Me.m_resultExtension)
        resultBinder.putLocal("OutFormat", Me.m_resultFormat)
        resultBinder.putLocal("ResultFilePath", FileUtils.convertToJavaStylePath(Me.m_resultFile))
        resultBinder.putLocal("AdditionalData", Me.m_additionalData)

        DataBinderSerializer.serializeDataBinder(resultPath, resultBinder)

        System.[Console].WriteLine("Results binder: " & resultBinder.ToString())
    End Sub

End Class

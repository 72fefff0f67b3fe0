' Runs one MS Snapshot conversion as soon as the form loads and then ends the program. Loading
' creates a ConversionHelper and, only if its engine starts, reads the landscape setting and
' converts. Converting points the system printer at the helper, has the viewer control print the
' input snapshot, and checks that the printer port file now exists. The result, success as
' PostScript or a failure message, goes into the helper's StepResult.
Imports System

Friend Class SnapshotFrm
    Inherits System.Windows.Forms.Form

    Private m_helper As ConversionHelper = Nothing

    '--------------------------------------------------------------------------------
    ' Private members
    '--------------------------------------------------------------------------------
    Private m_printLandscape As Boolean

    <STAThread()>
    Public Shared Sub Main()
        Application.Run(My.Forms.SnapshotFrm)
    End Sub

    Private Sub Form1_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            ' The helper is created inside the Try so that Catch and Finally must test it for
            ' Nothing; if the constructor throws, no failure is recorded.
            m_helper = New ConversionHelper()
            ' When initEngine returns False, nothing is converted or recorded here, but Finally
            ' still unloads.
            If m_helper.initEngine() Then
                loadPrivateSettings()
                convert()
            End If
        Catch e As Exception
            Console.WriteLine(e.ToString())
            If Not IsNothing(m_helper) Then m_helper.m_results.setFailure("!csNativeGeneralError," & e.Message)
        Finally
            ' Finally always unloads, and the End statement that follows stops the whole process,
            ' so the form never stays open for the user.
            If Not IsNothing(m_helper) Then
                m_helper.unloadConversion()
            End If

            End
        End Try
    End Sub

    Private Sub loadPrivateSettings()
        m_printLandscape = m_helper.m_binder.getBoolSetting("PrintMSSnapshotInLandscape", True)
    End Sub

    Private Sub convert()
        CommunicationUtils.updateStatus("!csNativeConverterLoaded,MSSnapshot")

        ' If the printer cannot be set, convert returns without recording a failure itself.
        If Not PrinterUtils.setSystemPrinterToRefine(m_helper) Then
            Exit Sub
        End If

        Try
            Dim psFilePath As String = m_helper.m_printerPortPath
            ' Old output is deleted first so that the existence check after printing reflects only
            ' this print job.
            FileUtils.deleteFile(psFilePath)

            CommunicationUtils.writeLogEntry("!drOpenNativeFile,MSSnapshot")

            m_viewerCtrl.SnapshotPath = m_helper.m_inFile

            CommunicationUtils.writeLogEntry("!drNativeWritingToPrinter")

            m_viewerCtrl.PrintSnapshot(False)

            CommunicationUtils.writeLogEntry("!drNativeDoneWithPrinter")

            ' A missing output file counts as failure even when printing raised no
            ' error.
            If FileUtils.checkPath(psFilePath) = FileUtils.PATH_NOT_EXIST Then
                m_helper.m_results.setFailure("!csNativeNoOutputError,MSSnapshot")
            Else
                m_helper.m_results.setSuccessfulResults("application/postscript", psFilePath)
            End If

            CommunicationUtils.writeLogEntry("!drFinishedNativeStep,MSSnapshot")
        Catch e As System.Exception
            m_helper.m_results.setFailure("!csNativeGeneralError," & e.Message)
            Console.WriteLine(e.StackTrace)
        End Try
    End Sub

End Class

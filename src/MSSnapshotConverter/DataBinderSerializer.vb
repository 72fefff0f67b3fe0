' Reads and writes DataBinders as line-based text files. loadBinder loads and trims the whole
' file, then pulls lines off its front with getLine. It skips ahead to the "@Properties LocalData"
' header, checking any "<?hda" line for a version, and then stores key=value lines until "@end". A
' version starting with "10" sets the shared m_useNativeWinEncoding flag. serializeDataBinder
' later reads that flag to choose Encoding.Default over UTF-8, so a load must come before the
' write for the flag to matter.
Option Strict On
Imports System.IO
Imports System.Text

Friend Module DataBinderSerializer

    ''' <summary>
    ''' Module-wide flag, set by parseVersion or by ConversionHelper when ForceUseWinNativeEncoding
    ''' is on.
    ''' </summary>
    Public m_useNativeWinEncoding As Boolean = False

    Public Function loadBinder(ByRef binder As DataBinder, ByVal path As String) As Boolean
        Dim basePath As String = FileUtils.convertToDosPath(path)
        Dim srcStr As String = loadFile(basePath)
        ' loadFile returns an empty string both for an empty file and for any read failure, so
        ' both cases return False.
        If srcStr = String.Empty Then
            Return False
        End If
        Dim reachedLocalData As Boolean = False
        Dim srcVal As String
        Dim key As String
        Dim value As String
        reachedLocalData = False
        ' Seeded with a value other than "@end" so the While body runs at least once.
        srcVal = "IDCSTART"
        While srcVal <> "@end"
            ' The header search runs only on the first pass, because reachedLocalData stays True
            ' afterwards.
            If Not reachedLocalData Then
                Do
                    ' don't continue processing the file until we are in the local data area
                    ' A file that ends before the LocalData header, or before @end, is not loaded.
                    If srcStr = String.Empty Then Return False
                    srcVal = getLine(srcStr)
                    If srcVal.StartsWith("<?hda") Then
                        parseVersion(srcVal)
                    End If

                Loop While Not srcVal.StartsWith("@Properties LocalData")
            End If
            reachedLocalData = True
            If srcStr = String.Empty Then Return False
            srcVal = getLine(srcStr)
            If Len(srcVal) > 0 Then
                ' Lines starting with # are comments, and lines with no "=" are ignored, including
                ' "@end" itself. The line is split at the first "=", so "a =b=c" gives key "a "
                ' and value "b=c", and "a=" gives an empty value.
                If Not srcVal(0) = "#" Then
                    Dim eq As Integer = InStr(srcVal, "=")
                    If eq > 0 Then
                        key = Mid(srcVal, 1, eq - 1)
                        If eq < Len(srcVal) Then
                            value = Mid(srcVal, eq + 1)
                        Else
                            value = ""
                        End If
                        binder.putLocal(key, value)
                    End If

                End If ' not a comment
            End If ' some data at all on the line
        End While
        Return True
    End Function

    Private Sub parseVersion(ByVal line As String)
        ' valueStart points just past version=" and valueEnd at the next quote, so version="10" yields
        ' "10".
        Dim valueStart As Integer = InStr(line, "version=""") + "version=""".Length
        Dim valueEnd As Integer = InStr(valueStart + 1, line, """")
        Dim vsn As String = Mid(line, valueStart, valueEnd - valueStart)
        Console.WriteLine("read hda version as: " + vsn)
        ' Only the prefix is tested, so any version beginning with "10" also switches the
        ' encoding.
        If vsn.StartsWith("10") Then
            ' we use native windows encoding since for support of chinese
            ' we did not choose to  upgrade the actual DataBinder yet.
            m_useNativeWinEncoding = True

        End If
    End Sub

    Private Function loadFile(ByVal path As String) As String
        Dim ret As String
        Dim src As FileStream = Nothing
        Dim reader As StreamReader = Nothing
        Dim data As String

        ret = String.Empty
        Try
            ' An open failure, for example when the file is locked by another process, is caught
            ' below and leaves ret empty.
            src = New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.None)
            reader = New StreamReader(src)
            data = reader.ReadToEnd()
            ' Trimming removes leading blank lines and trailing white space before parsing.
            ret = data.Trim()

        Catch e As Exception
            Console.WriteLine(e.ToString())
        Finally
            If Not IsNothing(src) Then
                reader.Close()
                src.Close()
            End If
        End Try
        Return ret

    End Function

    ''' <summary>
    ''' Returns the trimmed text up to the first CR or LF and cuts the data just past that one break
    ''' character. For "a=1" CR LF "b=2" the first call returns "a=1" and leaves LF "b=2". The next
    ''' call returns "" and leaves "b=2", and loadBinder skips the empty line.
    ''' </summary>
    Private Function getLine(ByRef data As String) As String
        Dim dLen As Integer
        Dim ret As String
        Dim ch As Char
        Dim ix As Integer
        Dim eol As Boolean

        dLen = Len(data)

        ix = 0
        ch = data(ix)
        eol = False
        ret = ""
        Do While Not eol
            If ch = ControlChars.Lf Or ch = ControlChars.Cr Then
                eol = True
            Else
                ret = ret & ch
                ix = ix + 1
                If ix < dLen Then
                    ch = data(ix)
                Else
                    eol = True
                End If
            End If

        Loop

        getLine = Trim(ret)
        ' Mid is 1-based, so ix + 2 starts after the break character. At the end of the data, ix +
        ' 2 lies beyond the string and Mid returns "".
        data = Mid(data, ix + 2)

    End Function

    ''' <summary>
    ''' serialize the data binder to the given path;
    ''' do not consider the data binder as null
    ''' </summary>
    Public Function serializeDataBinder(ByVal path As String, ByVal binder As DataBinder) As Boolean

        ' getDirectory appends a backslash, and the other overload then turns every slash into a
        ' forward slash.
        Dim dir As String = FileUtils.getDirectory(path)
        Dim fileName As String = FileUtils.getName(path)
        Return serializeDataBinder(dir, fileName, binder)

    End Function

    Public Function serializeDataBinder(ByVal dir As String, ByVal file As String, ByVal binder As DataBinder) As Boolean

        Dim serData As String = binder.ToString()

        Dim path As String
        Dim dest As FileStream = Nothing
        Dim writer As StreamWriter = Nothing

        ' Ensures a trailing "/" so that plain concatenation forms the full path.
        dir = FileUtils.directorySlashes(dir)
        path = dir & file
        Try

            If Not m_useNativeWinEncoding Then
                dest = New FileStream(path, FileMode.Create, FileAccess.Write, FileShare.None)
                writer = New StreamWriter(dest, Encoding.UTF8)
            Else
                ' Here the StreamWriter opens the file itself, so dest stays Nothing.
                writer = New StreamWriter(path, False, Encoding.Default)
            End If


            writer.Write(serData)
            writer.Flush()
            ' Finally still runs after this Return. On an exception the function falls through and
            ' returns False, the Boolean default.
            Return True

        Catch e As Exception
            Console.WriteLine(e.ToString())
        Finally
            If Not IsNothing(writer) Then
                writer.Close()
            End If

            If Not IsNothing(dest) Then
                dest.Close()
            End If
        End Try
    End Function

End Module

Option Strict On
Imports System.IO
Friend Module FileUtils
    ' used in checkPath; DosApp
    Public Const PATH_NOT_EXIST As Integer = 0 ' def (as an integer)
    Public Const PATH_IS_DIRECTORY As Integer = 1
    Public Const PATH_IS_READ_ONLY_FILE As Integer = 2
    Public Const PATH_IS_WRITABLE_FILE As Integer = 3

    Public Function convertToDosPath(ByVal path As String) As String
        Dim start As Integer
        Dim ret As String

        ' Each "/\@" loses its backslash, then each remaining "\@" does the same, and finally "/"
        ' becomes "\". Example: c:/\@dir becomes c:/@dir, then c:\@dir. A match at position 1 ends
        ' the loop, which leaves any later matches in place.
        start = InStr(path, "/\@")
        Do While start > 1

            Dim head As String = Mid(path, 1, start)
            Dim tail As String = Mid(path, start + 2)
            path = head & tail
            start = InStr(path, "/\@")
        Loop

        start = InStr(path, "\@")
        Do While start > 1
            Dim head As String = Mid(path, 1, start - 1)
            Dim tail As String = Mid(path, start + 1)
            path = head & tail
            start = InStr(path, "\@")
        Loop

        ret = Replace(path, "/", "\")
        ' A leading run of three or four backslashes is then cut down to two.
        ret = cleanUncPath(ret)
        Return ret

    End Function

    Public Function convertToJavaStylePath(ByVal path As String) As String
        Dim ret As String

        ret = Replace(path, "\", "/")

        Return ret

    End Function

    Public Function directorySlashes(ByVal path As String) As String
        Dim buff As String
        buff = Replace(path, "\", "/")

        Dim c As Char
        ' path must not be empty, or Len - 1 indexes -1 and throws. Example: c:\out becomes
        ' c:/out/.
        c = buff(Len(buff) - 1)
        If Not (CStr(c) = "/") Then
            buff = buff & "/"
        End If
        Return buff
    End Function

    ''' <summary>
    ''' replace '\\\\' and '\\\' with '\\'
    ''' </summary>
    Private Function cleanUncPath(ByVal path As String) As String
        Dim pretty As String = path 'by default we just return the path passed in
        Dim firstThree As String = Microsoft.VisualBasic.Left(path, 3)
        Dim firstFour As String = Microsoft.VisualBasic.Left(path, 4)
        Dim start As Integer = 0
        ' Four is tested before three; otherwise "\\\\x" would match three and come out as "\\\x".
        If firstFour = "\\\\" Then
            start = 4
        ElseIf firstThree = "\\\" Then
            start = 3
        End If

        If start > 0 Then
            Dim rest As String = Mid(path, start + 1)
            pretty = "\\" & rest
        End If
        Return pretty
    End Function

    ''' <summary>
    ''' Given a file name determines if the file name is valid for writing to.
    ''' Note: this function does not handle all potential errors;  such as
    '''   the case where the path length is too long;
    ''' </summary>
    ''' <param name="fName">the path name to check; may be null or empty</param>
    ''' <returns>
    ''' PATH_IS_DIRECTORY if this is the name of an existing directory
    ''' PATH_IS_WRITABLE_FILE if this is a potentially writable file path
    ''' PATH_IS_READ_ONLY_FILE if this is a read-only file
    ''' PATH_NOT_EXIST if none of the above.
    ''' </returns>
    Public Function checkPath(ByVal fName As String) As Integer
        Dim ret As Integer = PATH_NOT_EXIST

        If System.IO.File.Exists(fName) Then
            Dim fInfo As FileInfo = New FileInfo(fName)
            If Not fInfo.IsReadOnly() Then
                ret = PATH_IS_WRITABLE_FILE
            Else
                ret = PATH_IS_READ_ONLY_FILE
            End If
        Else
            ' see if it is a directory
            Dim dirInfo As New DirectoryInfo(fName)
            If dirInfo.Exists Then
                ret = PATH_IS_DIRECTORY
            End If
        End If

        Return ret

    End Function

    Public Function getName(ByVal path As String) As String
        Dim finfo As FileInfo
        finfo = New FileInfo(path)
        getName = finfo.Name
    End Function

    Public Function getDirectory(ByVal path As String) As String
        Dim finfo As FileInfo
        finfo = New FileInfo(path)
        ' The result always ends in "\". For a file in a root such as C:\, DirectoryName already
        ' ends in one, so the result has two.
        getDirectory = finfo.DirectoryName & "\"
    End Function

    Public Function getExtension(ByVal path As String) As String
        Dim ret As String
        Dim finfo As FileInfo = New FileInfo(path)
        ret = finfo.Extension
        ' FileInfo.Extension includes the dot, which is removed here; a file with no extension
        ' gives "".
        If ret.StartsWith(".") Then
            ret = ret.Substring(1)
        End If

        Return ret
    End Function


    Public Function changeFileExtension(ByVal path As String, ByVal newExt As String) As String
        ' Only a dot after the last separator starts an extension, so for c:\a.b\file with txt the
        ' result is c:\a.b\file.txt. A dot at index 0 is not treated as an extension start.
        Dim pos As Integer = path.LastIndexOf(".")
        If (pos > 0 AndAlso pos > path.LastIndexOfAny(New Char() {"\"c, "/"c})) Then
            Dim pref As String = path.Substring(0, pos)
            Return pref & "." & newExt
        Else
            Return path & "." & newExt
        End If
    End Function
    Public Function isFileAccessible(ByVal path As String) As Boolean
        Dim count As Integer = 0
        writeLogEntry("!csWaitingForFileAccess," & path)
        ' Polls every 100 ms and gives up after 101 failed checks, which is about 10 seconds of
        ' sleep plus the time spent checking.
        Do Until checkForExclusiveAccess(path)
            System.Threading.Thread.Sleep(100)
            count = count + 1
            If count > 100 Then
                writeLogEntry("!csWaitingFailedForFileAccess," & path)
                Return False
            End If
        Loop
        writeLogEntry("!csWaitingObtainedFileAccess," & path)
        Return True

    End Function
    ''' <summary>
    ''' used by isFileAccessible to see if 
    ''' the file path is available for writing
    ''' </summary>
    Public Function checkForExclusiveAccess(ByVal filePath As String) As Boolean

        Dim gotAccess As Boolean = True
        Dim inStrm As FileStream = Nothing
        Try
            ' With FileMode.Open and write access, a missing file, a read-only file or one open
            ' elsewhere all count as no access, and each failure prints its exception.
            inStrm = New FileStream(filePath, FileMode.Open, FileAccess.Write, FileShare.None)


        Catch ex As Exception
            Console.WriteLine(ex.ToString)

            gotAccess = False
        Finally
            If Not IsNothing(inStrm) Then
                inStrm.Close()
            End If
        End Try

        checkForExclusiveAccess = gotAccess
    End Function
    ''' <summary>
    ''' given a file path, check to see if the path
    ''' exists (e.g., file, directory is present)
    ''' </summary>
    ''' <param name="filePath">a potentially invalid path</param>
    ''' <returns>true if path is present; false if not</returns>
    Public Function isPathPresent(ByVal filePath As String) As Boolean
        Dim fInfo As FileInfo = New FileInfo(filePath)
        ' FileInfo.Exists is false for a directory, so a directory path returns False here.
        Return fInfo.Exists()
    End Function

    ''' <summary>
    ''' delete the file at the path identified
    ''' </summary>
    ''' <param name="filePath">the full path to the file</param>
    ''' <returns>true if deletion succeeds, false if not</returns>
    Public Function deleteFile(ByVal filePath As String) As Boolean
        Try
            Dim fInfo As FileInfo = New FileInfo(filePath)
            fInfo.Delete()
            ' A missing path also returns True, because deleting a file that does not exist does
            ' not throw.
            Return Not fInfo.Exists

        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
        ' would hit if we caught exception
        Return False
    End Function

End Module

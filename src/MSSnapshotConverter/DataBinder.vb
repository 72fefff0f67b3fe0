' Holds string key/value pairs in a Hashtable and offers typed reads that fall back to defaults.
' ToString renders the pairs as the "@Properties LocalData" … "@end" block that
' DataBinderSerializer.loadBinder parses and serializeDataBinder writes out.
Option Strict On
Imports System.Collections
Imports System.Runtime.InteropServices

<System.Runtime.InteropServices.ComVisible(False)> Public Class DataBinder

    Private m_localData As Hashtable

    Public Sub New()
        m_localData = New Hashtable
    End Sub

    ''' <summary>
    ''' Hashtable.Add throws on an existing key, so the old entry is removed first and a duplicate
    ''' key simply replaces its value.
    ''' </summary>
    Public Sub putLocal(ByVal key As String, ByVal value As String)
        If m_localData.ContainsKey(key) Then
            m_localData.Remove(key)
        End If
        m_localData.Add(key, value)
    End Sub

    Public Function getLocal(ByVal key As String) As String
        ' A missing key yields Nothing.
        Return CStr(m_localData(key))
    End Function

    Public Function getLocal(ByVal key As String, ByRef deft As String) As String
        Dim ret As String = getLocal(key)
        ' In VB, comparing a String to Nothing also matches "", so both a missing key and an empty
        ' value return deft.
        If ret = Nothing Then
            ' the data binder will return an empty string, not nothing
            ret = deft
        End If
        Return ret

    End Function
    ''' <summary>
    ''' get the value of the key as a bool; 
    ''' if does not exist, return def (False when not given)
    ''' </summary>
    Public Function getBoolSetting(ByVal key As String, Optional ByVal def As Boolean = False) As Boolean
        Dim ret As String = getLocal(key)
        Return StringUtils.convertToBool(ret, def)
    End Function

    Public Function getIntSetting(ByVal key As String, ByVal def As Integer) As Integer
        Dim val As String = getLocal(key)
        ' A missing or empty value returns def. A non-numeric value such as "12x" fails
        ' Integer.Parse, is reported on the console and also returns def.
        If val = Nothing Then
            Return def
        End If
        Dim ret As Integer
        Try
            ret = Integer.Parse(val)
        Catch ex As Exception
            ' we will log a warning here
            Console.WriteLine("the " & key & " key was not a valid int....using default: " & def.ToString())
            ret = def
        End Try
        Return ret

    End Function

    Public Function getLocalData() As Hashtable
        ' Returns the live table, so changes made by the caller change this binder.
        Return m_localData
    End Function

    Public Overrides Function ToString() As String
        Dim ret As String
        Dim entry As DictionaryEntry

        ret = "@Properties LocalData" & vbCrLf
        Dim myEnu As IDictionaryEnumerator = m_localData.GetEnumerator()
        ' Lines come out in Hashtable enumeration order, not insertion order.
        While (myEnu.MoveNext())
            entry = CType(myEnu.Current, DictionaryEntry)
            Dim key As String = CStr(entry.Key)
            Dim value As String = CStr(entry.Value)
            ret = ret & key & "=" & value & vbCrLf
        End While
        ret = ret & "@end" & vbCrLf
        Return ret
    End Function

End Class

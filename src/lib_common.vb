' Reads and writes INI settings through the kernel32 private-profile functions. Settings travel in
' Hashtables whose keys encode "section.key.type", with type int, str or bool. write_ini_file
' stores bools as 1 or 0, and read_ini_file turns nonzero back into True. read_ini_int and
' read_ini_str wrap read_ini_file for a single key.
Imports System.Text
Imports System.IO
Imports System.Runtime.InteropServices

Module lib_common

    'kernel32.dll のAPIを呼び出してINIファイルにアクセスする
    Public Declare Auto Function GetPrivateProfileString Lib "KERNEL32.DLL" _
            (ByVal lpAppName As String, _
            ByVal lpKeyName As String, _
            ByVal lpDefault As String, _
            ByVal lpReturnedString As StringBuilder, _
            ByVal nSize As Integer, _
            ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Declared without Auto, so its strings are marshalled as ANSI, unlike the two reading
    ''' functions.
    ''' </summary>
    Public Declare Function WritePrivateProfileString Lib "KERNEL32.DLL" _
            (ByVal lpAppName As String, _
            ByVal lpKeyName As String, _
            ByVal lpString As String, _
            ByVal lpFileName As String) As Integer

    Public Declare Auto Function GetPrivateProfileInt Lib "KERNEL32.DLL" (ByVal lpAppName As String, ByVal lpKeyName As String, _
        ByVal nDefault As Integer, ByVal lpFileName As String) As Integer

    Public Function bool2int(ByVal flag As Boolean) As Integer
        Dim ret As Integer = 0

        If flag Then
            ret = 1
        End If

        Return ret
    End Function
    ''' <summary>
    ''' Any nonzero value counts as True.
    ''' </summary>
    Public Function int2bool(ByVal v As Integer) As Boolean
        Dim ret As Boolean = False

        If v <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Writes every entry whose key splits into at least three dot-separated parts; parts after the
    ''' third are ignored. The result becomes True once one such key is seen, whatever the API
    ''' returns, and an exception on one entry is caught so the remaining entries are still written.
    ''' Returns False for a Nothing or empty table.
    ''' </summary>
    Public Function write_ini_file(ByVal fname As String, ByVal ht As Hashtable) As Boolean
        Dim ret As Boolean = False

        If ht Is Nothing Then
            Return ret
        End If

        If ht.Count > 0 Then
            Dim tmp_str As String
            Dim st() As String
            Dim sep As String = "."
            Dim sec_name, key_name, type_name As String
            Dim tmp_value As Object
            Dim tmp_bool As Boolean
            Dim w As Integer

            For Each tmp_str In ht.Keys
                st = Split(tmp_str, sep)
                If st.Length >= 3 Then
                    ret = True
                    sec_name = st(0)
                    key_name = st(1)
                    type_name = st(2)

                    Try
                        If type_name = "bool" Then
                            ' Converting to Boolean first means any value readable as a Boolean is
                            ' written as 1 or 0.
                            tmp_bool = ht.Item(tmp_str)
                            If tmp_bool Then
                                tmp_value = 1
                            Else
                                tmp_value = 0
                            End If
                        Else
                            tmp_value = ht.Item(tmp_str)
                        End If

                        ' Non-bool values are converted to their string form for the call, so an
                        ' int 5 is written as "5".
                        w = WritePrivateProfileString(sec_name, key_name, tmp_value, fname)
                    Catch ex As Exception

                    End Try
                End If
            Next
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Returns 0 when the file is missing; a key without three parts leaves no entry, and the
    ''' Nothing from ht.Item converts to 0.
    ''' </summary>
    Public Function read_ini_int(ByVal fname As String, ByVal str As String) As Integer
        Dim ret As Integer = 0
        Dim ht As New Hashtable
        Dim key() As String = {str}

        If Not read_ini_file(fname, key, ht) Then
            Return ret
        End If

        Return ht.Item(str)
    End Function
    ''' <summary>
    ''' Returns "" when the file is missing, but Nothing when the key has fewer than three parts.
    ''' </summary>
    Public Function read_ini_str(ByVal fname As String, ByVal str As String) As String
        Dim ret As String = ""
        Dim ht As New Hashtable
        Dim key() As String = {str}

        If Not read_ini_file(fname, key, ht) Then
            Return ret
        End If

        Return ht.Item(str)
    End Function

    ''' <summary>
    ''' ht is ByRef, so a table created here for a Nothing argument reaches the caller, and existing
    ''' entries for the same keys are overwritten. Returns True whenever the file exists and key is
    ''' non-empty, even if no key could be read.
    ''' </summary>
    Public Function read_ini_file(ByVal fname As String, ByVal key() As String, ByRef ht As Hashtable) As Boolean
        '引数が異常な場合は終了
        If key Is Nothing OrElse key.Length <= 0 Then
            Return False
        End If

        'ハッシュテーブルが指定されていない場合新規作成
        If ht Is Nothing Then
            ht = New Hashtable
        End If

        'ファイルが存在しない場合終了
        If Not File.Exists(fname) Then
            Return False
        End If

        Dim ret As Boolean = False
        Dim tmp_str As String

        Dim w As Integer
        Dim sb As StringBuilder
        Dim sec_name, key_name, type_name As String
        Dim st() As String
        Dim sep As String = "."
        Dim tmp_val As Object

        sb = New StringBuilder()
        ' GetPrivateProfileString cuts longer values to fit this 256-character buffer, terminator
        ' included.
        sb.Capacity = 256

        For i = 0 To key.Length - 1
            tmp_str = key(i)

            st = Split(tmp_str, sep)
            If st.Length >= 3 Then
                sec_name = st(0)
                key_name = st(1)
                type_name = st(2)
                tmp_val = Nothing

                ' Missing keys read as 0, or as "" for str, because those are the defaults passed;
                ' any other type leaves tmp_val Nothing, so no entry is stored.
                If type_name = "int" Then
                    tmp_val = GetPrivateProfileInt(sec_name, key_name, 0, fname)
                ElseIf type_name = "str" Then
                    w = GetPrivateProfileString(sec_name, key_name, "", sb, sb.Capacity, fname)
                    tmp_val = sb.ToString
                ElseIf type_name = "bool" Then
                    tmp_val = GetPrivateProfileInt(sec_name, key_name, 0, fname)
                    If tmp_val <> 0 Then
                        tmp_val = True
                    Else
                        tmp_val = False
                    End If
                Else
                    'ありえないケース
                End If

                '値が取得できていれば連想配列に保持
                If Not tmp_val Is Nothing Then
                    If ht.ContainsKey(key(i)) Then
                        ht.Item(key(i)) = tmp_val
                    Else
                        ht.Add(key(i), tmp_val)
                    End If
                End If
            End If
        Next

        Return True
    End Function
End Module

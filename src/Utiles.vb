' Helpers for parsing delimited strings, splitting and joining file paths, and creating or
' deleting files and folders without raising errors. Option Compare Text makes the Like test in
' WithoutExtension ignore case.
Option Compare Text
Option Strict On
Option Explicit On 
Imports System
Imports Microsoft.VisualBasic

Module Utiles

    ''' <summary>
    ''' Removes the first field from s (ByRef) and returns it trimmed. For example, "a; b;c" returns
    ''' "a" and leaves "b;c". With no separator, the whole trimmed string is returned and s becomes
    ''' empty.
    ''' </summary>
    Public Function Extract(ByRef s As String, Optional ByVal separ As String = ";") As String
        Dim p As Integer
        Dim x As String
        p = InStr(s, separ, CompareMethod.Text)
        If p = 0 Then
            p = Len(s) + 1
        End If
        x = Trim(Left$(s, p - 1))
        s = Trim(Mid$(s, p + Len(separ)))
        Extract = x
    End Function


    Private Sub RmDirSafe(ByVal aPath As String)
        ' Paths of four characters or fewer are skipped.
        If Len(aPath) > 4 Then
            KillSafe(System.IO.Path.Combine(aPath, "*.*"))
            On Error Resume Next
            RmDir(aPath)
            Err.Clear()
        End If
    End Sub

    Public Function GetFileNameFromPath(ByVal Path As String) As String
        Dim k As Integer
        k = InStrRev(Path, "\", , CompareMethod.Text)
        If k < 0 Then k = 0
        GetFileNameFromPath = Mid(Path, k + 1)
    End Function

    Public Function GetFileExtension(ByVal Path As String) As String
        Dim k As Integer
        k = InStrRev(Path, ".", , CompareMethod.Text)
        ' A dot before the last slash, or no dot at all, sets k to the length, so the result is
        ' empty. For example, "C:\d.x\file" gives "" and "a.txt" gives "txt".
        If k <= InStrRev(Path, "\") Or k <= InStrRev(Path, "/") Then k = Len(Path)
        GetFileExtension = Mid(Path, k + 1)
    End Function

    Public Function WithoutExtension(ByVal FileName As String) As String
        ' Only three-letter extensions are stripped, so "report.docx" comes back unchanged.
        If (Right(FileName, 4) Like ".???") Then
            WithoutExtension = Left(FileName, Len(FileName) - 4)
        Else
            WithoutExtension = FileName
        End If
    End Function

    Public Sub CheckMakeDir(ByVal Path As String)
        Dim ex As Exception
        ' A failure is shown in a message box rather than thrown, so callers continue.
        If System.IO.Directory.Exists(Path) = False Then
            Try
                System.IO.Directory.CreateDirectory(Path)
            Catch ex
                MsgBox(ex.ToString + " creating path " + Path, MsgBoxStyle.Critical, "Grial Call")
            End Try
        End If
    End Sub

    <DebuggerStepThrough()>
    Public Function MakePath(ByVal a As String, ByVal b As String) As String
        ' Joins with exactly one separator: "C:\x\" and "\y" give "C:\x\y", and so do "C:\x" and
        ' "y". An empty a returns b as it is.
        If a <> "" Then
            Dim fRight As Boolean = (Right(a, 1) = "\") Or (Right(a, 1) = "/")
            Dim fLeft As Boolean = (Left(b, 1) = "\") Or (Left(b, 1) = "/")
            If fRight And fLeft Then
                a = Left(a, Len(a) - 1)
            ElseIf Not fRight And Not fLeft Then
                a = a & "\"
            End If
        End If
        MakePath = a & b
    End Function

    Public Function KillSafe(ByVal Path As String) As Boolean
        On Error Resume Next
        If Len(Path) > 6 Then
            If My.Computer.FileSystem.FileExists(Path) Then
                Kill(Path)
                ' Returns True only when an existing file was deleted without error. Missing files
                ' and paths of six characters or fewer return False.
                KillSafe = (Err.Number = 0)
                Err.Clear()
            End If
        End If
    End Function


End Module

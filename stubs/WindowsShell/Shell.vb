' Stand-in for the Windows command shell (cmd.exe), for "cmd /c <file.bat>" as 007 runs its backup batch files.
' Each line of the file is run in order: a drive change ("c:") does nothing, there being one file system here;
' "cd <folder>" changes the current folder; any other line starts a program with its arguments and waits for it.
' %NAME% is the environment variable NAME (empty when unset) and %% a single %. A folder or argument written as a
' Windows path (\x\y or c:\x\y) becomes the path of this machine. The program is looked for in the current folder,
' then on the PATH; "name.exe" is also tried as "name". The exit code is the last program's.
Imports System.Text.RegularExpressions

Module Shell
    Private lastExit As Integer = 0

    Function Main(args As String()) As Integer
        For Each line As String In IO.File.ReadAllLines(LocalPath(String.Join(" ", args.Skip(1))))
            Run(line)
        Next
        Return lastExit
    End Function

    Private Sub Run(line As String)
        line = Regex.Replace(line, "%%|%([^%]+)%", Function(m) If(m.Value = "%%", "%", If(Environment.GetEnvironmentVariable(m.Groups(1).Value), ""))).Trim()
        If line = "" OrElse Regex.IsMatch(line, "^[A-Za-z]:$") Then Return
        Dim words As List(Of String) = Split(line)
        If words(0).ToLowerInvariant() = "cd" Then
            IO.Directory.SetCurrentDirectory(LocalPath(String.Join(" ", words.Skip(1))))
            Return
        End If
        ' Mono reads the argument string with the rules of a POSIX shell, so each argument goes in single quotes.
        Dim info As New ProcessStartInfo(words(0), String.Join(" ", words.Skip(1).Select(Function(w) "'" & LocalPath(w).Replace("'", "'\''") & "'"))) With {.UseShellExecute = False}
        Dim program As Process
        Try
            program = Process.Start(info)
        Catch ex As ComponentModel.Win32Exception When words(0).EndsWith(".exe", StringComparison.OrdinalIgnoreCase)
            info.FileName = words(0).Substring(0, words(0).Length - 4)
            program = Process.Start(info)
        End Try
        program.WaitForExit()
        lastExit = program.ExitCode
    End Sub

    ' A Windows path as a path of this machine; other words stay as they are.
    Private Function LocalPath(word As String) As String
        If Not Regex.IsMatch(word, "^([A-Za-z]:)?\\") Then Return word
        Return Regex.Replace(word, "^[A-Za-z]:", "").Replace("\"c, "/"c)
    End Function

    ' Splits a command line into words as Windows programs read theirs: blanks separate words outside double quotes,
    ' the quotes themselves are dropped, and backslashes are literal except before a quote (2n of them give n and
    ' the quote opens or closes; 2n+1 give n and a literal quote).
    Private Function Split(line As String) As List(Of String)
        Dim words As New List(Of String), word As New Text.StringBuilder, quoted As Boolean = False, inWord As Boolean = False
        Dim i As Integer = 0
        While i < line.Length
            Dim c As Char = line(i)
            If c = "\"c Then
                Dim count As Integer = 0
                While i < line.Length AndAlso line(i) = "\"c
                    count += 1
                    i += 1
                End While
                If i < line.Length AndAlso line(i) = """"c Then
                    word.Append("\"c, count \ 2)
                    If count Mod 2 = 1 Then
                        word.Append(""""c)
                        i += 1
                    End If
                Else
                    word.Append("\"c, count)
                End If
                inWord = True
                Continue While
            End If
            If c = """"c Then
                quoted = Not quoted
                inWord = True
            ElseIf Char.IsWhiteSpace(c) AndAlso Not quoted Then
                If inWord Then words.Add(word.ToString())
                word.Clear()
                inWord = False
            Else
                word.Append(c)
                inWord = True
            End If
            i += 1
        End While
        If inWord Then words.Add(word.ToString())
        Return words
    End Function
End Module

Imports System.IO
Imports System.Text

''' <summary>
''' INIファイルの読み書き。kernel32 の Get/WritePrivateProfileString と同じ形式のファイルを
''' マネージドコードだけで扱う。
''' </summary>
Public Class commonINI

    ''' <summary>
    ''' Every call reads the file again and every Set rewrites it; nothing is cached between calls.
    ''' </summary>
    Private ReadOnly strIniPath As String

    Public Sub New(ByVal iniPath As String)
        strIniPath = iniPath
    End Sub

    '*****************************************
    'キーの値を取得（無ければ既定値）
    '*****************************************
    Public Function GetIniString(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
        Dim lines As List(Of String) = ReadLines()
        Dim index As Integer = FindKey(lines, section, key)
        ' A missing file, section or key gives the default value.
        If index < 0 Then Return defaultValue
        Dim line As String = lines(index)
        ' The value is everything after the first "=", trimmed. Example: "a = b=c" gives "b=c".
        Return line.Substring(line.IndexOf("="c) + 1).Trim()
    End Function

    '*****************************************
    'キーの値を書き込む（セクション・キーが無ければ追加）
    '*****************************************
    Public Sub SetIniString(ByVal section As String, ByVal key As String, ByVal value As String)
        Dim lines As List(Of String) = ReadLines()
        Dim index As Integer = FindKey(lines, section, key)
        If index >= 0 Then
            ' The line is rewritten as key=value with no spaces, so the file's original spacing
            ' and key case are replaced.
            lines(index) = key & "=" & value
        Else
            Dim sectionIndex As Integer = FindSection(lines, section)
            If sectionIndex < 0 Then
                ' A new section is appended at the end of the file.
                lines.Add("[" & section & "]")
                lines.Add(key & "=" & value)
            Else
                '次のセクションの手前（空行は飛ばす）に追加
                Dim insertAt As Integer = sectionIndex + 1
                While insertAt < lines.Count AndAlso Not lines(insertAt).Trim().StartsWith("[")
                    insertAt += 1
                End While
                ' Example: [A], x=1, a blank line, [B]: the new key goes after x=1 and before the
                ' blank line.
                While insertAt > sectionIndex + 1 AndAlso lines(insertAt - 1).Trim() = ""
                    insertAt -= 1
                End While
                lines.Insert(insertAt, key & "=" & value)
            End If
        End If
        ' File.WriteAllLines without an encoding argument writes UTF-8 without a byte-order mark.
        File.WriteAllLines(strIniPath, lines.ToArray())
    End Sub

    Private Function ReadLines() As List(Of String)
        ' A missing file acts as empty, so GetIniString returns the default and SetIniString
        ' creates the file.
        If Not File.Exists(strIniPath) Then Return New List(Of String)
        Return New List(Of String)(File.ReadAllLines(strIniPath, Encoding.UTF8))
    End Function

    Private Function FindSection(ByVal lines As List(Of String), ByVal section As String) As Integer
        For i As Integer = 0 To lines.Count - 1
            ' Headers are matched without regard to case. Only the first matching section is used,
            ' so keys in a repeated section are never found.
            If String.Equals(lines(i).Trim(), "[" & section & "]", StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

    Private Function FindKey(ByVal lines As List(Of String), ByVal section As String, ByVal key As String) As Integer
        Dim i As Integer = FindSection(lines, section)
        If i < 0 Then Return -1
        For i = i + 1 To lines.Count - 1
            Dim line As String = lines(i).Trim()
            ' The search ends at the next section header.
            If line.StartsWith("[") Then Exit For
            Dim eq As Integer = line.IndexOf("="c)
            ' eq > 0 skips lines that have no "=" or that start with "=".
            If eq > 0 AndAlso String.Equals(line.Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

End Class

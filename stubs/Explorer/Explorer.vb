' Stand-in for Windows Explorer, which the file list's Locate on Disk ("explorer /select,"file"")
' and Open Directory in Explorer ("explorer "folder"") shell to. It lists the folder it is given,
' marking the selected file with "*", on its output and appended to $HOME/explorer.log.
Module Explorer

    Function Main(args() As String) As Integer
        Dim arg As String = String.Join(" ", args).Trim()
        Dim selected As String = ""
        Dim folder As String = arg
        If arg.StartsWith("/select,", StringComparison.OrdinalIgnoreCase) Then
            selected = arg.Substring("/select,".Length).Trim(""""c)
            folder = Path.GetDirectoryName(selected)
        End If
        folder = folder.Trim(""""c)

        Dim lines As New List(Of String)
        lines.Add("explorer " & arg)
        If Not Directory.Exists(folder) Then
            lines.Add("  no such folder: " & folder)
        Else
            For Each entry As String In Directory.GetFileSystemEntries(folder)
                Dim mark As String = If(entry = selected, "* ", "  ")
                lines.Add(mark & Path.GetFileName(entry) & If(Directory.Exists(entry), "/", ""))
            Next
        End If

        For Each line As String In lines
            Console.WriteLine(line)
        Next
        File.AppendAllLines(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "explorer.log"), lines)
        Return If(Directory.Exists(folder), 0, 1)
    End Function

End Module

' Example: calls the jobs of the SYRINOR toolkit library on the input it is given and prints the results.
'   mono SyrinorToolkitExample.exe <version a.b.c.d> <month> <year> <file> [text to protect]
Imports SYRINOR

Module Program

    Function Main(ByVal args As String()) As Integer
        If args.Length < 4 Then
            Console.WriteLine("usage: SyrinorToolkitExample <version> <month> <year> <file> [text]")
            Return 2
        End If
        Dim intMonth As Integer = Integer.Parse(args(1))
        Dim intYear As Integer = Integer.Parse(args(2))
        Console.WriteLine("version:        " & If(Toolkit.VersionFromString(args(0), False)?.ToString(), "(not four numbers)"))
        Console.WriteLine("first day:      " & Toolkit.GetFirstDayOfMonth(intMonth, intYear).ToString("yyyy-MM-dd"))
        Console.WriteLine("last day:       " & Toolkit.GetLastDayOfMonth(intMonth, intYear).ToString("yyyy-MM-dd"))
        Dim strHash As String = Toolkit.Md5Hash(args(3))
        Console.WriteLine("md5:            " & If(strHash, "(no such file)"))
        Console.WriteLine("md5 valid:      " & Toolkit.Md5HashValid(args(3), strHash))
        Dim strText As String = If(args.Length > 4, args(4), "text")
        Console.WriteLine("decrypted:      " & Toolkit.StrDecryptStr(Toolkit.StrEncryptStr(strText)))
        Console.WriteLine("remote session: " & Toolkit.FCitrixOrTerminalServices())
        Console.WriteLine("runtime:        " & Toolkit.CommonLanguageRuntimeVersionShort())
        Console.WriteLine("settings:       " & Folders.CurrentUserSettingsDirectory())
        Console.WriteLine("updates:        " & Folders.UpdatesDirectory())
        For Each strDir As String In Folders.HistoricLicensingDataDirs()
            Console.WriteLine("licensing:      " & strDir)
        Next
        Try
            Console.WriteLine("install:        " & Folders.GetInstallDirectory(Folders.DirectoryType.Install))
        Catch ex As Exception
            Console.WriteLine("install:        " & ex.Message)
        End Try
        Return 0
    End Function

End Module

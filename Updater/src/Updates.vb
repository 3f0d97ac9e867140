''' <summary>
''' Results of the updater; Program.Main returns them as the process exit code.
''' </summary>
Friend NotInheritable Class Updates

  Friend Enum UpdateResult
    _Success = 0
    _NoUpdateAvailable = 1
    _Offline = 2
    _NoFilePermission = 3
    _TempVersionFileStillExists = 4
    _UpdateCheckFailed = 5
    _Cancelled = 6
    _GeneralError = 7
  End Enum
End Class

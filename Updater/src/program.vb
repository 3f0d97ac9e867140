' Entry point of the updater: traces its name, version and assembly, reads positional arguments
' and returns the result of UpdateClient as the exit code.
Imports System.Reflection

Partial Module Program

  ' ****************************************************************************************************
  ' Main
  '
  ' ****************************************************************************************************
  <STAThread()>
  Public Function Main(args() As String) As Integer
    Dim argUpdate As Version = Nothing
    Dim argNewVersion As Version = Nothing
    Dim argApp As Boolean = False
    Dim argUpd As Boolean = False

    Trace.WriteLine("Begin " & My.Resources.AppName & " " & My.Resources.AppVersion)
    Trace.WriteLine(Assembly.GetExecutingAssembly().FullName)

    ' An argument is read only when all earlier ones exist: two versions, then two flags. Missing
    ' ones stay Nothing or False.
    If (args IsNot Nothing AndAlso args.Length > 0) Then
      argUpdate = Toolkit.VersionFromString(args(0), False)

      If (args.Length > 1) Then
        argNewVersion = Toolkit.VersionFromString(args(1), False)

        If (args.Length > 2) Then
          argApp = ParseFlag(args(2), False)

          If (args.Length > 3) Then
            argUpd = ParseFlag(args(3), False)
          End If
        End If
      End If
    End If

    Return CInt(UpdateClient(argUpdate, argNewVersion, argApp, argUpd))
  End Function

  ''' <summary>
  ''' Convert String to Boolean
  ''' </summary>
  ''' <param name="value">Value to be verified.</param>
  ''' <returns>Returns boolean value.</returns>
  Friend Function ParseFlag(value As String, defaultValue As Boolean) As Boolean
    Dim ok As Boolean = defaultValue

    Try
      ' Accepts "True" or "False" in any letter case. Text such as "1" or "yes" throws, is traced,
      ' and returns defaultValue.
      ok = Convert.ToBoolean(value)
    Catch ex As Exception
      Trace.WriteLine(My.Resources.MsgErrConvToBool & ex.Message)
    End Try

    Return ok
  End Function
End Module

' Maintains the application's registry entries under HKEY_CURRENT_USER. ApplyRegistryEntries can
' first call RemoveRegistryEntries, then opens or creates each key of MainEntries and writes its
' value, with key paths and string data expanded by BuildReplacedTemplate. CleanUserRegistry
' checks those keys with IsEntryPresent. RemoveRegistryEntries deletes the key trees of
' AlternateEntries, then MainEntries, then clears matching String values under the add-in keys for
' each code in OfficeVersions. RemoveMatchingBinaryValues does likewise for Binary values, and the
' key and value helpers trace failures and return Nothing or False.
Imports Microsoft.Win32
Imports System.IO
Imports System.Reflection

Partial Friend NotInheritable Class RegistryChecker

  ' ****************************************************************************************************
  ' Verify the registry entries of the application
  '
  ' ****************************************************************************************************
  Friend Shared Function CleanUserRegistry(requiresAdmin As Boolean, showMsg As Boolean) As Boolean
    ' success starts True and becomes False at the first entry whose key can't be opened or whose
    ' value IsEntryPresent rejects. The loop then stops, so later entries are not checked.
    Dim success As Boolean = True
    Dim rg As RegistryKey = Nothing

    Try
      rg = Registry.CurrentUser
      Dim machineWide As Boolean = False

      For Each rgKey As RegistryEntry In MainEntries
        ' Entries with an empty KeyPath are skipped and leave success unchanged.
        If Not String.IsNullOrEmpty(rgKey.KeyPath) Then
          ' The path is always built with useAlternateBase False, whatever base
          ' ApplyRegistryEntries wrote with.
          Dim key As RegistryKey = OpenSubKeyOrNull(rg, BuildReplacedTemplate(machineWide, rgKey.KeyPath, requiresAdmin, False))
          If key IsNot Nothing Then
            success = IsEntryPresent(rgKey, key)
            key.Close()
          Else
            success = False
          End If
        End If

        If Not success Then
          Exit For
        End If
      Next

      ' Verification
      If (Not success) AndAlso (Not showMsg) Then
        ' The warning appears only when the check failed and showMsg is False.
        MessageBox.Show(My.Resources.MsgErrVerificationCleanRegistryCU1 _
                        & rg.ToString _
                        & My.Resources.MsgErrVerificationCleanRegistryCU2 _
                        , My.Resources.MsgTitlInfo _
                        , MessageBoxButtons.OK _
                        , MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
      End If
    Catch ex As Exception
      ' An exception is only traced, and success keeps the value it had. So an error before any
      ' failed entry still returns True.
      Dim msgTrace As String = My.Resources.MsgErrClearPreviousInstalled & ex.Message & My.Resources.MsgErrVerificationCleanRegistryCU2
      Trace.WriteLine(msgTrace)
    End Try

    Return success
  End Function

  ' ****************************************************************************************************
  ' Write the registry entries of the application
  ' Param: removeFirst = remove the previous entries first
  '
  ' ****************************************************************************************************
  Friend Shared Function ApplyRegistryEntries(removeFirst As Boolean, requiresAdmin As Boolean, useAlternateBase As Boolean, showMsg As Boolean) As Boolean
    ' success becomes False only through an exception. An entry whose key can't be opened or
    ' created, or whose kind is unsupported, is skipped without changing it.
    Dim success As Boolean = True
    Dim rg As RegistryKey = Registry.CurrentUser

    Try
      '======================================================================================================
      ' Remove previous values
      If removeFirst Then
        ' The result of the removal is not used, so a failed removal does not stop the writing
        ' below.
        RemoveRegistryEntries(requiresAdmin _
                              , useAlternateBase)
      End If


      '======================================================================================================
      ' Registry on HKCU
      Trace.WriteLine(My.Resources.MsgInfBeginRGKeyToLookForAndDelete)
      rg = Registry.CurrentUser
      Dim machineWide As Boolean = False

      For Each rgKey As RegistryEntry In MainEntries
        If Not String.IsNullOrEmpty(rgKey.KeyPath) Then
          ' The key is opened writable, or created when missing, with the same template arguments
          ' as the removal, so both reach the same keys.
          Dim key As RegistryKey = OpenOrCreateSubKey(rg, BuildReplacedTemplate(machineWide, rgKey.KeyPath, requiresAdmin, useAlternateBase), True)
          If key IsNot Nothing Then
            ' An entry without a ValueName only makes sure its key exists.
            If rgKey.ValueName IsNot Nothing Then
              Select Case rgKey.ValueKind
                Case RegistryValueKind.String
                  ' String data also passes through BuildReplacedTemplate, so templates in the
                  ' value text are expanded like those in the path.
                  SetStringValue(key, rgKey.ValueName, BuildReplacedTemplate(machineWide, rgKey.ValueData.ToString(), requiresAdmin, useAlternateBase))
                Case RegistryValueKind.DWord
                  ' CInt needs ValueData to hold a number, or numeric text, within the Int32
                  ' range. Otherwise the exception ends the whole loop and the result is False.
                  SetDwordValue(key, rgKey.ValueName, CInt(rgKey.ValueData))
                Case Else
                  Trace.WriteLine(My.Resources.MsgErrValueKindNotSupported & rgKey.ValueKind.ToString())
              End Select
            End If
            key.Close()
          End If
        End If
      Next
    Catch ex As Exception
      success = False
      Trace.WriteLine(My.Resources.MsgErrApplyRegistryEntries & ex.Message & My.Resources.MsgErrVerificationCleanRegistryCU2)

      ' Verification
      If Not showMsg Then
        ' The warning shows only when showMsg is False, and it names the root key held in rg.
        MessageBox.Show(My.Resources.MsgErrVerificationApplyRegistryCU1 _
                        & rg.ToString _
                        & My.Resources.MsgErrVerificationCleanRegistryCU2 _
                        , My.Resources.MsgTitlInfo _
                        , MessageBoxButtons.OK _
                        , MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
      End If
    End Try

    Return success
  End Function

  ' ****************************************************************************************************
  ' Remove the registry entries of the application
  '
  ' ****************************************************************************************************
  Friend Shared Function RemoveRegistryEntries(requiresAdmin As Boolean, useAlternateBase As Boolean) As Boolean
    Dim machineWide As Boolean
    Dim retRemove As Boolean = True
    Dim rg As RegistryKey
    Dim msgTrace As String

    Try
      Trace.WriteLine(My.Resources.MsgInfBeginRemoveRegistryEntries)
      rg = Registry.CurrentUser
      machineWide = False

      ' Alternate keys are deleted first, then the main ones, each with its whole subtree. A
      ' missing key is simply skipped.
      For Each rgKey As RegistryEntry In AlternateEntries
        If Not String.IsNullOrEmpty(rgKey.KeyPath) Then
          DeleteSubKeyIfExists(rg, BuildReplacedTemplate(machineWide, rgKey.KeyPath, requiresAdmin, useAlternateBase))
        End If
      Next

      For Each rgKey As RegistryEntry In MainEntries
        If Not String.IsNullOrEmpty(rgKey.KeyPath) Then
          DeleteSubKeyIfExists(rg, BuildReplacedTemplate(machineWide, rgKey.KeyPath, requiresAdmin, useAlternateBase))
        End If
      Next

      ' This call has no handler of its own, so its exceptions land in the Catch below and make
      ' the result False. The key deletions above trace their own errors and never do.
      RemoveMatchingRunValues(False)
    Catch ex As Exception
      retRemove = False
      msgTrace = My.Resources.MsgErrRemoveRegistryEntries & ex.Message & My.Resources.MsgErrVerificationCleanRegistryCU2
      Trace.WriteLine(msgTrace)
    End Try

    Return retRemove
  End Function

  ' ****************************************************************************************************
  ' Recover the Folder of Application
  '
  ' ****************************************************************************************************
  Private Shared Function GetParentDirectory() As String
    Dim Ret_Val As String
    Try
      ' Takes the folder holding this assembly and returns its parent; for example,
      ' C:\Apps\Tool\bin\Updater.exe gives C:\Apps\Tool. At a drive root GetParent returns
      ' Nothing, the FullName call throws, and the result is an empty string.
      Ret_Val = Directory.GetParent(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)).FullName
    Catch ex As Exception
      Ret_Val = String.Empty
      Trace.WriteLine(My.Resources.MsgErrGetParentFolderName & ex.Message & My.Resources.Msg050)
    End Try
    Return Ret_Val
  End Function

  ' ****************************************************************************************************
  ' Delete a Subkey
  '
  ' ****************************************************************************************************
  Friend Shared Function DeleteSubKeyIfExists(subKey As RegistryKey, path As String) As Boolean
    Dim ret_val As Boolean = False
    Dim child As RegistryKey = Nothing
    Try
      If (Not subKey Is Nothing) Then

        ' Opening writable only tests that the key exists. The handle is closed before
        ' DeleteSubKeyTree, which removes the key with all its subkeys and values.
        child = subKey.OpenSubKey(path, True)

        If Not child Is Nothing Then
          child.Close()
          subKey.DeleteSubKeyTree(path)
          ' The result is True only when the key existed and its whole tree was deleted; a missing
          ' key or a traced error gives False.
          ret_val = True
        End If
      End If
    Catch ex As Exception
      Trace.WriteLine(My.Resources.MsgErrDeleteSubKey & ex.Message & My.Resources.Msg050)
    End Try
    Return ret_val
  End Function

  ' ****************************************************************************************************
  ' Open a registry based on the path
  ' Create it when it does not exist
  ' ****************************************************************************************************
  Private Shared Function OpenOrCreateSubKey(subKey As RegistryKey, path As String, isWritable As Boolean) As RegistryKey
    Dim child As RegistryKey = Nothing
    Try
      If (Not subKey Is Nothing) Then

        ' The caller owns the returned key and must close it. CreateSubKey returns a writable key
        ' whatever isWritable says.
        child = subKey.OpenSubKey(path, isWritable)

        If child Is Nothing Then
          child = subKey.CreateSubKey(path)
        End If

      End If
    Catch ex As Exception
      ' After an error child is Nothing, since an exception in either call leaves it unassigned.
      Trace.WriteLine(My.Resources.MsgErrGetChildKey & ex.Message & My.Resources.Msg050)
    End Try

    Return child
  End Function

  ' ****************************************************************************************************
  ' Open a registry based on the path
  '
  ' ****************************************************************************************************
  Private Shared Function OpenSubKeyOrNull(reg As RegistryKey, regName As String) As RegistryKey
    Dim link As RegistryKey = Nothing

    Try
      If reg IsNot Nothing Then
        ' The key is opened read-only. The result is Nothing when the key is missing, the parent
        ' is Nothing or access fails.
        link = reg.OpenSubKey(regName)
      End If
    Catch ex As Exception
      link = Nothing
      Trace.WriteLine(My.Resources.MsgErrCreateLinkToRK & ex.Message & My.Resources.Msg050)
    End Try

    Return link
  End Function

  ' ****************************************************************************************************
  ' Set a string value in the key
  '
  ' ****************************************************************************************************
  Private Shared Sub SetStringValue(subKey As RegistryKey, valueName As String, value As String)
    Dim alreadySet As Boolean = False

    Try
      If subKey IsNot Nothing Then
        ' String.Empty as the default makes a missing value count as not set, so the kind check
        ' below is skipped and SetValue creates the value.
        Dim regValue As Object = subKey.GetValue(valueName, String.Empty)
        If regValue IsNot Nothing Then
          If Not String.IsNullOrEmpty(regValue.ToString()) Then

            ' Verify if the value were already set
            alreadySet = (regValue.ToString() = value)
          End If
        End If

        ' We only consider the value if the kind is String
        If alreadySet Then
          ' When the stored text already equals value but is held under another kind, such as
          ' ExpandString, the old value is deleted so the write below stores a String.
          If subKey.GetValueKind(valueName) <> RegistryValueKind.String Then
            subKey.DeleteValue(valueName, False)
            alreadySet = False
          End If
        End If

        ' This write runs in every case; alreadySet only decides whether an old value of another
        ' kind is removed first.
        subKey.SetValue(valueName, value, RegistryValueKind.String)
      End If
    Catch ex As Exception
      Trace.WriteLine(My.Resources.MsgErrSetValueInKee & ex.Message & My.Resources.Msg050)
    End Try
  End Sub

  ' ****************************************************************************************************
  ' Set a DWord value in the key
  '
  ' ****************************************************************************************************
  Private Shared Sub SetDwordValue(subKey As RegistryKey, valueName As String, value As Integer)
    Dim alreadySet As Boolean = False

    Try
      If subKey IsNot Nothing Then
        Dim regValue As Object = subKey.GetValue(valueName, String.Empty)
        If regValue IsNot Nothing AndAlso Not String.IsNullOrEmpty(regValue.ToString()) Then
          ' Val reads the leading number of the stored data, so text "5" and DWord 5 both give 5.
          ' A value too large for Int32 makes CInt overflow, which skips the write and is only
          ' traced.
          alreadySet = CInt(Val(regValue)) = value
        End If

        ' We only consider the value if the kind is DWord
        If alreadySet Then
          ' For example, a text value "5" matches 5 but is not a DWord, so it is deleted and
          ' rewritten as DWord 5.
          If subKey.GetValueKind(valueName) <> RegistryValueKind.DWord Then
            subKey.DeleteValue(valueName, False)
            alreadySet = False
          End If
        End If

        subKey.SetValue(valueName, value, RegistryValueKind.DWord)
      End If
    Catch ex As Exception
      Trace.WriteLine(My.Resources.MsgErrSetDwordValueInKee & ex.Message & My.Resources.Msg050)
    End Try
  End Sub

  ' ****************************************************************************************************
  ' Remove previous Installed in register.
  ' Folders and keys that can be removed.
  ' ****************************************************************************************************
  Private Shared Sub RemoveMatchingRunValues(verifyInstall As Boolean)
    Dim subKey As RegistryKey
    Dim softKey As RegistryKey
    Dim userRoot As RegistryKey
    Dim lcti As Integer
    Dim valueData As Object
    Dim path As String = Nothing
    Dim upperName As String

    ' Only the application name is upper-cased. The type names and the script prefix are compared
    ' as stored against upper-cased text, so they match only if the resources hold upper-case
    ' text.
    Dim applicationUpper As String = My.Resources.strName.ToUpper()
    ' This method has no handler, so an access error on any key propagates to
    ' RemoveRegistryEntries, which traces it and returns False.
    userRoot = Registry.CurrentUser
    If (Not userRoot Is Nothing) Then

      ' Get XCAD Folder
      For lcti = 1 To 2
        ' Pass 1 opens the AutoDeskFolder key and pass 2 the AutoDeskWow6432Folder key, both
        ' writable. A missing key skips its pass.
        If lcti = 1 Then
          softKey = userRoot.OpenSubKey(My.Resources.AutoDeskFolder, True)
        Else
          softKey = userRoot.OpenSubKey(My.Resources.AutoDeskWow6432Folder, True)
        End If

        Dim childKey As RegistryKey
        If Not softKey Is Nothing Then
          ' Each code in OfficeVersions is joined to the application path, e.g. 19 gives "19"
          ' followed by the ApplicationXCAD resource.
          For Each elmt As Integer In OfficeVersions
            path = CStr(elmt) & My.Resources.ApplicationXCAD
            childKey = softKey.OpenSubKey(path, True)
            If Not childKey Is Nothing Then

              ' Remove
              Dim childKeyChild As RegistryKey = childKey.OpenSubKey(My.Resources.addInFolder, True)

              If Not childKeyChild Is Nothing Then

                ' We need remove links installed
                subKey = childKeyChild.OpenSubKey(My.Resources.KEY_APPLICATION, True)
                If Not subKey Is Nothing Then
                  Dim valueName As String
                  ' GetValueNames returns an array, so deleting values inside the loop does not
                  ' disturb the enumeration.
                  For Each valueName In subKey.GetValueNames()
                    If Not String.IsNullOrEmpty(valueName) AndAlso (subKey.GetValueKind(valueName) = RegistryValueKind.String) Then
                      upperName = valueName.ToUpper()
                      ' A String value is removed when its upper-cased name contains the
                      ' application name or either type name. Other kinds and non-matching names
                      ' stay.
                      If (Not upperName.Contains(applicationUpper)) Then
                        If (Not upperName.Contains(My.Resources.strTypeNameA)) AndAlso (Not upperName.Contains(My.Resources.strTypeNameB)) Then
                          Continue For
                        End If
                      End If

                      If verifyInstall AndAlso (Not IO.File.Exists(upperName)) Then
                        subKey.DeleteValue(valueName)
                      Else
                        subKey.DeleteValue(valueName)
                      End If
                    End If
                  Next

                  subKey.Close()
                End If

                ' We look for scripts storage
                subKey = childKeyChild.OpenSubKey(My.Resources.scriptsFolder, True)
                If Not subKey Is Nothing Then
                  Dim valueName As String
                  For Each valueName In subKey.GetValueNames()
                    If Not String.IsNullOrEmpty(valueName) AndAlso (subKey.GetValueKind(valueName) = RegistryValueKind.String) Then
                      upperName = valueName.ToUpper()
                      ' In the scripts key, only String values whose upper-cased name starts with
                      ' StrApplicationVariableA are examined. They are removed when their data,
                      ' not their name, contains the application name or either type name.
                      If upperName.StartsWith(My.Resources.StrApplicationVariableA) Then
                        valueData = subKey.GetValue(valueName)
                        If valueData IsNot Nothing Then
                          If TypeOf valueData Is String Then
                            path = CStr(valueData)
                            If Not String.IsNullOrEmpty(path) Then
                              ' Remove
                              path = path.ToUpper()
                              If (Not path.Contains(applicationUpper)) Then
                                If (Not path.Contains(My.Resources.strTypeNameA)) AndAlso (Not path.Contains(My.Resources.strTypeNameB)) Then
                                  Continue For
                                End If
                              End If

                              If verifyInstall AndAlso (Not IO.File.Exists(path)) Then
                                subKey.DeleteValue(valueName)
                              Else
                                subKey.DeleteValue(valueName)
                              End If
                            End If
                          End If
                        End If
                      End If
                    End If
                  Next
                  subKey.Close()
                End If
                childKeyChild.Close()
              End If
              childKey.Close()
            End If
          Next
          softKey.Close()
        End If
      Next
      userRoot.Close()
    End If

    Trace.WriteLine(My.Resources.MsgInfEndRkmsPrevInstalled)
  End Sub

  ' ****************************************************************************************************
  ' Remove previous Installed in register.
  ' Folders and keys that can be removed.
  ' ****************************************************************************************************
  Friend Shared Sub RemoveMatchingBinaryValues(ByRef hasRemoved As Boolean)

    ' hasRemoved is reset here and set True for any deleted value or subkey, across all versions
    ' and both roots.
    hasRemoved = False
    Dim hasRemove As Boolean, canRemove As Boolean, needRemove As Boolean
    Dim subKey As RegistryKey
    Dim addInKey As RegistryKey
    Dim valueData As Object
    Dim temp() As Byte
    Dim arr() As String
    Dim text As String, fullPath As String, backPath As String
    Dim item As String
    Dim lcti As Integer, j As Integer

    For Each elmt As Integer In OfficeVersions
      For lcti = 1 To 2
        If lcti = 1 Then
          ' Each version code forms a full path below HKEY_CURRENT_USER, first under
          ' AutoDeskRootPath and then under AutoDeskWow6432RootPath.
          fullPath = My.Resources.AutoDeskRootPath & elmt.ToString() & My.Resources.ApplicationXCADPath
        Else
          fullPath = My.Resources.AutoDeskWow6432RootPath & elmt.ToString() & My.Resources.ApplicationXCADPath
        End If

        canRemove = False
        hasRemove = False

        ' Add In
        Try
          addInKey = Registry.CurrentUser.OpenSubKey(fullPath, True)
          If Not addInKey Is Nothing Then

            ' canRemove records that the add-in key exists; hasRemove records whether a value was
            ' deleted from it in this pass.
            canRemove = True

            ' Verify values
            If addInKey.ValueCount > 0 Then
              arr = addInKey.GetValueNames()
              If (Not arr Is Nothing) AndAlso (arr.Length > 0) Then
                For j = arr.GetLowerBound(0) To arr.GetUpperBound(0)
                  item = arr(j)

                  If (Not String.IsNullOrEmpty(item)) AndAlso (addInKey.GetValueKind(item) = RegistryValueKind.Binary) Then
                    valueData = addInKey.GetValue(item)

                    If (Not valueData Is Nothing) AndAlso (TypeOf valueData Is Byte()) Then
                      ' Verify bytes
                      temp = TryCast(valueData, Byte())
                      If (Not temp Is Nothing) AndAlso (temp.Length > 0) Then
                        ' Verify bit
                        text = String.Empty
                        ' Only bytes that are ASCII digits or letters are kept, so bytes 65, 0,
                        ' 98, 0 give "Ab". Text stored as UTF-16 thus reduces to its letters and
                        ' digits, while zero bytes and separators drop out.
                        For newIndex As Integer = temp.GetLowerBound(0) To temp.GetUpperBound(0)
                          Dim myChar As Integer = CInt(Val(temp(newIndex))) ' Only numbers and letters
                          If (myChar >= 48 AndAlso myChar <= 57) OrElse (myChar >= 65 AndAlso myChar <= 90) OrElse (myChar >= 97 AndAlso myChar <= 122) Then
                            text = text & Chr(CInt(temp(newIndex).ToString())).ToString()
                          End If
                        Next

                        If Not String.IsNullOrEmpty(text) Then
                          needRemove = False
                          ' The upper-cased text is compared with MsgTitlInfo and the two
                          ' upper-case type names. The first match is enough to delete the value.
                          If text.ToUpper().Contains(My.Resources.MsgTitlInfo) Then
                            needRemove = True
                          ElseIf text.ToUpper().Contains(My.Resources.strTypeNameUpperA) Then
                            needRemove = True
                          ElseIf text.ToUpper().Contains(My.Resources.strTypeNameUpperB) Then
                            needRemove = True
                          End If

                          If needRemove Then
                            hasRemoved = True
                            hasRemove = True
                            addInKey.DeleteValue(item)
                          End If
                        End If
                      End If
                    End If
                  End If
                Next
              End If
            End If

            addInKey.Close()
            addInKey = Nothing
          End If
        Catch ex As Exception
          ' Any error is dropped silently. Since canRemove was set before the scan, the fallback
          ' below can still run for this key.
          addInKey = Nothing
        End Try

        ' When the add-in key exists but none of its values matched, the MicrosoftAccount subkey
        ' under the AccountAddIn path is deleted instead.
        If canRemove AndAlso (Not hasRemove) Then
          If lcti = 1 Then
            backPath = My.Resources.AutoDeskRootPath & elmt.ToString() & My.Resources.AccountAddIn
          Else
            backPath = My.Resources.AutoDeskWow6432RootPath & elmt.ToString() & My.Resources.AccountAddIn
          End If

          Try
            subKey = Registry.CurrentUser.OpenSubKey(backPath, True)
            If (Not subKey Is Nothing) Then
              ' DeleteSubKey throws when that subkey is missing or has subkeys of its own. The
              ' error is swallowed and hasRemoved stays unchanged.
              subKey.DeleteSubKey(My.Resources.MicrosoftAccount)
              hasRemoved = True
            End If
          Catch ex As Exception

          End Try

          If subKey IsNot Nothing Then subKey.Close()
          subKey = Nothing
        End If
      Next
    Next

    Trace.WriteLine(My.Resources.MsgInfEndRGMS)
  End Sub
End Class

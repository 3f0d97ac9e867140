' Writes, checks and removes registry entries for the listed items, and clears leftover values in
' the current user's hive. VerifyListedKeys, RestoreListedValues and DeleteListedKeys work under
' HKEY_LOCAL_MACHINE. Each turns the key path of a RegItem from RegistryChecker.MainEntries (and,
' when deleting, AlternateEntries) into a real path with RegistryChecker.BuildReplacedTemplate.
' RestoreListedValues can first call DeleteListedKeys, which in turn runs CleanRegistryValues over
' per-version keys under HKEY_CURRENT_USER. The small helpers trace their own errors and return
' Nothing or False instead of throwing. RemoveMatchingValues separately scans binary values per
' version and deletes those whose letters and digits contain a search text.
Option Strict On
Option Explicit On

Imports Microsoft.Win32
Imports System.IO

Friend NotInheritable Partial Class RegistryCleaner

#Region " Methods "

    ''' <summary>
    ''' Checks that every listed registry item is present under the local machine hive.
    ''' </summary>
    Friend Shared Function VerifyListedKeys(ByVal iUse64Bit As Boolean, ByVal iSilent As Boolean) As Boolean

        ' The result is True only when every item with a sub path opens and passes IsEntryPresent.
        ' Items with an empty sub path are skipped and leave the result unchanged.
        Dim fMachine As Boolean
        ' Starts True, so an empty MainEntries list passes.
        Dim fResult As Boolean = True
        Dim RootKey As RegistryKey = Nothing

        Try
            RootKey = Registry.LocalMachine
            fMachine = True

            For Each Item As RegItem In RegistryChecker.MainEntries
                Dim ItemKey As RegistryKey

                If Not String.IsNullOrEmpty(Item.KeyPath) Then
                    ' The key is opened read-only, and the fourth BuildReplacedTemplate argument is False
                    ' here, where RestoreListedValues passes iAllUsers.
                    ItemKey = OpenSubKey(RootKey, RegistryChecker.BuildReplacedTemplate(fMachine, Item.KeyPath, iUse64Bit, False))

                    If Not (ItemKey Is Nothing) Then
                        ' Each checked item overwrites the result, but the Exit For below stops at
                        ' the first False, so a True result means every checked item passed.
                        fResult = RegistryChecker.IsEntryPresent(Item, ItemKey)
                        ItemKey.Close()
                    Else
                        fResult = False
                    End If
                End If

                If Not fResult Then Exit For
            Next

            ' The warning names the hive through RootKey.ToString. With DefaultDesktopOnly it
            ' appears on the default desktop without an owner window. iSilent hides the warning
            ' but does not change the False result.
            If Not fResult AndAlso Not iSilent Then
                MessageBox.Show(StringTable.cTxt(1478110871) & RootKey.ToString & StringTable.cTxt(1478124244), StringTable.cTxt(1478129324), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            End If

        Catch ex As Exception
            Trace.WriteLine(StringTable.cTxt(1478110827) & ex.Message & StringTable.cTxt(1478124244))
        End Try

        Return fResult

    End Function

    ''' <summary>
    ''' Writes the listed registry values under the local machine hive.
    ''' </summary>
    Friend Shared Function RestoreListedValues(ByVal iDeleteFirst As Boolean, ByVal iUse64Bit As Boolean, ByVal iAllUsers As Boolean, ByVal iSilent As Boolean) As Boolean

        Dim fMachine As Boolean
        Dim fResult As Boolean = True
        ' Starts as CurrentUser so the Catch message always has a key to name, even when the
        ' failure comes before LocalMachine is assigned.
        Dim RootKey As RegistryKey = Registry.CurrentUser

        Try
            ' Listed keys are deleted first, so each one is recreated below holding only the
            ' values in MainEntries. The Boolean result is ignored, so a failed cleanup does not stop
            ' the restore.
            If iDeleteFirst Then
                DeleteListedKeys(iUse64Bit, iAllUsers)
            End If

            Trace.WriteLine(StringTable.cTxt(1478107635))

            RootKey = Registry.LocalMachine
            fMachine = True

            For Each Item As RegItem In RegistryChecker.MainEntries
                Dim ItemKey As RegistryKey

                If Not String.IsNullOrEmpty(Item.KeyPath) Then
                    ' The key is opened writable, or created when absent. The helper traces its
                    ' own errors and gives Nothing, in which case the item is skipped.
                    ItemKey = OpenOrCreateSubKey(RootKey, RegistryChecker.BuildReplacedTemplate(fMachine, Item.KeyPath, iUse64Bit, iAllUsers), True)

                    If Not (ItemKey Is Nothing) Then

                        ' An item with a Nothing value name only makes sure its key exists. An
                        ' empty but non-Nothing name writes the key's default value.
                        If Not (Item.ValueName Is Nothing) Then
                            Select Case Item.ValueKind
                                Case RegistryValueKind.String
                                    ' String data passes through BuildReplacedTemplate with the same flags as
                                    ' the key path.
                                    SetStringValue(ItemKey, Item.ValueName, RegistryChecker.BuildReplacedTemplate(fMachine, Item.ValueData.ToString, iUse64Bit, iAllUsers))
                                Case RegistryValueKind.DWord
                                    ' DirectCast needs ValueData to be a boxed Integer. Any other type
                                    ' throws and ends the whole loop through the Catch, leaving
                                    ' the remaining items unwritten.
                                    SetDwordValue(ItemKey, Item.ValueName, DirectCast(Item.ValueData, Integer))
                                Case Else
                                    ' Any other value kind is traced and skipped, and the loop
                                    ' goes on.
                                    Trace.WriteLine(StringTable.cTxt(1478107449) & Item.ValueKind.ToString)
                            End Select
                        End If

                        ItemKey.Close()
                    End If
                End If
            Next

        Catch ex As Exception
            ' Only errors that escape the helpers reach here, such as a Nothing ValueData on a
            ' string item, a failing BuildReplacedTemplate or the cast above. The helpers catch
            ' their own registry errors, so those never make the result False.
            fResult = False
            Trace.WriteLine(StringTable.cTxt(1478107501) & ex.Message & StringTable.cTxt(1478124244))

            If Not iSilent Then
                MessageBox.Show(StringTable.cTxt(1478107804) & RootKey.ToString & StringTable.cTxt(1478124244), StringTable.cTxt(1478129324), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            End If
        End Try

        Return fResult

    End Function

    ''' <summary>
    ''' Removes the obsolete and the listed keys from the local machine hive.
    ''' </summary>
    Friend Shared Function DeleteListedKeys(ByVal iUse64Bit As Boolean, ByVal iAllUsers As Boolean) As Boolean

        Dim fMachine As Boolean
        Dim fResult As Boolean = True
        Dim RootKey As RegistryKey
        Dim Msg As String
        Dim OldItem As RegItem
        Dim Item As RegItem

        Try
            Trace.WriteLine(StringTable.cTxt(1478107874))

            RootKey = Registry.LocalMachine
            fMachine = True

            ' Keys from AlternateEntries are removed first, then those from MainEntries. Each goes
            ' through DeleteKeyIfExists, which ignores missing keys and catches its own errors,
            ' and its Boolean is not used here.
            For Each OldItem In RegistryChecker.AlternateEntries
                If Not String.IsNullOrEmpty(OldItem.KeyPath) Then
                    DeleteKeyIfExists(RootKey, RegistryChecker.BuildReplacedTemplate(fMachine, OldItem.KeyPath, iUse64Bit, iAllUsers))
                End If
            Next

            For Each Item In RegistryChecker.MainEntries
                If Not String.IsNullOrEmpty(Item.KeyPath) Then
                    DeleteKeyIfExists(RootKey, RegistryChecker.BuildReplacedTemplate(fMachine, Item.KeyPath, iUse64Bit, iAllUsers))
                End If
            Next

            ' Runs the per-version value cleanup without file checks. It has no handler of its
            ' own, so a registry error inside it lands in the Catch below and makes this method
            ' return False.
            CleanRegistryValues(False)

        Catch ex As Exception
            ' Keys deleted before the error stay deleted; only the result reports the failure.
            fResult = False
            Msg = StringTable.cTxt(1478107689) & ex.Message & StringTable.cTxt(1478124244)
            Trace.WriteLine(Msg)
        End Try

        Return fResult

    End Function

    ''' <summary>
    ''' Find the installed self directory through which you can confirm the application is in the
    ''' proper location.
    ''' </summary>
    Private Shared Function GetSelfDirectory() As String

        Try
            ' Gives the parent of the folder that holds the executing assembly. For an assembly in
            ' C:\App\Bin the result is C:\App. For an assembly directly in a drive root, GetParent
            ' returns Nothing, FullName throws, and the Catch returns String.Empty.
            Return Directory.GetParent(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)).FullName

        Catch ex As Exception
            Trace.WriteLine(StringTable.cTxt(1478107738) & ex.Message & StringTable.cTxt(1478130424))
            Return String.Empty
        End Try

    End Function

    Friend Shared Function DeleteKeyIfExists(ByVal iKey As RegistryKey, ByVal ISubKey As String) As Boolean

        Dim myKey As RegistryKey = Nothing
        Dim DeleteSuccessful As Boolean = False

        Try
            If Not (iKey Is Nothing) Then
                '   Make sure that there is a writable subkey.  If not
                '   we should bail
                myKey = iKey.OpenSubKey(ISubKey, True)

                ' Opening writable checks both that the key exists and that it can be changed. A
                ' missing key gives Nothing and a False result, while missing access throws and is
                ' traced.
                If Not (myKey Is Nothing) Then
                    '   If the key exists, close the open reference to it,
                    '   which will allow us to delete it, and then set return value
                    myKey.Close()
                    ' DeleteSubKeyTree removes the key with all its sub keys and values, and the
                    ' result turns True only after it returns.
                    iKey.DeleteSubKeyTree(ISubKey)
                    DeleteSuccessful = True
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(StringTable.cTxt(1478108081) & ex.Message & StringTable.cTxt(1478130424))
        End Try

        Return DeleteSuccessful

    End Function

    ''' <summary>
    ''' Returns a key the caller must close, or Nothing when iKey is Nothing or the open or create
    ''' failed. When the open itself throws, no create is tried. CreateSubKey gives a writable key
    ''' whatever bWritable says.
    ''' </summary>
    Private Shared Function OpenOrCreateSubKey(ByVal iKey As RegistryKey, ByVal ISubKey As String, ByVal bWritable As Boolean) As RegistryKey
        Dim myKey As RegistryKey = Nothing

        Try
            If Not (iKey Is Nothing) Then

                '   Try to open the key for write, per parameter
                myKey = iKey.OpenSubKey(ISubKey, bWritable)

                '   Create the key if it doesn't exist
                If myKey Is Nothing Then myKey = iKey.CreateSubKey(ISubKey)

            End If

        Catch ex As Exception
            Trace.WriteLine(StringTable.cTxt(1478108152) & ex.Message & StringTable.cTxt(1478130424))
        End Try

        Return myKey

    End Function

    ''' <summary>
    ''' Read-only: never creates, and gives Nothing for a missing key, a Nothing parent or any
    ''' error.
    ''' </summary>
    Private Shared Function OpenSubKey(ByVal iKey As RegistryKey, ByVal ISubKey As String) As RegistryKey
        Dim myKey As RegistryKey = Nothing

        Try
            If Not (iKey Is Nothing) Then

                '   Try to open the key for read
                myKey = iKey.OpenSubKey(ISubKey)

            End If
        Catch ex As Exception
            myKey = Nothing
            Trace.WriteLine(StringTable.cTxt(1478107942) & ex.Message & StringTable.cTxt(1478130424))
        End Try

        Return myKey

    End Function

    Private Shared Sub SetStringValue(ByVal ikey As RegistryKey, ByVal iNewName As String, ByVal iNewValue As String)

        Dim fDoesExist As Boolean = False

        Try
            If Not (ikey Is Nothing) Then

                ' The String.Empty default makes a missing value read as empty, so the comparison
                ' below is skipped and the value is simply written.
                Dim oldvalue As Object = ikey.GetValue(iNewName, String.Empty)

                If Not oldvalue Is Nothing Then
                    If Not String.IsNullOrEmpty(oldvalue.ToString) Then
                        ' The value only counts as existing when its text equals the new text. For
                        ' example, a DWord 5 matches new text 5.
                        fDoesExist = (oldvalue.ToString = iNewValue)
                    End If
                End If
                ' A matching value of another kind, such as ExpandString or that DWord, is deleted
                ' first. SetValue below then runs whether or not anything was deleted and stores
                ' the value as a plain String.
                If fDoesExist AndAlso (ikey.GetValueKind(iNewName) <> RegistryValueKind.String) Then
                    'is not of string type, need to be deleted
                    ikey.DeleteValue(iNewName, False)
                    fDoesExist = False
                End If

                ikey.SetValue(iNewName, iNewValue, RegistryValueKind.String)
            End If

        Catch exReg As Exception
            Trace.WriteLine(StringTable.cTxt(1478107986) & exReg.Message & StringTable.cTxt(1478130424))
        End Try

    End Sub

    Private Shared Sub SetDwordValue(ByVal ikey As RegistryKey, ByVal iNewName As String, ByVal iNewValue As Integer)

        Dim fDoesExist As Boolean = False

        Try
            If Not (ikey Is Nothing) Then

                Dim oldvalue As Object = ikey.GetValue(iNewName, String.Empty)

                If Not oldvalue Is Nothing Then
                    ' Val reads the leading number of the old value, so a String value 12abc
                    ' counts as 12. With a new value of 12 it is deleted and rewritten as a DWord.
                    fDoesExist = (CInt(Val(oldvalue)) = iNewValue)
                End If
                If fDoesExist AndAlso (ikey.GetValueKind(iNewName) <> RegistryValueKind.DWord) Then
                    'is not of DWORD type, need to be deleted
                    ikey.DeleteValue(iNewName, False)
                    fDoesExist = False
                End If

                ikey.SetValue(iNewName, iNewValue, RegistryValueKind.DWord)

            End If

        Catch exReg As Exception
            Trace.WriteLine(StringTable.cTxt(1478108314) & exReg.Message & StringTable.cTxt(1478130424))
        End Try

    End Sub

    ''' <summary>
    ''' Should examine the registry of each Office version and remove offending strings.
    ''' </summary>
    ''' <param name="iCheckFiles"></param>
    ''' <remarks></remarks>
    Private Shared Sub CleanRegistryValues(ByVal iCheckFiles As Boolean)

        Dim OptionsKey As RegistryKey
        Dim RootKey As RegistryKey
        Dim AppKey As RegistryKey
        Dim VersionKey As RegistryKey
        Dim BaseKey As RegistryKey
        Dim ListKey As RegistryKey
        Dim Pass As Integer
        Dim oData As Object
        Dim DefaultPrefix As String = Nothing
        Dim sValue As String
        Dim ValueUpper As String
        ' Value names and list data are upper-cased before searching, but the other two search
        ' texts are used as they stand. Each search text therefore matches only in its upper-case
        ' form.
        Dim RootUpper As String = StringTable.cTxt(1478128784).ToUpper

        RootKey = Registry.CurrentUser

        If Not (RootKey Is Nothing) Then

            ' Two passes, each over a different base key under HKEY_CURRENT_USER. A missing base
            ' key skips that pass.
            For Pass = 1 To 2

                If Pass = 1 Then
                    BaseKey = RootKey.OpenSubKey(StringTable.cTxt(1478108467), True)
                Else
                    BaseKey = RootKey.OpenSubKey(StringTable.cTxt(1478108499), True)
                End If

                If Not (BaseKey Is Nothing) Then

                    For Each Version As Integer In RegistryChecker.OfficeVersions

                        ' Version 16, for example, opens the sub key named 16 followed by the text
                        ' from StringTable.cTxt(1478108807).
                        DefaultPrefix = CStr(Version) & StringTable.cTxt(1478108807)

                        ' Each level is opened writable. A missing level skips its children but
                        ' not the remaining versions.
                        VersionKey = BaseKey.OpenSubKey(DefaultPrefix, True)

                        If Not (VersionKey Is Nothing) Then

                            AppKey = VersionKey.OpenSubKey(StringTable.cTxt(1478108830), True)

                            If Not (AppKey Is Nothing) Then

                                OptionsKey = AppKey.OpenSubKey(StringTable.cTxt(1478108818), True)

                                Dim valName As String
                                Dim listName As String

                                If Not (OptionsKey Is Nothing) Then

                                    ' GetValueNames returns an array copy, so deleting values
                                    ' inside the loop does not disturb the enumeration.
                                    For Each valName In OptionsKey.GetValueNames()

                                        '   Look for names with value types of string
                                        If Not String.IsNullOrEmpty(valName) AndAlso OptionsKey.GetValueKind(valName) = RegistryValueKind.String Then

                                            ValueUpper = valName.ToUpper

                                            ' A string value is deleted when its upper-cased name
                                            ' contains any of the three search texts. Continue For
                                            ' keeps every other value.
                                            If (ValueUpper.Contains(RootUpper) = False) Then
                                                If (ValueUpper.Contains(StringTable.cTxt(1478108857)) = False) Then
                                                    If (ValueUpper.Contains(StringTable.cTxt(1478108872)) = False) Then
                                                        Continue For
                                                    End If
                                                End If
                                            End If

                                            '   Delete the value
                                            If iCheckFiles AndAlso Not File.Exists(ValueUpper) Then
                                                OptionsKey.DeleteValue(valName)
                                            Else
                                                OptionsKey.DeleteValue(valName)
                                            End If

                                        End If
                                    Next

                                    OptionsKey.Close()
                                End If

                                ' In this second sub key only string values whose names start with
                                ' the prefix text are examined. Here the value data, not the name,
                                ' is searched for the same three texts.
                                ListKey = AppKey.OpenSubKey(StringTable.cTxt(1478108891), True)

                                If Not (ListKey Is Nothing) Then

                                    For Each listName In ListKey.GetValueNames()

                                        If Not String.IsNullOrEmpty(listName) AndAlso ListKey.GetValueKind(listName) = RegistryValueKind.String Then

                                            ValueUpper = listName.ToUpper

                                            If ValueUpper.StartsWith(StringTable.cTxt(1478108905)) Then

                                                oData = ListKey.GetValue(listName)

                                                ' Only non-empty string data is examined, and values
                                                ' holding other data types stay in place.
                                                If Not oData Is Nothing AndAlso TypeOf oData Is String Then

                                                    sValue = CStr(oData)

                                                    If Not String.IsNullOrEmpty(sValue) Then

                                                        sValue = sValue.ToUpper

                                                        If (sValue.Contains(RootUpper) = False) Then
                                                            If (sValue.Contains(StringTable.cTxt(1478108857)) = False) Then
                                                                If (sValue.Contains(StringTable.cTxt(1478108872)) = False) Then
                                                                    Continue For
                                                                End If
                                                            End If
                                                        End If

                                                        '   Delete the value
                                                        If iCheckFiles AndAlso Not File.Exists(sValue) Then
                                                            ListKey.DeleteValue(listName)
                                                        Else
                                                            ListKey.DeleteValue(listName)
                                                        End If

                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next

                                    ListKey.Close()
                                End If

                                AppKey.Close()
                            End If

                            VersionKey.Close()
                        End If
                    Next

                    BaseKey.Close()
                End If

            Next

            RootKey.Close()

        End If

        Trace.WriteLine(StringTable.cTxt(1478108898))

    End Sub

    ''' <summary>
    ''' Removes binary values whose readable characters contain one of the product names.
    ''' </summary>
    ''' <param name="oRemoved">True if anything was removed</param>
    Friend Shared Sub RemoveMatchingValues(ByRef oRemoved As Boolean)

        ' Reset first so the flag reports only this call. It turns True when any value or sub key
        ' is deleted across all versions.
        oRemoved = False

        Dim fMatch As Boolean
        Dim fKeyFound As Boolean
        Dim fDeleted As Boolean
        Dim ResKey As RegistryKey
        Dim ParentKey As RegistryKey
        Dim oData As Object
        Dim Bytes() As Byte
        Dim ValueNames() As String
        Dim KeyPath As String
        Dim ParentPath As String
        Dim Decoded As String
        Dim valName As String
        Dim Version As Integer
        Dim Pass As Integer
        Dim Index As Integer
        Dim ByteIndex As Integer

        For Each Version In RegistryChecker.OfficeVersions

            ' Two passes per version, each under a different path prefix with the same suffix. The
            ' value scan and the later sub key removal in a pass use the same prefix.
            For Pass = 1 To 2

                If Pass = 1 Then
                    KeyPath = StringTable.cTxt(1478108197) & Version.ToString & StringTable.cTxt(1478108228)
                Else
                    KeyPath = StringTable.cTxt(1478108284) & Version.ToString & StringTable.cTxt(1478108228)
                End If

                ' Reset for each pass: fKeyFound records that the key opened, fDeleted that a
                ' value was removed from it.
                fKeyFound = False
                fDeleted = False

                Try
                    ResKey = Registry.CurrentUser.OpenSubKey(KeyPath, True)

                    If Not (ResKey Is Nothing) Then

                        fKeyFound = True

                        If ResKey.ValueCount > 0 Then

                            ValueNames = ResKey.GetValueNames()

                            If Not (ValueNames Is Nothing) AndAlso ValueNames.Length > 0 Then

                                ' Names come from an array copy, so deleting by name inside the
                                ' loop is allowed.
                                For Index = ValueNames.GetLowerBound(0) To ValueNames.GetUpperBound(0)

                                    valName = ValueNames(Index)

                                    '   Look for names with value types of binary
                                    If Not String.IsNullOrEmpty(valName) AndAlso ResKey.GetValueKind(valName) = RegistryValueKind.Binary Then

                                        oData = ResKey.GetValue(valName)

                                        If Not (oData Is Nothing) AndAlso TypeOf oData Is Byte() Then

                                            Bytes = TryCast(oData, Byte())

                                            If Not (Bytes Is Nothing) AndAlso Bytes.Length > 0 Then

                                                Decoded = String.Empty

                                                '   Keep only digits and letters
                                                For ByteIndex = Bytes.GetLowerBound(0) To Bytes.GetUpperBound(0)
                                                    ' Each byte is read as a character code, and only
                                                    ' ASCII digits (48 to 57) and letters (65 to 90 and
                                                    ' 97 to 122) are kept. UTF-16 text Ab, stored as
                                                    ' bytes 65, 0, 98, 0, therefore decodes to Ab
                                                    ' because the zero bytes are dropped.
                                                    Dim CharCode As Integer = CInt(Val(Bytes(ByteIndex)))

                                                    If CharCode >= 48 AndAlso CharCode <= 57 Then
                                                        Decoded &= Chr(CInt(Bytes(ByteIndex).ToString)).ToString
                                                    ElseIf CharCode >= 65 AndAlso CharCode <= 90 Then
                                                        Decoded &= Chr(CInt(Bytes(ByteIndex).ToString)).ToString
                                                    ElseIf CharCode >= 97 AndAlso CharCode <= 122 Then
                                                        Decoded &= Chr(CInt(Bytes(ByteIndex).ToString)).ToString
                                                    End If
                                                Next

                                                If Not String.IsNullOrEmpty(Decoded) Then

                                                    fMatch = False

                                                    ' Decoded is upper-cased but the three texts are
                                                    ' not, so the case of the stored text does not
                                                    ' matter. The first hit ends the checks for this
                                                    ' value.
                                                    If Decoded.ToUpper.Contains(StringTable.cTxt(1478129324)) Then
                                                        fMatch = True
                                                    ElseIf Decoded.ToUpper.Contains(StringTable.cTxt(1478108563)) Then
                                                        fMatch = True
                                                    ElseIf Decoded.ToUpper.Contains(StringTable.cTxt(1478108599)) Then
                                                        fMatch = True
                                                    End If

                                                    If fMatch Then
                                                        oRemoved = True
                                                        fDeleted = True
                                                        ' A single match is enough to set both flags, which
                                                        ' makes the later sub key step skip this pass.
                                                        ResKey.DeleteValue(valName)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If

                        ResKey.Close()
                        ResKey = Nothing
                    End If

                Catch ex As Exception
                    ' Any error while the key is open ends the scan for this pass. The flags set
                    ' so far still decide the step below.
                    ResKey = Nothing
                End Try

                ' When the key existed but no value was removed from it, a named sub key under the
                ' parent path of the same pass is deleted instead.
                If fKeyFound AndAlso Not fDeleted Then

                    If Pass = 1 Then
                        ParentPath = StringTable.cTxt(1478108197) & Version.ToString & StringTable.cTxt(1478108690)
                    Else
                        ParentPath = StringTable.cTxt(1478108284) & Version.ToString & StringTable.cTxt(1478108690)
                    End If

                    Try
                        ParentKey = Registry.CurrentUser.OpenSubKey(ParentPath, True)

                        If Not (ParentKey Is Nothing) Then
                            ' DeleteSubKey throws when the sub key is missing or still has sub
                            ' keys. The empty Catch lets that pass silently, and oRemoved then
                            ' stays as it was.
                            ParentKey.DeleteSubKey(StringTable.cTxt(1478108724))
                            oRemoved = True
                        End If

                    Catch ex As Exception
                    End Try

                    If ParentKey IsNot Nothing Then ParentKey.Close()
                    ' Reset so that a failed open in a later pass cannot leave this pass's handle
                    ' to be closed again.
                    ParentKey = Nothing
                End If

            Next

        Next

        Trace.WriteLine(StringTable.cTxt(1478108736))

    End Sub

#End Region

End Class

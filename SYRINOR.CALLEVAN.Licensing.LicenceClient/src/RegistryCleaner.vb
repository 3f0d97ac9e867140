Imports Microsoft.Win32

Partial Friend NotInheritable Class RegistryCleaner
#Region "Methods"

	''' <summary>
	''' Checks each current entry under HKCU and stops at the first key that is missing or fails
	''' IsEntryPresent. Entries with an empty KeyPath are skipped and do not affect the result.
	''' Exceptions are only traced: no message box is shown, and the success value reached so far is
	''' returned.
	''' </summary>
	Friend Shared Function VerifyEntries(ByVal requiresAdmin As Boolean, ByVal quiet As Boolean) As Boolean
		Dim machineWide As Boolean
		Dim success As Boolean = True
		Dim root As RegistryKey = Nothing
		Dim key As RegistryKey

		Try
			root = Registry.CurrentUser

			machineWide = False

			For Each entry As RegistryEntry In RegistryChecker.MainEntries
				If (Not String.IsNullOrEmpty(entry.KeyPath)) Then
					' useAlternateBase is passed as False, so this checks the path a write
					' with useAlternateBase False would use.
					key = OpenExistingSubKey(root, RegistryChecker.BuildReplacedTemplate(machineWide, entry.KeyPath, requiresAdmin, False))
					If (key IsNot Nothing) Then
						success = RegistryChecker.IsEntryPresent(entry, key)

						key.Close()
					Else
						success = False
					End If
				End If

				If (Not success) Then Exit For
			Next

			If (Not success AndAlso Not quiet) Then
				MessageBox.Show(StringTable.GetString(-1795905348) + root.ToString + StringTable.GetString(-1795891277), StringTable.GetString(-1795886463), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
			End If

		Catch ex As Exception
			Trace.WriteLine(StringTable.GetString(-1795905656) + ex.Message + StringTable.GetString(-1795891277))
		End Try

		Return success
	End Function

	''' <summary>
	''' With removeFirst set, all known entries are deleted before rewriting. An entry whose
	''' ValueName is Nothing only ensures its key exists. Kinds other than String and DWord are
	''' traced and skipped. A key that cannot be opened or created is skipped silently. Only an
	''' exception escaping the loop returns False.
	''' </summary>
	Friend Shared Function WriteEntries(ByVal removeFirst As Boolean, ByVal requiresAdmin As Boolean, ByVal useAlternateBase As Boolean, ByVal quiet As Boolean) As Boolean
		Dim machineWide As Boolean
		Dim success As Boolean = True
		Dim root As RegistryKey = Registry.CurrentUser
		Dim key As RegistryKey

		Try
			If (removeFirst) Then
				RemoveEntries(requiresAdmin, useAlternateBase)
			End If

			Trace.WriteLine(StringTable.GetString(-1795906511))
			root = Registry.CurrentUser

			machineWide = False

			For Each entry As RegistryEntry In RegistryChecker.MainEntries
				If (Not String.IsNullOrEmpty(entry.KeyPath)) Then
					key = OpenOrCreateSubKey(root, RegistryChecker.BuildReplacedTemplate(machineWide, entry.KeyPath, requiresAdmin, useAlternateBase), True)
					If (key IsNot Nothing) Then
						If (entry.ValueName IsNot Nothing) Then
							Select Case (entry.ValueKind)
								Case RegistryValueKind.String
									' String data goes through the template too, so paths inside
									' values follow the same option flags as key paths.
									SetStringValue(key, entry.ValueName, RegistryChecker.BuildReplacedTemplate(machineWide, entry.ValueData.ToString(), requiresAdmin, useAlternateBase))
								Case RegistryValueKind.DWord
									' If ValueData cannot convert, CInt throws and ends the loop.
									' Later entries stay unwritten and False is returned.
									SetDWordValue(key, entry.ValueName, CInt(entry.ValueData))
								Case Else
									Trace.WriteLine(StringTable.GetString(-1795906459) + entry.ValueKind.ToString())
							End Select
						End If
						key.Close()
					End If
				End If
			Next
		Catch ex As Exception
			success = False

			Trace.WriteLine(StringTable.GetString(-1795906415) + ex.Message + StringTable.GetString(-1795891277))
			If (Not quiet) Then
				MessageBox.Show(StringTable.GetString(-1795906362) + root.ToString + StringTable.GetString(-1795891277), StringTable.GetString(-1795886463), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
			End If
		End Try

		Return success
	End Function

	''' <summary>
	''' Legacy keys are deleted before current ones, then leftover values are cleared with file
	''' checks off. DeleteKeyTree swallows its own errors, so False comes only from failures outside
	''' it.
	''' </summary>
	Friend Shared Function RemoveEntries(ByVal requiresAdmin As Boolean, ByVal useAlternateBase As Boolean) As Boolean
		Dim machineWide As Boolean
		Dim success As Boolean = True
		Dim root As RegistryKey
		Dim message As String
		Dim legacyEntry As RegistryEntry, currentEntry As RegistryEntry

		Try
			Trace.WriteLine(StringTable.GetString(-1795906784))
			root = Registry.CurrentUser
			machineWide = False

			For Each legacyEntry In RegistryChecker.AlternateEntries
				If (Not String.IsNullOrEmpty(legacyEntry.KeyPath)) Then
					DeleteKeyTree(root, RegistryChecker.BuildReplacedTemplate(machineWide, legacyEntry.KeyPath, requiresAdmin, useAlternateBase))
				End If
			Next
			For Each currentEntry In RegistryChecker.MainEntries
				If (Not String.IsNullOrEmpty(currentEntry.KeyPath)) Then
					DeleteKeyTree(root, RegistryChecker.BuildReplacedTemplate(machineWide, currentEntry.KeyPath, requiresAdmin, useAlternateBase))
				End If
			Next

			RemoveLeftoverEntries(False)

		Catch ex As Exception
			success = False
			message = StringTable.GetString(-1795906730) + ex.Message + StringTable.GetString(-1795891277)
			Trace.WriteLine(message)
		End Try

		Return success
	End Function

#End Region

#Region "Methods"

	''' <summary>
	''' Returns the folder above the executing assembly's folder, e.g. C:\App\bin\tool.exe gives
	''' C:\App. Returns an empty string on failure.
	''' </summary>
	Private Shared Function GetParentFolder() As String
		Dim folder As String

		Try
			folder = IO.Directory.GetParent(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)).FullName
		Catch ex As Exception
			folder = String.Empty
			Trace.WriteLine(StringTable.GetString(-1795906683) + ex.Message + StringTable.GetString(-1795885822))
		End Try

		Return folder
	End Function

	Friend Shared Function DeleteKeyTree(ByVal parent As RegistryKey, ByVal subKeyName As String) As Boolean
		Dim deleted As Boolean = False
		Dim subKey As RegistryKey = Nothing

		Try
			If (parent IsNot Nothing) Then
				' The writable open tests both existence and access first. Returns True only when
				' the key existed and DeleteSubKeyTree did not throw.
				subKey = parent.OpenSubKey(subKeyName, True)
				If (subKey IsNot Nothing) Then
					subKey.Close()
					parent.DeleteSubKeyTree(subKeyName)
					deleted = True
				End If
			End If
		Catch ex As Exception
			Trace.WriteLine(StringTable.GetString(-1795906578) + ex.Message + StringTable.GetString(-1795885822))
		End Try

		Return deleted
	End Function

	''' <summary>
	''' Opens an existing key with the requested access, or creates it if missing. Returns Nothing
	''' when parent is Nothing or on any error.
	''' </summary>
	Private Shared Function OpenOrCreateSubKey(ByVal parent As RegistryKey, ByVal subKeyName As String, ByVal writable As Boolean) As RegistryKey
		Dim subKey As RegistryKey = Nothing

		Try
			If (parent IsNot Nothing) Then
				subKey = parent.OpenSubKey(subKeyName, writable)
				If (subKey Is Nothing) Then
					subKey = parent.CreateSubKey(subKeyName)
				End If
			End If
		Catch ex As Exception
			Trace.WriteLine(StringTable.GetString(-1795907033) + ex.Message + StringTable.GetString(-1795885822))
		End Try

		Return subKey
	End Function

	''' <summary>
	''' Opens read-only. Nothing covers both a missing key and an access failure, and VerifyEntries
	''' treats both as failure.
	''' </summary>
	Private Shared Function OpenExistingSubKey(ByVal parent As RegistryKey, ByVal subKeyName As String) As RegistryKey
		Dim subKey As RegistryKey = Nothing

		Try
			If (parent IsNot Nothing) Then
				subKey = parent.OpenSubKey(subKeyName)
			End If
		Catch ex As Exception
			subKey = Nothing
			Trace.WriteLine(StringTable.GetString(-1795906983) + ex.Message + StringTable.GetString(-1795885822))
		End Try

		Return subKey
	End Function

	Private Shared Sub SetStringValue(ByVal key As RegistryKey, ByVal valueName As String, ByVal newValue As String)
		Dim matches As Boolean = False

		Try
			If (key IsNot Nothing) Then
				' With an empty-string default, a missing value never counts as matching.
				Dim current As Object = key.GetValue(valueName, String.Empty)
				If (current IsNot Nothing AndAlso Not String.IsNullOrEmpty(current.ToString)) Then
					matches = current.ToString = newValue
				End If

				' A value with equal text but another kind is deleted first, so the SetValue below
				' leaves a REG_SZ. The value is written whether it matched or not.
				If (matches AndAlso key.GetValueKind(valueName) <> RegistryValueKind.String) Then
					key.DeleteValue(valueName, False)
					matches = False
				End If

				key.SetValue(valueName, newValue, RegistryValueKind.String)
			End If
		Catch ex As Exception
			Trace.WriteLine(StringTable.GetString(-1795906931) + ex.Message + StringTable.GetString(-1795885822))
		End Try
	End Sub

	Private Shared Sub SetDWordValue(ByVal key As RegistryKey, ByVal valueName As String, ByVal newValue As Int32)
		Dim matches As Boolean = False

		Try
			If (key IsNot Nothing) Then
				Dim current As Object = key.GetValue(valueName, String.Empty)
				If (current IsNot Nothing) Then
					' Val parses the leading number of the value's text, e.g. "42abc" gives 42.
					matches = CInt(Val(current)) = newValue
				End If

				If (matches AndAlso key.GetValueKind(valueName) <> RegistryValueKind.DWord) Then
					key.DeleteValue(valueName, False)
					matches = False
				End If

				key.SetValue(valueName, newValue, RegistryValueKind.DWord)
			End If
		Catch ex As Exception
			Trace.WriteLine(StringTable.GetString(-1795906875) + ex.Message + StringTable.GetString(-1795885822))
		End Try
	End Sub

	''' <summary>
	''' Scans two base keys, each version's subkey, and two value keys under the product key. It
	''' deletes string values that contain the product name or either other marker, compared in
	''' upper case: by name in the first key, by data in the second (only for names with the given
	''' prefix).
	''' </summary>
	Private Shared Sub RemoveLeftoverEntries(ByVal checkFiles As Boolean)
		Dim firstValuesKey As RegistryKey
		Dim root As RegistryKey
		Dim productKey As RegistryKey
		Dim versionKey As RegistryKey
		Dim baseKey As RegistryKey
		Dim secondValuesKey As RegistryKey
		Dim pass As Integer
		Dim value As Object
		Dim versionKeyName As String = Nothing
		Dim upperValue As String
		Dim upperName As String
		' Upper-cased once to match the upper-cased names and data it is compared with.
		Dim productName As String = StringTable.GetString(-1795885955).ToUpper
		Dim names() As String
		Dim index As Integer
		Dim valueName As String

		root = Registry.CurrentUser
		If (root IsNot Nothing) Then

			For pass = 1 To 2
				If (pass = 1) Then
					baseKey = root.OpenSubKey(StringTable.GetString(-1795907489), True)
				Else
					baseKey = root.OpenSubKey(StringTable.GetString(-1795907457), True)
				End If

				If (baseKey IsNot Nothing) Then
					For Each version As Integer In RegistryChecker.OfficeVersions
						' The key name is the version number followed by a fixed suffix.
						versionKeyName = version & StringTable.GetString(-1795907413)
						versionKey = baseKey.OpenSubKey(versionKeyName, True)
						If (versionKey IsNot Nothing) Then
							productKey = versionKey.OpenSubKey(StringTable.GetString(-1795907408), True)
							If (productKey IsNot Nothing) Then
								firstValuesKey = productKey.OpenSubKey(StringTable.GetString(-1795907396), True)
								If (firstValuesKey IsNot Nothing) Then
									names = firstValuesKey.GetValueNames()
									' Names are copied into an array first, so deleting values
									' inside the loop does not disturb the iteration.
									For index = 0 To names.Length - 1
										valueName = names(index)
										If (Not String.IsNullOrEmpty(valueName) AndAlso firstValuesKey.GetValueKind(valueName) = RegistryValueKind.String) Then
											upperName = valueName.ToUpper
											If (upperName.Contains(productName) OrElse upperName.Contains(StringTable.GetString(-1795907375)) OrElse upperName.Contains(StringTable.GetString(-1795907354))) Then
												If (checkFiles AndAlso Not IO.File.Exists(upperName)) Then
													firstValuesKey.DeleteValue(valueName)
												Else
													firstValuesKey.DeleteValue(valueName)
												End If
											End If
										End If
									Next
									firstValuesKey.Close()
								End If
								secondValuesKey = productKey.OpenSubKey(StringTable.GetString(-1795907337), True)
								If (secondValuesKey IsNot Nothing) Then
									names = secondValuesKey.GetValueNames()
									For index = 0 To names.Length - 1
										valueName = names(index)
										If (Not String.IsNullOrEmpty(valueName) AndAlso secondValuesKey.GetValueKind(valueName) = RegistryValueKind.String) Then
											upperName = valueName.ToUpper
											If (upperName.StartsWith(StringTable.GetString(-1795907839))) Then
												value = secondValuesKey.GetValue(valueName)
												If (value IsNot Nothing AndAlso TypeOf value Is String) Then
													upperValue = CStr(value)
													If (Not String.IsNullOrEmpty(upperValue)) Then
														upperValue = upperValue.ToUpper
														If (upperValue.Contains(productName) OrElse upperValue.Contains(StringTable.GetString(-1795907375)) OrElse upperValue.Contains(StringTable.GetString(-1795907354))) Then
															If (checkFiles AndAlso Not IO.File.Exists(upperValue)) Then
																secondValuesKey.DeleteValue(valueName)
															Else
																secondValuesKey.DeleteValue(valueName)
															End If
														End If
													End If
												End If
											End If
										End If
									Next
									secondValuesKey.Close()
								End If
								productKey.Close()
							End If
							versionKey.Close()
						End If
					Next

					baseKey.Close()
				End If
			Next

			root.Close()
		End If

		Trace.WriteLine(StringTable.GetString(-1795907828))
	End Sub

	''' <summary>
	''' For each version and both base paths, deletes binary values whose letters and digits contain
	''' any of three markers. found becomes True if a value was deleted or the fallback subkey was
	''' removed. Errors opening or reading the key are swallowed.
	''' </summary>
	Friend Shared Sub ScrubBinaryValues(ByRef found As Boolean)
		found = False
		Dim matched As Boolean
		Dim keyOpened As Boolean
		Dim valueDeleted As Boolean
		Dim key As RegistryKey
		Dim parentKey As RegistryKey
		Dim value As Object
		Dim bytes() As Byte
		Dim names() As String
		Dim keyPath As String
		Dim parentPath As String
		Dim text As String
		Dim valueName As String
		Dim pass As Integer
		Dim index As Integer
		Dim byteIndex As Integer

		For Each version As Integer In RegistryChecker.OfficeVersions
			For pass = 1 To 2
				If (pass = 1) Then
					keyPath = StringTable.GetString(-1795907259) & version.ToString & StringTable.GetString(-1795907222)
				Else
					keyPath = StringTable.GetString(-1795907182) & version.ToString & StringTable.GetString(-1795907222)
				End If

				keyOpened = False
				valueDeleted = False

				Try
					key = Registry.CurrentUser.OpenSubKey(keyPath, True)

					If (key IsNot Nothing) Then
						keyOpened = True
						If (key.ValueCount > 0) Then
							names = key.GetValueNames()
							If (names IsNot Nothing AndAlso names.Length > 0) Then
								For index = names.GetLowerBound(0) To names.GetUpperBound(0)
									valueName = names(index)
									If (Not String.IsNullOrEmpty(valueName) AndAlso key.GetValueKind(valueName) = RegistryValueKind.Binary) Then
										value = key.GetValue(valueName)
										If (value IsNot Nothing AndAlso TypeOf value Is Byte()) Then
											bytes = TryCast(value, Byte())
											If (bytes IsNot Nothing AndAlso bytes.Length > 0) Then
												text = String.Empty
												' Keeps only ASCII digits and letters (48–57, 65–90,
												' 97–122) and drops every other byte. For example,
												' bytes 65 0 66 give "AB", so UTF-16 text still
												' matches the markers.
												For byteIndex = bytes.GetLowerBound(0) To bytes.GetUpperBound(0)
													Dim code As Integer = CInt(Val(bytes(byteIndex)))
													If (code >= 48 AndAlso code <= 57) Then
														text += Chr(CInt(bytes(byteIndex).ToString())).ToString()
													ElseIf (code >= 65 AndAlso code <= 90) Then
														text += Chr(CInt(bytes(byteIndex).ToString())).ToString()
													ElseIf (code >= 97 AndAlso code <= 122) Then
														text += Chr(CInt(bytes(byteIndex).ToString())).ToString()
													End If
												Next

												If (Not String.IsNullOrEmpty(text)) Then
													matched = False
													If (text.ToUpper.Contains(StringTable.GetString(-1795886463))) Then
														matched = True
													ElseIf (text.ToUpper.Contains(StringTable.GetString(-1795907137))) Then
														matched = True
													ElseIf (text.ToUpper.Contains(StringTable.GetString(-1795907109))) Then
														matched = True
													End If

													If (matched) Then
														found = True
														valueDeleted = True
														key.DeleteValue(valueName)
													End If
												End If
											End If
										End If
									End If
								Next
							End If
						End If

						key.Close()
						key = Nothing
					End If
				Catch ex As Exception
					key = Nothing
				End Try

				' Only when the key opened and no value matched is the named subkey under the
				' parent deleted instead. DeleteSubKey throws if the subkey is missing or has
				' children. That is swallowed, and found is left unchanged.
				If (keyOpened AndAlso Not valueDeleted) Then
					If (pass = 1) Then
						parentPath = StringTable.GetString(-1795907259) & version.ToString & StringTable.GetString(-1795907780)
					Else
						parentPath = StringTable.GetString(-1795907182) & version.ToString & StringTable.GetString(-1795907780)
					End If

					Try
						parentKey = Registry.CurrentUser.OpenSubKey(parentPath, True)
						If (parentKey IsNot Nothing) Then
							parentKey.DeleteSubKey(StringTable.GetString(-1795907750))
							found = True
						End If
					Catch ex As Exception
					End Try

					parentKey = Nothing
				End If
			Next
		Next

		Trace.WriteLine(StringTable.GetString(-1795907730))
	End Sub

#End Region

End Class

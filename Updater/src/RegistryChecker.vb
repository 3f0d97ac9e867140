' Holds fixed tables of expected registry keys and values and checks them against the live
' registry. CollectMissingEntries walks MainEntries, expands each key path through
' BuildReplacedTemplate, opens it under HKEY_LOCAL_MACHINE or HKEY_CURRENT_USER, and asks
' IsEntryPresent whether the named value exists with the expected kind, building a text report of
' gaps. BuildReplacedTemplate caches the install and support folders in shared fields on first
' use, so the first successful call fixes the base folder for the rest of the process. Other
' helpers test write access to a user key, compare a stored machine-wide value with the edition
' name, read and write a DWORD flag under a user key with a fallback path, and scan binary values
' under per-version user keys for search strings.
Option Strict Off
Option Explicit On
Imports System.IO
Imports Microsoft.Win32

Partial Friend NotInheritable Class RegistryChecker
    ''' <summary>
    ''' One expected registry item: a key path that may hold template tokens, an optional value
    ''' name, and the kind and data expected for it. An entry built with only a path keeps ValueName
    ''' Nothing, which IsEntryPresent treats as a key-only check.
    ''' </summary>
    Friend Structure RegistryEntry
        Public ReadOnly KeyPath, ValueName As String
        Public ReadOnly ValueKind As RegistryValueKind
        Public ReadOnly ValueData As Object
        ''' <summary>
        ''' Every parameter is optional, so New RegistryEntry(path) gives ValueName Nothing,
        ''' ValueKind 0 (RegistryValueKind.Unknown) and ValueData Nothing. The tables use that form
        ''' for rows that only require the key to open.
        ''' </summary>
        Sub New(Optional path As String = Nothing, Optional name As String = Nothing, Optional kind As RegistryValueKind = Nothing, Optional data As Object = Nothing)
            KeyPath = path
            ValueName = name
            ValueKind = kind
            ValueData = data
        End Sub
    End Structure

    ''' <summary>
    ''' Codes walked in order by FindSuspiciousKeys. Each code is turned into text and placed
    ''' between a fixed prefix and suffix to form a key path, so five codes give ten paths across
    ''' the two passes.
    ''' </summary>
    Friend Shared ReadOnly OfficeVersions As New List(Of Integer) From {10 _
                                                                          , 11 _
                                                                          , 12 _
                                                                          , 14 _
                                                                          , 15}

    ''' <summary>
    ''' Three codes, each of which also appears in OfficeVersions.
    ''' </summary>
    Friend Shared ReadOnly AddInOfficeVersions As New List(Of Integer) From {12 _
                                                                               , 14 _
                                                                               , 15}

    ''' <summary>
    ''' Cached base folder. It stays Nothing until BuildReplacedTemplate finds a folder that exists,
    ''' and every later template then expands against it. Directory.Exists(Nothing) is False, so the
    ''' Nothing start value triggers the first lookup.
    ''' </summary>
    Private Shared InstallDirectory As String = Nothing
    ''' <summary>
    ''' Filled from FileHelper.GetSupportDirectory the first time BuildReplacedTemplate runs. If
    ''' that call returns Nothing, the lookup repeats on the next call.
    ''' </summary>
    Private Shared SupportDirectory As String = Nothing

    ''' <summary>
    ''' Rows checked by CollectMissingEntries in list order. Three shapes occur: a path with a named
    ''' value, a path with String.Empty naming the key's default value, and a path alone for a
    ''' key-existence check. Key paths may hold tokens that BuildReplacedTemplate substitutes. For
    ''' example, the data of the first row uses the same string-table id that BuildReplacedTemplate
    ''' replaces with the install folder, and the fourth row's data uses the id it replaces with the
    ''' edition name.
    ''' </summary>
    Friend Shared ReadOnly MainEntries As New List(Of RegistryEntry) From {New RegistryEntry(StringTable.ds(-823458432), StringTable.ds(-823456765), RegistryValueKind.String, StringTable.ds(-823458411)), _
                                                                            New RegistryEntry(StringTable.ds(-823458432), StringTable.ds(-823459206), RegistryValueKind.String, StringTable.ds(-823459216)), _
                                                                            New RegistryEntry(StringTable.ds(-823459252), StringTable.ds(-823456765), RegistryValueKind.String, StringTable.ds(-823458411)), _
                                                                            New RegistryEntry(StringTable.ds(-823459252), StringTable.ds(-823459206), RegistryValueKind.String, StringTable.ds(-823459216)), _
                                                                            New RegistryEntry(StringTable.ds(-823459283), StringTable.ds(-823459308), RegistryValueKind.String, StringTable.ds(-823456915)), _
                                                                            New RegistryEntry(StringTable.ds(-823459283), StringTable.ds(-823459079), RegistryValueKind.String, StringTable.ds(-823459121)), _
                                                                            New RegistryEntry(StringTable.ds(-823459283), StringTable.ds(-823459196), RegistryValueKind.DWord, 3), _
                                                                            New RegistryEntry(StringTable.ds(-823458967), StringTable.ds(-823459308), RegistryValueKind.String, StringTable.ds(-823456915)), _
                                                                            New RegistryEntry(StringTable.ds(-823458967), StringTable.ds(-823459079), RegistryValueKind.String, StringTable.ds(-823459121)), _
                                                                            New RegistryEntry(StringTable.ds(-823458967), StringTable.ds(-823459196), RegistryValueKind.DWord, 3), _
                                                                            New RegistryEntry(StringTable.ds(-823459028), String.Empty, RegistryValueKind.String, StringTable.ds(-823459071)), _
                                                                            New RegistryEntry(StringTable.ds(-823459051), String.Empty, RegistryValueKind.String, StringTable.ds(-823458868)), _
                                                                            New RegistryEntry(StringTable.ds(-823458881), String.Empty, RegistryValueKind.String, StringTable.ds(-823459071)), _
                                                                            New RegistryEntry(StringTable.ds(-823459736), String.Empty, RegistryValueKind.String, StringTable.ds(-823458868)), _
                                                                            New RegistryEntry(StringTable.ds(-823459757), String.Empty, RegistryValueKind.String, StringTable.ds(-823459817)), _
                                                                            New RegistryEntry(StringTable.ds(-823459611), String.Empty, RegistryValueKind.String, StringTable.ds(-823459817)), _
                                                                            New RegistryEntry(StringTable.ds(-823459662), String.Empty, RegistryValueKind.String, StringTable.ds(-823459513)), _
                                                                            New RegistryEntry(StringTable.ds(-823459662), StringTable.ds(-823459552), RegistryValueKind.String, StringTable.ds(-823459573)), _
                                                                            New RegistryEntry(StringTable.ds(-823459557), String.Empty, RegistryValueKind.String, StringTable.ds(-823459817)), _
                                                                            New RegistryEntry(StringTable.ds(-823459413), String.Empty, RegistryValueKind.String, StringTable.ds(-823459817)), _
                                                                            New RegistryEntry(StringTable.ds(-823452036), String.Empty, RegistryValueKind.String, StringTable.ds(-823452131)), _
                                                                            New RegistryEntry(StringTable.ds(-823452036), StringTable.ds(-823459552), RegistryValueKind.String, StringTable.ds(-823459573)), _
                                                                            New RegistryEntry(StringTable.ds(-823451905), String.Empty, RegistryValueKind.String, StringTable.ds(-823451999)), _
                                                                            New RegistryEntry(StringTable.ds(-823452028), String.Empty, RegistryValueKind.String, StringTable.ds(-823451840)), _
                                                                            New RegistryEntry(StringTable.ds(-823451853), String.Empty, RegistryValueKind.String, StringTable.ds(-823451999)), _
                                                                            New RegistryEntry(StringTable.ds(-823451663), String.Empty, RegistryValueKind.String, StringTable.ds(-823451840)), _
                                                                            New RegistryEntry(StringTable.ds(-823451767), String.Empty, RegistryValueKind.String, StringTable.ds(-823451999)), _
                                                                            New RegistryEntry(StringTable.ds(-823452595), String.Empty, RegistryValueKind.String, StringTable.ds(-823451999)), _
                                                                            New RegistryEntry(StringTable.ds(-823452646)), _
                                                                            New RegistryEntry(StringTable.ds(-823452505)), _
                                                                            New RegistryEntry(StringTable.ds(-823452379), String.Empty, RegistryValueKind.String, StringTable.ds(-823452214)), _
                                                                            New RegistryEntry(StringTable.ds(-823452379), StringTable.ds(-823459552), RegistryValueKind.String, StringTable.ds(-823452200)), _
                                                                            New RegistryEntry(StringTable.ds(-823452379), StringTable.ds(-823452203), RegistryValueKind.String, StringTable.ds(-823451999)), _
                                                                            New RegistryEntry(StringTable.ds(-823452379), StringTable.ds(-823452255), RegistryValueKind.String, StringTable.ds(-823452238)), _
                                                                            New RegistryEntry(StringTable.ds(-823452379), StringTable.ds(-823453120), RegistryValueKind.String, StringTable.ds(-823453141)), _
                                                                            New RegistryEntry(StringTable.ds(-823452379), StringTable.ds(-823453124), RegistryValueKind.String, StringTable.ds(-823453171)), _
                                                                            New RegistryEntry(StringTable.ds(-823452957), StringTable.ds(-823452203), RegistryValueKind.String, StringTable.ds(-823451999)), _
                                                                            New RegistryEntry(StringTable.ds(-823452957), StringTable.ds(-823452255), RegistryValueKind.String, StringTable.ds(-823452238)), _
                                                                            New RegistryEntry(StringTable.ds(-823452957), StringTable.ds(-823453120), RegistryValueKind.String, StringTable.ds(-823453141)), _
                                                                            New RegistryEntry(StringTable.ds(-823452957), StringTable.ds(-823453124), RegistryValueKind.String, StringTable.ds(-823453171)), _
                                                                            New RegistryEntry(StringTable.ds(-823453053), String.Empty, RegistryValueKind.String, StringTable.ds(-823451999)), _
                                                                            New RegistryEntry(StringTable.ds(-823452845), String.Empty, RegistryValueKind.String, StringTable.ds(-823451999)), _
                                                                            New RegistryEntry(StringTable.ds(-823452700)), _
                                                                            New RegistryEntry(StringTable.ds(-823452771)), _
                                                                            New RegistryEntry(StringTable.ds(-823453457), String.Empty, RegistryValueKind.String, StringTable.ds(-823452214)), _
                                                                            New RegistryEntry(StringTable.ds(-823453457), StringTable.ds(-823459552), RegistryValueKind.String, StringTable.ds(-823452200)), _
                                                                            New RegistryEntry(StringTable.ds(-823453457), StringTable.ds(-823452203), RegistryValueKind.String, StringTable.ds(-823451999)), _
                                                                            New RegistryEntry(StringTable.ds(-823453457), StringTable.ds(-823452255), RegistryValueKind.String, StringTable.ds(-823452238)), _
                                                                            New RegistryEntry(StringTable.ds(-823453457), StringTable.ds(-823453120), RegistryValueKind.String, StringTable.ds(-823453141)), _
                                                                            New RegistryEntry(StringTable.ds(-823453457), StringTable.ds(-823453124), RegistryValueKind.String, StringTable.ds(-823453171)), _
                                                                            New RegistryEntry(StringTable.ds(-823453560), StringTable.ds(-823452203), RegistryValueKind.String, StringTable.ds(-823451999)), _
                                                                            New RegistryEntry(StringTable.ds(-823453560), StringTable.ds(-823452255), RegistryValueKind.String, StringTable.ds(-823452238)), _
                                                                            New RegistryEntry(StringTable.ds(-823453560), StringTable.ds(-823453120), RegistryValueKind.String, StringTable.ds(-823453141)), _
                                                                            New RegistryEntry(StringTable.ds(-823453560), StringTable.ds(-823453124), RegistryValueKind.String, StringTable.ds(-823453171)), _
                                                                            New RegistryEntry(StringTable.ds(-823453404), String.Empty, RegistryValueKind.String, StringTable.ds(-823453440)), _
                                                                            New RegistryEntry(StringTable.ds(-823453201), String.Empty, RegistryValueKind.String, StringTable.ds(-823453243)), _
                                                                            New RegistryEntry(StringTable.ds(-823453268), String.Empty, RegistryValueKind.String, StringTable.ds(-823453290)), _
                                                                            New RegistryEntry(StringTable.ds(-823454136)), _
                                                                            New RegistryEntry(StringTable.ds(-823454152)), _
                                                                            New RegistryEntry(StringTable.ds(-823453981), String.Empty, RegistryValueKind.String, StringTable.ds(-823454034)), _
                                                                            New RegistryEntry(StringTable.ds(-823454056), String.Empty, RegistryValueKind.String, StringTable.ds(-823453440)), _
                                                                            New RegistryEntry(StringTable.ds(-823453840), String.Empty, RegistryValueKind.String, StringTable.ds(-823453243)), _
                                                                            New RegistryEntry(StringTable.ds(-823453894), String.Empty, RegistryValueKind.String, StringTable.ds(-823453290)), _
                                                                            New RegistryEntry(StringTable.ds(-823453704)), _
                                                                            New RegistryEntry(StringTable.ds(-823453788)), _
                                                                            New RegistryEntry(StringTable.ds(-823454597), String.Empty, RegistryValueKind.String, StringTable.ds(-823454034)), _
                                                                            New RegistryEntry(StringTable.ds(-823454670), String.Empty, RegistryValueKind.String, StringTable.ds(-823454690)), _
                                                                            New RegistryEntry(StringTable.ds(-823454490), String.Empty, RegistryValueKind.String, StringTable.ds(-823454499)), _
                                                                            New RegistryEntry(StringTable.ds(-823454555), String.Empty, RegistryValueKind.String, StringTable.ds(-823454360)), _
                                                                            New RegistryEntry(StringTable.ds(-823454398)), _
                                                                            New RegistryEntry(StringTable.ds(-823454413)), _
                                                                            New RegistryEntry(StringTable.ds(-823454233), String.Empty, RegistryValueKind.String, StringTable.ds(-823454034)), _
                                                                            New RegistryEntry(StringTable.ds(-823454301), String.Empty, RegistryValueKind.String, StringTable.ds(-823454690)), _
                                                                            New RegistryEntry(StringTable.ds(-823454309), String.Empty, RegistryValueKind.String, StringTable.ds(-823454499)), _
                                                                            New RegistryEntry(StringTable.ds(-823455154), String.Empty, RegistryValueKind.String, StringTable.ds(-823454360)), _
                                                                            New RegistryEntry(StringTable.ds(-823455219)), _
                                                                            New RegistryEntry(StringTable.ds(-823455030)), _
                                                                            New RegistryEntry(StringTable.ds(-823455094), String.Empty, RegistryValueKind.String, StringTable.ds(-823454034)), _
                                                                            New RegistryEntry(StringTable.ds(-823454910), String.Empty, RegistryValueKind.String, StringTable.ds(-823454930)), _
                                                                            New RegistryEntry(StringTable.ds(-823454974), String.Empty, RegistryValueKind.String, StringTable.ds(-823454731)), _
                                                                            New RegistryEntry(StringTable.ds(-823454801), String.Empty, RegistryValueKind.String, StringTable.ds(-823455634)), _
                                                                            New RegistryEntry(StringTable.ds(-823455680)), _
                                                                            New RegistryEntry(StringTable.ds(-823455731)), _
                                                                            New RegistryEntry(StringTable.ds(-823455539), String.Empty, RegistryValueKind.String, StringTable.ds(-823454034)), _
                                                                            New RegistryEntry(StringTable.ds(-823455611), String.Empty, RegistryValueKind.String, StringTable.ds(-823454930)), _
                                                                            New RegistryEntry(StringTable.ds(-823455363), String.Empty, RegistryValueKind.String, StringTable.ds(-823454731)), _
                                                                            New RegistryEntry(StringTable.ds(-823455428), String.Empty, RegistryValueKind.String, StringTable.ds(-823455634)), _
                                                                            New RegistryEntry(StringTable.ds(-823455281)), _
                                                                            New RegistryEntry(StringTable.ds(-823455360)), _
                                                                            New RegistryEntry(StringTable.ds(-823447972), String.Empty, RegistryValueKind.String, StringTable.ds(-823454034)), _
                                                                            New RegistryEntry(StringTable.ds(-823447840), String.Empty, RegistryValueKind.String, StringTable.ds(-823447860)), _
                                                                            New RegistryEntry(StringTable.ds(-823447904), String.Empty, RegistryValueKind.String, StringTable.ds(-823447701)), _
                                                                            New RegistryEntry(StringTable.ds(-823447731), String.Empty, RegistryValueKind.String, StringTable.ds(-823447796)), _
                                                                            New RegistryEntry(StringTable.ds(-823447578)), _
                                                                            New RegistryEntry(StringTable.ds(-823447645)), _
                                                                            New RegistryEntry(StringTable.ds(-823448477), String.Empty, RegistryValueKind.String, StringTable.ds(-823454034)), _
                                                                            New RegistryEntry(StringTable.ds(-823448517), String.Empty, RegistryValueKind.String, StringTable.ds(-823447860)), _
                                                                            New RegistryEntry(StringTable.ds(-823448557), String.Empty, RegistryValueKind.String, StringTable.ds(-823447701)), _
                                                                            New RegistryEntry(StringTable.ds(-823448366), String.Empty, RegistryValueKind.String, StringTable.ds(-823447796)), _
                                                                            New RegistryEntry(StringTable.ds(-823448211)), _
                                                                            New RegistryEntry(StringTable.ds(-823448282)), _
                                                                            New RegistryEntry(StringTable.ds(-823448078), String.Empty, RegistryValueKind.String, StringTable.ds(-823454034)), _
                                                                            New RegistryEntry(StringTable.ds(-823448186), String.Empty, RegistryValueKind.String, StringTable.ds(-823448990)), _
                                                                            New RegistryEntry(StringTable.ds(-823449011), String.Empty, RegistryValueKind.String, StringTable.ds(-823449025)), _
                                                                            New RegistryEntry(StringTable.ds(-823449063), String.Empty, RegistryValueKind.String, StringTable.ds(-823448889)), _
                                                                            New RegistryEntry(StringTable.ds(-823448903)), _
                                                                            New RegistryEntry(StringTable.ds(-823448723)), _
                                                                            New RegistryEntry(StringTable.ds(-823448748), String.Empty, RegistryValueKind.String, StringTable.ds(-823454034)), _
                                                                            New RegistryEntry(StringTable.ds(-823448597), String.Empty, RegistryValueKind.String, StringTable.ds(-823448990)), _
                                                                            New RegistryEntry(StringTable.ds(-823448637), String.Empty, RegistryValueKind.String, StringTable.ds(-823449025)), _
                                                                            New RegistryEntry(StringTable.ds(-823448695), String.Empty, RegistryValueKind.String, StringTable.ds(-823448889)), _
                                                                            New RegistryEntry(StringTable.ds(-823449533)), _
                                                                            New RegistryEntry(StringTable.ds(-823449597)), _
                                                                            New RegistryEntry(StringTable.ds(-823449402), String.Empty, RegistryValueKind.String, StringTable.ds(-823454034))}

    ''' <summary>
    ''' Uses the same three row shapes as MainEntries, and many value-name and data ids recur. Where
    ''' the matching MainEntries rows use data id -823453141, the token BuildReplacedTemplate
    ''' replaces with the credential key path, the rows here with value name -823453120 use
    ''' -823449902 instead.
    ''' </summary>
    Friend Shared ReadOnly AlternateEntries As New List(Of RegistryEntry) From {New RegistryEntry(StringTable.ds(-823449455), String.Empty, RegistryValueKind.String, StringTable.ds(-823459817)), _
                                                                                 New RegistryEntry(StringTable.ds(-823449259), String.Empty, RegistryValueKind.String, StringTable.ds(-823459817)), _
                                                                                 New RegistryEntry(StringTable.ds(-823449118)), _
                                                                                 New RegistryEntry(StringTable.ds(-823449201)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450099), String.Empty, RegistryValueKind.String, StringTable.ds(-823452214)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450099), StringTable.ds(-823459552), RegistryValueKind.String, StringTable.ds(-823452200)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450099), StringTable.ds(-823452203), RegistryValueKind.String, StringTable.ds(-823459817)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450099), StringTable.ds(-823452255), RegistryValueKind.String, StringTable.ds(-823452238)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450099), StringTable.ds(-823453120), RegistryValueKind.String, StringTable.ds(-823449902)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450099), StringTable.ds(-823453124), RegistryValueKind.String, StringTable.ds(-823453171)), _
                                                                                 New RegistryEntry(StringTable.ds(-823449951), StringTable.ds(-823452203), RegistryValueKind.String, StringTable.ds(-823459817)), _
                                                                                 New RegistryEntry(StringTable.ds(-823449951), StringTable.ds(-823452255), RegistryValueKind.String, StringTable.ds(-823452238)), _
                                                                                 New RegistryEntry(StringTable.ds(-823449951), StringTable.ds(-823453120), RegistryValueKind.String, StringTable.ds(-823449902)), _
                                                                                 New RegistryEntry(StringTable.ds(-823449951), StringTable.ds(-823453124), RegistryValueKind.String, StringTable.ds(-823453171)), _
                                                                                 New RegistryEntry(StringTable.ds(-823449791), String.Empty, RegistryValueKind.String, StringTable.ds(-823459817)), _
                                                                                 New RegistryEntry(StringTable.ds(-823449839), String.Empty, RegistryValueKind.String, StringTable.ds(-823459817)), _
                                                                                 New RegistryEntry(StringTable.ds(-823449670)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450541)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450451), String.Empty, RegistryValueKind.String, StringTable.ds(-823452214)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450451), StringTable.ds(-823459552), RegistryValueKind.String, StringTable.ds(-823452200)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450451), StringTable.ds(-823452203), RegistryValueKind.String, StringTable.ds(-823459817)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450451), StringTable.ds(-823452255), RegistryValueKind.String, StringTable.ds(-823452238)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450451), StringTable.ds(-823453120), RegistryValueKind.String, StringTable.ds(-823449902)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450451), StringTable.ds(-823453124), RegistryValueKind.String, StringTable.ds(-823453171)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450290), StringTable.ds(-823452203), RegistryValueKind.String, StringTable.ds(-823459817)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450290), StringTable.ds(-823452255), RegistryValueKind.String, StringTable.ds(-823452238)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450290), StringTable.ds(-823453120), RegistryValueKind.String, StringTable.ds(-823449902)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450290), StringTable.ds(-823453124), RegistryValueKind.String, StringTable.ds(-823453171)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450118), String.Empty, RegistryValueKind.String, StringTable.ds(-823451999)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450184), String.Empty, RegistryValueKind.String, StringTable.ds(-823451840)), _
                                                                                 New RegistryEntry(StringTable.ds(-823451024), String.Empty, RegistryValueKind.String, StringTable.ds(-823451999)), _
                                                                                 New RegistryEntry(StringTable.ds(-823451136), String.Empty, RegistryValueKind.String, StringTable.ds(-823451999)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450967)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450814)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450660), String.Empty, RegistryValueKind.String, StringTable.ds(-823452214)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450660), StringTable.ds(-823459552), RegistryValueKind.String, StringTable.ds(-823452200)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450660), StringTable.ds(-823452203), RegistryValueKind.String, StringTable.ds(-823451999)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450660), StringTable.ds(-823452255), RegistryValueKind.String, StringTable.ds(-823452238)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450660), StringTable.ds(-823453120), RegistryValueKind.String, StringTable.ds(-823449902)), _
                                                                                 New RegistryEntry(StringTable.ds(-823450660), StringTable.ds(-823453124), RegistryValueKind.String, StringTable.ds(-823453171)), _
                                                                                 New RegistryEntry(StringTable.ds(-823451523), StringTable.ds(-823452203), RegistryValueKind.String, StringTable.ds(-823451999)), _
                                                                                 New RegistryEntry(StringTable.ds(-823451523), StringTable.ds(-823452255), RegistryValueKind.String, StringTable.ds(-823452238)), _
                                                                                 New RegistryEntry(StringTable.ds(-823451523), StringTable.ds(-823453120), RegistryValueKind.String, StringTable.ds(-823449902)), _
                                                                                 New RegistryEntry(StringTable.ds(-823451523), StringTable.ds(-823453124), RegistryValueKind.String, StringTable.ds(-823453171))}

    ''' <summary>
    ''' Returns True when the entry's value exists in key with exactly the expected kind and a
    ''' non-null value; ValueData is not compared. An entry with ValueName Nothing never touches key
    ''' and returns True, so the caller's ability to open the key is the whole test.
    ''' </summary>
    Friend Shared Function IsEntryPresent( _
        ByVal entry As RegistryEntry, ByVal key As RegistryKey _
        ) As Boolean

        Dim present As Boolean = True

        Try
            If Not entry.ValueName Is Nothing Then
                ' GetValueKind throws when the value name does not exist, and the Catch below
                ' turns that into False. String.Empty addresses the key's default value.
                Dim kind As RegistryValueKind = key.GetValueKind(entry.ValueName)

                ' Kinds must match exactly, so a value stored as ExpandString where String is
                ' expected counts as missing.
                If kind = entry.ValueKind Then
                    Dim value As Object = key.GetValue(entry.ValueName)

                    Select Case kind
                        Case RegistryValueKind.String
                            present = Not CType(value, String) Is Nothing

                        Case RegistryValueKind.DWord
                            present = Not value Is Nothing

                        ' Only String and DWord are recognised. Any other expected kind reports
                        ' the value missing, even when it matches the stored kind. The tables use
                        ' only String, DWord, or a Nothing value name.
                        Case Else
                            present = False

                    End Select
                Else
                    present = False

                End If
            End If
        Catch ex As Exception
            ' Any failure reads as missing rather than propagating, including a Nothing key when a
            ' value name is given.
            present = False
        End Try

        Return present
    End Function

    ''' <summary>
    ''' Probes write access by opening one HKEY_CURRENT_USER subkey writable and closing it at once.
    ''' Only SecurityException counts as no access; other exceptions reach the caller. When access
    ''' is denied and quiet is False, a warning box naming the root key is shown before False is
    ''' returned.
    ''' </summary>
    Friend Shared Function CheckUserRegistryAccess( _
        ByVal quiet As Boolean _
        ) As Boolean

        Dim hasAccess As Boolean

        Dim userKey As RegistryKey = Registry.CurrentUser

        Try
            ' Requesting writable access is what raises SecurityException for a user who may not
            ' write. The key is closed straight away because only the permission check matters.
            userKey.OpenSubKey(StringTable.ds(-823451156), True).Close()
            hasAccess = True
        Catch ex As System.Security.SecurityException
            hasAccess = False
        End Try

        If hasAccess = False AndAlso quiet = False Then
            ' userKey.ToString gives the root key's name, which sits between two message
            ' fragments. DefaultDesktopOnly shows the box on the default desktop without needing
            ' an owning window.
            System.Windows.Forms.MessageBox.Show(StringTable.ds(-823451139) + userKey.ToString + StringTable.ds(-823451355), StringTable.ds(-823456915), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
        End If

        Return hasAccess
    End Function

    ''' <summary>
    ''' Returns True only when a HKEY_LOCAL_MACHINE value equals the machine-wide edition name. It
    ''' tries a primary key path, then a fallback. The fallback path and value name use the same
    ''' string-table ids as the fourth MainEntries row, whose data token BuildReplacedTemplate
    ''' replaces with the edition name. Missing keys or any exception give False.
    ''' </summary>
    Friend Shared Function IsInstallValueMatched() As Boolean
        Dim matched As Boolean = False

        Try
            ' Opened read-only, so the check needs no write rights on HKEY_LOCAL_MACHINE.
            Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey(StringTable.ds(-823451226), False)

            If key Is Nothing Then
                key = Registry.LocalMachine.OpenSubKey(StringTable.ds(-823459252), False)
            End If

            If Not key Is Nothing Then
                Dim value As Object = key.GetValue(StringTable.ds(-823459206))

                ' Convert.ToString turns a missing value (Nothing) into a string without throwing,
                ' so a missing value simply goes through the comparison.
                If Convert.ToString(value) = GetEditionName(True) Then
                    matched = True
                End If

                key.Close()
            End If
        Catch ex As Exception
            matched = False
        End Try

        Return matched
    End Function

    ''' <summary>
    ''' Maps the scope flag to one of two fixed names. BuildReplacedTemplate substitutes the result
    ''' into templates, and IsInstallValueMatched compares the machine-wide name with the stored
    ''' value.
    ''' </summary>
    Friend Shared Function GetEditionName( _
        ByVal machineWide As Boolean _
        ) As String

        If Not machineWide Then
            Return StringTable.ds(-823451253)
        Else
            Return StringTable.ds(-823451260)
        End If
    End Function

    ''' <summary>
    ''' Expands the tokens in template into concrete paths and text. The install and support folders
    ''' come from shared caches filled on first use. The three subfolder names are one shared name
    ''' unless useAlternateBase picks three separate ones. The admin text depends on requiresAdmin
    ''' and the edition name on machineWide. Throws when no existing install folder is found, and
    ''' template must not be Nothing because Replace is called on it.
    ''' </summary>
    Friend Shared Function BuildReplacedTemplate( _
        ByVal machineWide As Boolean, _
        ByVal template As String, _
        ByVal requiresAdmin As Boolean, _
        ByVal useAlternateBase As Boolean _
        ) As String

        Dim targetFolder, tmpFolder, varFolder, edition, adminNote As String

        ' All three subfolders default to the same name, so without useAlternateBase the three
        ' path tokens expand to the same folder.
        targetFolder = StringTable.ds(-823443861)
        tmpFolder = StringTable.ds(-823443861)
        varFolder = StringTable.ds(-823443861)
        edition = GetEditionName(machineWide)

        If SupportDirectory Is Nothing Then
            SupportDirectory = FileHelper.GetSupportDirectory()
        End If

        If Not Directory.Exists(InstallDirectory) Then
            ' The field is filled and validated until a call finds the folder. The first call that
            ' finds it fixes the base for every later template, whatever their useAlternateBase.
            InstallDirectory = If(useAlternateBase, StringTable.ds(-823443866), GetParentDirectory())

            ' Both failures leave InstallDirectory holding the rejected value. That value fails
            ' Directory.Exists, so the next call retries the lookup instead of keeping it.
            If String.IsNullOrEmpty(InstallDirectory) Then
                Throw New Exception(StringTable.ds(-823443891))

            ElseIf Not Directory.Exists(InstallDirectory) Then
                Throw New Exception(StringTable.ds(-823443725))

            End If
        End If

        ' These names are chosen per call, while InstallDirectory may have been fixed by an
        ' earlier call with the other useAlternateBase value. A call can therefore combine
        ' alternate subfolder names with the main base, or the reverse.
        If useAlternateBase Then
            targetFolder = StringTable.ds(-823443612)
            tmpFolder = StringTable.ds(-823443623)
            varFolder = StringTable.ds(-823443654)
        End If

        If requiresAdmin Then
            adminNote = StringTable.ds(-823443685)
        Else
            adminNote = StringTable.ds(-823443473)
        End If

        ' Tokens are replaced one after another, so later steps also search text inserted by
        ' earlier ones. For example, an install folder containing the edition token would have
        ' that token replaced as well. Tokens absent from the template leave the text unchanged.
        Dim result As String = template.Replace(StringTable.ds(-823458411), InstallDirectory)
        result = result.Replace(StringTable.ds(-823443459), SupportDirectory)
        ' Path.Combine adds a separator only when InstallDirectory does not already end with one.
        ' A base ending in a backslash plus a folder name yields a single backslash between them.
        result = result.Replace(StringTable.ds(-823443518), Path.Combine(InstallDirectory, targetFolder))
        result = result.Replace(StringTable.ds(-823443504), Path.Combine(InstallDirectory, tmpFolder))
        result = result.Replace(StringTable.ds(-823443527), Path.Combine(InstallDirectory, varFolder))
        result = result.Replace(StringTable.ds(-823443577), adminNote)
        ' CredentialStore.GetCredentialKeyPath() is called for every template, including templates without this
        ' token.
        result = result.Replace(StringTable.ds(-823453141), CredentialStore.GetCredentialKeyPath())
        ' The edition is replaced last. With machineWide True it is the same name
        ' IsInstallValueMatched expects to find stored.
        result = result.Replace(StringTable.ds(-823459216), edition)

        Return result
    End Function

    ''' <summary>
    ''' Checks every MainEntries row, under HKEY_LOCAL_MACHINE when machineWide is True and under
    ''' HKEY_CURRENT_USER otherwise, expanding each key path with the main base (useAlternateBase
    ''' False). It returns one report line per missing row, a fixed all-present text when nothing is
    ''' missing, or an error text when anything throws. hasMissing is False only in the all-present
    ''' case.
    ''' </summary>
    Friend Shared Function CollectMissingEntries( _
        ByVal machineWide As Boolean, _
        ByVal requiresAdmin As Boolean, _
        ByRef hasMissing As Boolean _
        ) As String

        Dim report As String = Nothing
        ' present carries over between iterations and is reset to True after each reported row. A
        ' row with an empty KeyPath is never checked, so it keeps True and is never reported.
        Dim present As Boolean = True
        Dim rootKey As RegistryKey = Nothing

        Try
            rootKey = If(machineWide, Registry.LocalMachine, Registry.CurrentUser)

            For Each entry As RegistryEntry In MainEntries
                If Not String.IsNullOrEmpty(entry.KeyPath) Then
                    ' When OpenSubKeyOrNull returns Nothing, the row is marked missing without
                    ' calling IsEntryPresent. Otherwise the opened key is closed right after the
                    ' check.
                    Dim subKey As RegistryKey = OpenSubKeyOrNull(rootKey, BuildReplacedTemplate(machineWide, entry.KeyPath, requiresAdmin, False))
                    If subKey IsNot Nothing Then
                        present = IsEntryPresent(entry, subKey)
                        subKey.Close()
                    Else
                        present = False
                    End If
                End If

                If Not present Then
                    ' The path is expanded again so the line shows the concrete path. report
                    ' starts as Nothing, which VB's + treats as empty text, and key-only rows
                    ' contribute nothing after the separator because ValueName is Nothing.
                    ' Example: two missing rows give two fragments in list order, each ending with
                    ' the same separator FindSuspiciousKeys puts between key paths.
                    report += StringTable.ds(-823444831) + BuildReplacedTemplate(machineWide, entry.KeyPath, requiresAdmin, False) + StringTable.ds(-823444810) + entry.ValueName + StringTable.ds(-823444851)
                    present = True
                End If
            Next
        Catch ex As Exception
            ' Any exception discards the lines gathered so far and returns only the error text,
            ' including BuildReplacedTemplate failing to find the install folder. hasMissing then
            ' becomes True because report is no longer Nothing.
            report = StringTable.ds(-823444860) + ex.Message + StringTable.ds(-823444636)
        End Try

        ' VB string comparison treats Nothing and an empty string as equal, so an empty report
        ' also counts as nothing missing.
        If report = Nothing Then
            report = StringTable.ds(-823444612)
            hasMissing = False
        Else
            hasMissing = True
        End If

        Return report
    End Function

    ''' <summary>
    ''' For each code in OfficeVersions, looks at two key paths under HKEY_CURRENT_USER and lists keys
    ''' holding a binary value whose letters and digits contain one of three search strings. found
    ''' is True only when at least one value matched.
    ''' </summary>
    Friend Shared Function FindSuspiciousKeys( _
        ByRef found As Boolean _
        ) As String

        ' Gets one copy of the key path per matching value, so a key with two matching values
        ' appears twice.
        Dim keyList As String = String.Empty
        ' Counts matching values, not distinct keys. It only selects the header wording at the
        ' end.
        Dim matchCount As Integer = 0

        found = False

        For Each version As Integer In OfficeVersions
            Dim matched As Boolean

            Dim pass As Integer
            ' The two passes differ only in the path prefix and share the suffix. For example,
            ' code 12 gives prefix + "12" + suffix.
            For pass = 1 To 2
                Dim keyPath As String
                If pass = 1 Then
                    keyPath = StringTable.ds(-823444666) + version.ToString + StringTable.ds(-823444699)
                Else
                    keyPath = StringTable.ds(-823444707) + version.ToString + StringTable.ds(-823444699)
                End If

                Dim productKey As RegistryKey = Nothing
                Try
                    ' Opened with write access although the code below only reads. A key the user
                    ' cannot open writable throws, and the Catch skips that path; a missing key
                    ' returns Nothing and is skipped too.
                    productKey = Registry.CurrentUser.OpenSubKey(keyPath, True)
                    If productKey IsNot Nothing Then
                        If productKey.ValueCount > 0 Then
                            Dim valueNames As String() = productKey.GetValueNames()

                            If valueNames IsNot Nothing AndAlso valueNames.Length > 0 Then
                                Dim nameIndex As Integer
                                For nameIndex = valueNames.GetLowerBound(0) To valueNames.GetUpperBound(0)
                                    Dim valueName As String = valueNames(nameIndex)

                                    ' Only Binary values are decoded. The String.IsNullOrEmpty
                                    ' test skips the key's default value name.
                                    If Not String.IsNullOrEmpty(valueName) AndAlso productKey.GetValueKind(valueName) = RegistryValueKind.Binary Then
                                        Dim rawValue As Object = productKey.GetValue(valueName)
                                        If rawValue IsNot Nothing AndAlso TypeOf rawValue Is Byte() Then
                                            Dim data As Byte() = TryCast(rawValue, Byte())
                                            If data IsNot Nothing AndAlso data.Length > 0 Then
                                                Dim text As String = String.Empty
                                                Dim byteIndex As Integer
                                                For byteIndex = data.GetLowerBound(0) To data.GetUpperBound(0)
                                                    ' Val on a Byte yields its numeric value, so the
                                                    ' Select sees 0 to 255 and keeps only the ASCII
                                                    ' codes of letters and digits.
                                                    Select Case CInt(Val(data(byteIndex)))
                                                        Case 48 To 57, 65 To 90, 97 To 122 '0-9, A-Z, a-z
                                                            ' The byte becomes its decimal text, is parsed back
                                                            ' to an integer, and is passed to Chr, giving the
                                                            ' character with that code. Example: bytes 65, 0,
                                                            ' 66, 0 give "AB" because 0 is outside the ranges,
                                                            ' and bytes 97, 45, 49 give "a1" because 45 is
                                                            ' dropped.
                                                            text += Chr(CInt((data(byteIndex).ToString))).ToString
                                                    End Select
                                                Next

                                                If Not String.IsNullOrEmpty(text) Then
                                                    matched = False
                                                    ' The text is upper-cased before each test, and it
                                                    ' only ever holds A-Z and 0-9. A search string can
                                                    ' therefore match only if it consists of upper-case
                                                    ' letters and digits.
                                                    If text.ToUpper.Contains(StringTable.ds(-823456915)) OrElse _
                                                       text.ToUpper.Contains(StringTable.ds(-823444536)) OrElse _
                                                       text.ToUpper.Contains(StringTable.ds(-823444524)) Then

                                                        matched = True
                                                    End If

                                                    ' A value that contains more than one search string
                                                    ' still counts once.
                                                    If matched Then
                                                        found = True
                                                        matchCount += 1
                                                        If String.IsNullOrEmpty(keyList) Then
                                                            keyList = keyPath
                                                        Else
                                                            keyList += StringTable.ds(-823444851) + keyPath
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If

                        productKey.Close()
                        productKey = Nothing
                    End If
                Catch ex As Exception
                    productKey = Nothing
                End Try
            Next
        Next

        ' The header depends on the count: no matches give a fixed text on its own, exactly one
        ' match gets one prefix, and two or more get another. Example: two matching values under
        ' the same key make matchCount 2 and pick the second prefix, even though only one key path
        ' is repeated.
        If String.IsNullOrEmpty(keyList) Then
            keyList = StringTable.ds(-823444559)
        ElseIf matchCount > 1 Then
            keyList = StringTable.ds(-823444585) + keyList
        Else
            keyList = StringTable.ds(-823445429) + keyList
        End If

        Return keyList
    End Function

    ''' <summary>
    ''' Reads a DWORD flag from HKEY_CURRENT_USER, trying the primary key path and then the
    ''' fallback, the same two paths SetFlagValue writes. Returns True only for the value 1. A
    ''' missing value gives False, since Convert.ToInt32(Nothing) is 0, and so do any other number
    ''' or a failed conversion.
    ''' </summary>
    Friend Shared Function IsFlagEnabled() As Boolean
        Dim enabled As Boolean = False

        Try
            Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey(StringTable.ds(-823451226), False)

            If key Is Nothing Then
                key = Registry.CurrentUser.OpenSubKey(StringTable.ds(-823459252), False)
            End If

            If Not key Is Nothing Then
                Dim value As Object = key.GetValue(StringTable.ds(-823445218))

                ' Convert.ToInt32 also accepts a stored string such as "1". Text that is not a
                ' number throws, and the Catch turns that into False.
                If Convert.ToInt32(value) = 1 Then
                    enabled = True
                End If

                key.Close()
            End If
        Catch ex As Exception
            enabled = False
        End Try

        Return enabled
    End Function

    ''' <summary>
    ''' Writes the flag that IsFlagEnabled reads, creating the key if needed. Convert.ToInt32(True)
    ''' is 1 and False is 0, which matches the = 1 test in IsFlagEnabled, whereas CInt(True) gives
    ''' -1. Exceptions from CreateSubKey or the write are not caught and reach the caller.
    ''' </summary>
    Friend Shared Sub SetFlagValue( _
        ByVal enabled As Boolean _
        )

        ' CreateSubKey opens the key if it exists and creates it otherwise. The fallback path
        ' below runs only when this call returns Nothing.
        Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey(StringTable.ds(-823451226))

        If key Is Nothing Then
            key = Registry.CurrentUser.CreateSubKey(StringTable.ds(-823459252))
        End If

        If Not key Is Nothing Then
            ' The flag value goes to SetDwordValue, and the key is closed only after it returns.
            SetDwordValue(key, StringTable.ds(-823445218), Convert.ToInt32(enabled))
            key.Close()
        End If
    End Sub
End Class

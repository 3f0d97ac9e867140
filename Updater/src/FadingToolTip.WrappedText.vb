#Region "Control subclasses"
'---------------------------------------------------------------------------------
Partial Friend NotInheritable Class FadingToolTip
    Inherits System.Windows.Forms.ToolTip

    '-----------------------------------------------------------------------------
    Public Sub SetWrappedText(tToolTipControl As Control, TitleString As String, TextString As String)

        '--------------------------------------------------------------------------
        ' There is a standard .NET tooltip but it doesn't wrap long separated text
        '   So write a class to do it for us, looping over the parts and measuring
        '   each line as it is built up

        Dim TextMultiLine As String = String.Empty
        Dim MaxStringWidth As Integer
        Dim TitleLineEnd As String
        Dim SourceString As String
        Dim TitleWidth As Integer
        Dim MaxToolTipWidth As Integer = GetMaxLength()

        Dim ii As Integer   ' count of input string lines (original parameter)
        Dim jj As Integer   ' count of output string lines (built up here)
        Dim kk As Integer   ' count of split substrings
        Dim ll As Integer   ' index of output string lines when appending them
        Dim Lines() As String   ' string array holding the lines (words) in a tooltip string
        Dim ReturnedLines() As String
        Dim TargetLines() As String
        Dim LineCount As Integer = 0

        ' TitleLineEnd is the string from StringTable.Localize(-823442533) repeated GetMaxCount()
        ' times, with negative counts clamped to zero. It is put in front of each wrapped piece of
        ' a line, and its width is taken off the usable width.
        TitleLineEnd = StrDup(Math.Max(0, GetMaxCount()), StringTable.Localize(-823442533))
        MaxStringWidth = 0

        If tToolTipControl IsNot Nothing Then

            Try
                Me.ToolTipTitle = TitleString

                If String.IsNullOrEmpty(TitleString) Then
                    ' With no title there is no prefix, so wrapped lines start at the left edge
                    ' and keep the full width.
                    TitleLineEnd = String.Empty
                Else
                    TitleWidth = TextRenderer.MeasureText(TitleString, tToolTipControl.Font).Width

                    ' A title wider than the usual limit raises the limit, so the body wraps no
                    ' narrower than the title. For example, a limit of 250 with a 320-pixel title
                    ' gives 320.
                    If TitleWidth > MaxToolTipWidth Then MaxToolTipWidth = TitleWidth
                End If

                If Not String.IsNullOrEmpty(TextString) Then

                    ' first modify strings provided to treat any doubled separators or embedded newlines properly
                    MaxStringWidth = MaxToolTipWidth - TextRenderer.MeasureText(TitleLineEnd, tToolTipControl.Font).Width
                    ' The width left after the prefix has a floor of 100 pixels. For example, a
                    ' limit of 110 with a 20-pixel prefix gives 90, which is raised to 100, so a
                    ' wide prefix cannot squeeze the text into very narrow lines.
                    If MaxStringWidth < 100 Then MaxStringWidth = 100

                    ' These replacements run in order: doubled Lf and Cr pairs become localized
                    ' strings, doubled localized strings collapse to one, lone Cr becomes Lf, and
                    ' the -823444851 string becomes the -823442541 string. After this, -823442541
                    ' is the single line-break marker.
                    TextString = TextString.Replace(StrDup(2, ControlChars.Lf), StringTable.Localize(-823442541))
                    TextString = TextString.Replace(StrDup(2, ControlChars.Cr), StringTable.Localize(-823443349))
                    TextString = TextString.Replace(StrDup(2, StringTable.Localize(-823442541)), StringTable.Localize(-823442541))
                    TextString = TextString.Replace(StrDup(2, StringTable.Localize(-823444851)), StringTable.Localize(-823444851))
                    TextString = TextString.Replace(ControlChars.Cr, ControlChars.Lf)
                    TextString = TextString.Replace(ControlChars.Lf, ControlChars.Lf)
                    TextString = TextString.Replace(StringTable.Localize(-823444851), StringTable.Localize(-823442541))

                    ' Splitting only when the marker is present keeps text without line breaks as
                    ' a one-element array.
                    If TextString.Contains(StringTable.Localize(-823442541)) Then
                        Lines = Split(TextString, StringTable.Localize(-823442541))
                    Else
                        ReDim Lines(0)
                        Lines(0) = TextString
                    End If


                    If Lines Is Nothing Then
                        TextMultiLine = TextString
                    ElseIf Lines.Length < 1 Then
                        TextMultiLine = TextString
                    Else
                        For ii = Lines.GetLowerBound(0) To Lines.GetUpperBound(0)
                            SourceString = Lines(ii)
                            ' Empty entries, such as those left by markers at the start or end,
                            ' are dropped and do not add to LineCount.
                            If Not String.IsNullOrEmpty(SourceString) Then
                                ' if not on the first line then add a line separator
                                LineCount = LineCount + 1

                                ' Source lines are joined with the -823443357 string. Wrapped
                                ' pieces inside one source line are joined with -823442541 further
                                ' down.
                                If LineCount > 1 Then TextMultiLine = TextMultiLine & StringTable.Localize(-823443357)

                                If Not String.IsNullOrEmpty(SourceString) Then
                                    If Not SourceString.Contains(StringTable.Localize(-823442533)) Then
                                        TextMultiLine = TextMultiLine & SourceString
                                    Else
                                        ReturnedLines = Split(SourceString, StringTable.Localize(-823442533))

                                        ' TargetLines holds one slot per split piece. Since jj
                                        ' rises by at most one per piece, it can never pass the
                                        ' upper bound.
                                        ReDim TargetLines(ReturnedLines.GetUpperBound(0))
                                        jj = TargetLines.GetLowerBound(0)

                                        For kk = ReturnedLines.GetLowerBound(0) To ReturnedLines.GetUpperBound(0)
                                            ' When the slot is empty, the piece goes in without a
                                            ' width check, so one very long piece can still exceed
                                            ' MaxStringWidth. If both the prefix and the piece are
                                            ' empty, the slot stays empty and the next piece fills
                                            ' it.
                                            If String.IsNullOrEmpty(TargetLines(jj)) Then
                                                TargetLines(jj) = TitleLineEnd & ReturnedLines(kk)
                                            Else
                                                ' Greedy wrapping: the piece is measured as it would
                                                ' be appended. For example, with a 200-pixel limit,
                                                ' a 180-pixel line plus a 40-pixel piece gives 220,
                                                ' which is over the limit, so the piece starts the
                                                ' next slot.
                                                If TextRenderer.MeasureText(TargetLines(jj) & StringTable.Localize(-823442533) & ReturnedLines(kk), tToolTipControl.Font).Width > MaxStringWidth Then
                                                    jj = jj + 1
                                                    TargetLines(jj) = TitleLineEnd & ReturnedLines(kk)
                                                Else
                                                    TargetLines(jj) = TargetLines(jj) & StringTable.Localize(-823442533) & ReturnedLines(kk)
                                                End If
                                            End If
                                        Next

                                        ' jj is the last filled slot, so any unused slots at the
                                        ' end are never appended.
                                        For ll = 0 To jj
                                            If ll = 0 Then
                                                TextMultiLine = TextMultiLine & TargetLines(ll)
                                            Else
                                                TextMultiLine = TextMultiLine & StringTable.Localize(-823442541) & TargetLines(ll)
                                            End If
                                        Next    'TargetLines
                                    End If
                                End If
                            End If
                        Next        ' Lines
                    End If
                End If
                ' The wrapped text is set even when TextString was empty, in which case
                ' TextMultiLine stays empty.
                SetToolTip(tToolTipControl, TextMultiLine)

            Catch exAny As Exception
                ' On any error, the tooltip falls back to the text without wrapping. TextString
                ' may already hold some of the replacements made above.
                Trace.WriteLine(StringTable.Localize(-823443334) & exAny.Message & StringTable.Localize(-823457642))

                If Not String.IsNullOrEmpty(TitleString) Then Me.ToolTipTitle = TitleString
                SetToolTip(tToolTipControl, TextString)
            End Try

        End If
    End Sub   ' SetWrappedText

End Class ' FadingToolTip

#End Region

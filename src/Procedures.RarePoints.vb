' Converts the source command held in the shared Cmd1 into a generic feature appended to CMDs2,
' placing a banner of five comment commands before it. It relies on module-level state set
' elsewhere: Cmd1 must already point at the source feature, and Cmd2, X1 to Z1, InVal and RetVal
' are reused as scratch. The new feature takes Cmd1's ID, a type label for the current language,
' four points and several copied text fields. A warning that cites Counter is then recorded. Await
' Task.Yield hands control back to the caller between batches of edits.
Imports LaserConverter.Services
Imports PCDLRN

Partial Module Procedures

    Async Function CasoRarePoints() As Task
        'this portion of code is intended to 'pass-through' a few features
        '(angle point, corner point, high point and notch) which are not
        'laser features.
        '
        'We just want to pass those through as generic features, so we
        'add a note on the screen and then the generic feature command.

        For ct1 = 1 To 2
            ' Each Add is followed by LastCommand so that Cmd2 refers to the command just
            ' appended, and every command below follows the same pairing.
            CMDs2.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
            Cmd2 = CMDs2.LastCommand
            Cmd2.CommentCommand.CommentType = 3
            Cmd2.CommentCommand.Comment = "**"
            Await Task.Yield()
        Next

        CMDs2.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
        Cmd2 = CMDs2.LastCommand
        Cmd2.CommentCommand.CommentType = 3

        ' A Type other than 605, 606, 607 or 622 matches no branch, so this middle banner comment
        ' gets no text.
        If Cmd1.Type = 605 Then
            Cmd2.CommentCommand.Comment = "** ANGLE POINT  " & Cmd1.ID & "  CONVERTED TO GENERIC POINT FEATURE"
        ElseIf Cmd1.Type = 606 Then
            Cmd2.CommentCommand.Comment = "** CORNER POINT  " & Cmd1.ID & "  CONVERTED TO GENERIC POINT FEATURE"
        ElseIf Cmd1.Type = 607 Then
            Cmd2.CommentCommand.Comment = "**  HIGH POINT  " & Cmd1.ID & "  CONVERTED TO GENERIC POINT FEATURE"
        ElseIf Cmd1.Type = 622 Then
            Cmd2.CommentCommand.Comment = "** NOTCH  " & Cmd1.ID & "  CONVERTED TO GENERIC SQUARESLOT "
        End If
        Await Task.Yield()

        For ct1 = 1 To 2
            CMDs2.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
            Cmd2 = CMDs2.LastCommand
            Cmd2.CommentCommand.CommentType = 3
            Cmd2.CommentCommand.Comment = "**"
            Await Task.Yield()
        Next

        CMDs2.Add(597, True)
        ' From here on Cmd2 refers to the new feature rather than to the last banner comment, so
        ' every edit below targets the feature.
        Cmd2 = CMDs2.LastCommand
        Cmd2.ID = Cmd1.ID

        Await Task.Yield()
        'set the feature type text
        If Cmd1.Type = 605 Or Cmd1.Type = 606 Or Cmd1.Type = 607 Then
            ' Only the EN and ES language codes set a label. Any other strPCDMISLanguage value, or
            ' an unlisted Cmd1.Type, leaves the feature type text untouched.
            If strPCDMISLanguage = "EN" Then
                RetVal = Cmd2.PutText("POINT", 63, 0)
            End If
            If strPCDMISLanguage = "ES" Then
                RetVal = Cmd2.PutText("PUNTO", 63, 0)
            End If
        ElseIf Cmd1.Type = 622 Then
            If strPCDMISLanguage = "EN" Then
                RetVal = Cmd2.PutText("SQUARE_SLOT", 63, 0)
            End If
            If strPCDMISLanguage = "ES" Then
                RetVal = Cmd2.PutText("RANURA_CUADRADA", 63, 0)
            End If
        End If

        'transfer the point data
        Cmd1.FeatureCommand.GetPoint(0, 2, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(0, 2, X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(0, 3, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(0, 3, X1, Y1, Z1)
        Await Task.Yield()
        ' Second indices 2 and 3 are copied for first index 0 and then for 1. Each GetPoint
        ' overwrites the shared X1, Y1 and Z1 before its matching PutPoint.
        Cmd1.FeatureCommand.GetPoint(1, 2, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(1, 2, X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(1, 3, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(1, 3, X1, Y1, Z1)
        Await Task.Yield()
        'get each value, push twice
        InVal = Cmd1.GetText(109, 0)
        RetVal = Cmd2.PutText(InVal, 109, 0)
        RetVal = Cmd2.PutText(InVal, 307, 0)
        InVal = Cmd1.GetText(110, 0)
        RetVal = Cmd2.PutText(InVal, 110, 0)
        RetVal = Cmd2.PutText(InVal, 308, 0)
        InVal = Cmd1.GetText(111, 0)
        RetVal = Cmd2.PutText(InVal, 111, 0)
        RetVal = Cmd2.PutText(InVal, 309, 0)

        Await Task.Yield()
        If strPCDMISLanguage = "EN" Then
            RetVal = Cmd2.PutText("DEPENDENT", 64, 0)
        End If
        If strPCDMISLanguage = "ES" Then
            RetVal = Cmd2.PutText("DEPENDIENTE", 64, 0)
        End If
        'get each value, push twice
        InVal = Cmd1.GetText(35, 0)
        ' Here the source field differs from both destinations: the value at 35 goes to 34 and 29,
        ' and the value at 36 goes to 36 and 28.
        RetVal = Cmd2.PutText(InVal, 34, 0)
        RetVal = Cmd2.PutText(InVal, 29, 0)
        '
        InVal = Cmd1.GetText(36, 0)
        RetVal = Cmd2.PutText(InVal, 36, 0)
        RetVal = Cmd2.PutText(InVal, 28, 0)

        Await Task.Yield()
        ' Warning stays empty only when Cmd1.Type is none of the four handled values, which is
        ' what the final test checks.
        Dim Warning As String = String.Empty
        If Cmd1.Type = 605 Then
            Warning = "ANGLE POINT feature " & Cmd1.ID & " converted to generic POINT since it is NOT a laser feature. Source PP Line = " & Counter
        ElseIf Cmd1.Type = 606 Then
            Warning = "CORNER POINT feature " & Cmd1.ID & " converted to generic POINT since it is NOT a laser feature. Source PP Line = " & Counter
        ElseIf Cmd1.Type = 607 Then
            Warning = "HIGH POINT feature " & Cmd1.ID & " converted to generic POINT since it is NOT a laser feature. Source PP Line = " & Counter
        ElseIf Cmd1.Type = 622 Then
            Warning = "NOTCH feature " & Cmd1.ID & " converted to generic SQUARE SLOT since it is NOT a laser feature. Source PP Line = " & Counter
        End If
        If Warning.Length > 0 Then
            ' A type 622 feature with Counter at 40 records text ending in "Source PP Line = 40".
            ConversionContext.Diagnostics.RecordWarning(Warning)
        Else
            WarningsFound = True
        End If

    End Function

End Module

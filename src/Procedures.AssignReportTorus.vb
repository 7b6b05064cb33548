' Copies commands from the source command Cmd1 into the target collection CMDs2, one method per
' conversion case. Each method appends a new command at the end of CMDs2, takes it as Cmd2 through
' LastCommand, and then copies chosen text fields or points from Cmd1 into it. The methods share
' the variables Cmd1, Cmd2, CMDs2, InVal, RetVal, X1, Y1, Z1 and Counter, so Cmd1 must be set
' before any call. Await Task.Yield hands control back to the caller's context between steps.
Imports LaserConverter.Services

Partial Friend Module Procedures


    ''' <summary>
    ''' Appends a command of the same type as Cmd1 and copies two of its text fields into the new
    ''' command.
    ''' </summary>
    Public Async Function CasoAssign() As Task
        CMDs2.Add(Cmd1.Type, True)
        ' Add's return value is not used, so LastCommand is read right after the Add to get the
        ' command just appended.
        Cmd2 = CMDs2.LastCommand
        Await Task.Yield()

        ' Each GetText/PutText pair copies one field at index 0, and RetVal is overwritten by the
        ' next PutText, so a failed write goes unchecked.
        InVal = Cmd1.GetText(CType(133, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(133, PCDLRN.ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(134, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(134, PCDLRN.ENUM_FIELD_TYPES), 0)

    End Function
    ''' <summary>
    ''' Works like CasoAssign but copies four fields instead of two.
    ''' </summary>
    Public Async Function CasoPositiveReport() As Task
        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand
        Await Task.Yield()

        InVal = Cmd1.GetText(CType(277, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(277, PCDLRN.ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(278, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(278, PCDLRN.ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(279, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(279, PCDLRN.ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(462, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(462, PCDLRN.ENUM_FIELD_TYPES), 0)


    End Function
    ''' <summary>
    ''' Writes a five-line comment banner, then builds a command of type 597 from the source's ID,
    ''' two point types, five text fields and a warning.
    ''' </summary>
    Public Async Function CasoMeasuredTorus() As Task

        For ct1 = 1 To 2
            CMDs2.Add(PCDLRN.OBTYPE.PCD_COMMENT_COMMAND, True)
            Cmd2 = CMDs2.LastCommand
            ' Comment type 3 is set on every banner line, including the middle line that carries
            ' the ID.
            Cmd2.CommentCommand.CommentType = CType(3, PCDLRN.ENUM_PCD_COMMENT_TYPES)
            Cmd2.CommentCommand.Comment = "**"
            Await Task.Yield()
        Next
        '///////////////////////////////////////////////////////////
        CMDs2.Add(PCDLRN.OBTYPE.PCD_COMMENT_COMMAND, True)
        Cmd2 = CMDs2.LastCommand
        Cmd2.CommentCommand.CommentType = CType(3, PCDLRN.ENUM_PCD_COMMENT_TYPES)
        Cmd2.CommentCommand.Comment = "** TORUS  " & Cmd1.ID & "  CONVERTED TO GENERIC TORUS FEATURE"
        Await Task.Yield()
        '///////////////////////////////////////////////////////////////////////
        For ct1 = 1 To 2
            CMDs2.Add(PCDLRN.OBTYPE.PCD_COMMENT_COMMAND, True)
            Cmd2 = CMDs2.LastCommand
            Cmd2.CommentCommand.CommentType = CType(3, PCDLRN.ENUM_PCD_COMMENT_TYPES)
            Cmd2.CommentCommand.Comment = "**"
            Await Task.Yield()
        Next

        CMDs2.Add(CType(597, PCDLRN.OBTYPE), True)
        Cmd2 = CMDs2.LastCommand
        ' Keeps the source ID, which the banner and the warning also use.
        Cmd2.ID = Cmd1.ID
        'Changed Constuct type from "TORUS" to "TORO" and "TORUS"
        RetVal = Cmd2.PutText("TORUS", CType(63, PCDLRN.ENUM_FIELD_TYPES), 0)
        ' RetVal here is the only PutText result the code checks, so the fallback runs only when
        ' the first write fails.
        If (RetVal = False) Then
            RetVal = Cmd2.PutText("TORO", CType(63, PCDLRN.ENUM_FIELD_TYPES), 0)

        End If
        ' GetPoint fills X1, Y1 and Z1, and PutPoint then writes them. The same three variables
        ' are reused for point types 0 and 1 in datasets 2 and 3, so each Get must come just
        ' before its Put.
        Cmd1.FeatureCommand.GetPoint(CType(0, PCDLRN.FPOINT_TYPES), CType(2, PCDLRN.FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(0, PCDLRN.FPOINT_TYPES), CType(2, PCDLRN.FDATA_DATASET), X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(CType(0, PCDLRN.FPOINT_TYPES), CType(3, PCDLRN.FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(0, PCDLRN.FPOINT_TYPES), CType(3, PCDLRN.FDATA_DATASET), X1, Y1, Z1)
        Await Task.Yield()

        Cmd1.FeatureCommand.GetPoint(CType(1, PCDLRN.FPOINT_TYPES), CType(2, PCDLRN.FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(1, PCDLRN.FPOINT_TYPES), CType(2, PCDLRN.FDATA_DATASET), X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(CType(1, PCDLRN.FPOINT_TYPES), CType(3, PCDLRN.FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(1, PCDLRN.FPOINT_TYPES), CType(3, PCDLRN.FDATA_DATASET), X1, Y1, Z1)
        Await Task.Yield()

        InVal = Cmd1.GetText(CType(64, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(64, PCDLRN.ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(34, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(34, PCDLRN.ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(29, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(29, PCDLRN.ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(920, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(920, PCDLRN.ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(921, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(921, PCDLRN.ENUM_FIELD_TYPES), 0)
        ' Counter goes into the message as the source line, so it must hold the current position
        ' when this method runs.
        ConversionContext.Diagnostics.RecordWarning("TORUS feature " & Cmd1.ID & " converted to generic torus since it is NOT a laser feature. Source PP Line = " & Counter)


    End Function
End Module

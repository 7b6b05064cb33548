' Rebuilds machine-motion commands in a second command list from a source command. Each routine
' adds a command of the same type as Cmd1 to CMDs2, points Cmd2 at that new entry, and copies
' chosen fields across by reading text from Cmd1 and writing it into Cmd2. Cmd1 must be set before
' any routine is called, and CAxisPresent steers the move-point and rotary-table cases. The
' Task.Yield awaits hand control back to the caller between groups of copies.
Imports PCDLRN

Partial Module Procedures

    Public Async Function CasoAcceleration() As Task
        CMDs2.Add(Cmd1.Type, True)
        ' Cmd2 is taken from LastCommand straight after Add, so every PutText below lands on the
        ' command just created.
        Cmd2 = CMDs2.LastCommand
        Await Task.Yield()
        ' Acceleration, deceleration and sync values are copied as text at field index 0.
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_PM_ACCE, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_PM_ACCE, 0)
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_PM_DECE, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_PM_DECE, 0)
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_PM_SYNC, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_PM_SYNC, 0)
    End Function

    Public Async Function CasoClearPlane() As Task
        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand
        ' Clear-plane X and Y settings are copied for field indexes 1 and 2, giving four copies in
        ' all.
        For ct1 = 1 To 2
            Await Task.Yield()
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_CPLA_ACTIVE_X, ct1)
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_CPLA_ACTIVE_X, ct1)
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_CPLA_ACTIVE_Y, ct1)
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_CPLA_ACTIVE_Y, ct1)
        Next
    End Function

    Public Async Function CasoMachineMoves() As Task
        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand
        Await Task.Yield()
        ' For MOVE and MOVEPOINT the XYZ value is assigned as a whole instead of field by field.
        If Cmd1.Type = DMIS_CMDS.CMD_MOVE Or Cmd1.Type = DMIS_CMDS.CMD_MOVEPOINT Then
            Cmd2.MoveCommand.XYZ = Cmd1.MoveCommand.XYZ
        End If
        If Cmd1.Type = DMIS_CMDS.CMD_MOVEPOINTCPLATE Then
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_PM_X, 0)
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_PM_X, 0)
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_PM_Y, 0)
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_PM_Y, 0)
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_PM_Z, 0)
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_PM_Z, 0)
            ' Without the C axis the A text is copied unchanged.
            If Not CAxisPresent Then
                InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_PM_A, 0)
                RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_PM_A, 0)
            Else
                InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_PM_A, 0)
                ' With the C axis, "C0" is appended to the A text, so a source value T is written
                ' as T followed by C0.
                InVal = InVal & "C0"
                RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_PM_A, 0)
            End If
        End If

        Await Task.Yield()
        ' A clear-point move still gets a target command from the Add above, but none of its
        ' fields are copied; only a warning is recorded.
        If Cmd1.Type = DMIS_CMDS.CMD_CLEARPMOVEPOINT Then
            Services.ConversionContext.Diagnostics.RecordWarning("MOVE CLEARPOINT FOUND. Please be sure that clearpoint parameters are correctly set in F10 - Clearpoint tab. Copy it manual from source partprogram")
        End If

    End Function

    Public Async Function CasoRotAB() As Task
        ' The rotary-table move is rebuilt only when CAxisPresent is false.
        If Not CAxisPresent Then
            Await Task.Yield()
            CMDs2.Add(Cmd1.Type, True)
            Cmd2 = CMDs2.LastCommand
            Await Task.Yield()
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_PM_ROTY, 0)
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_PM_ROTY, 0)
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_PM_ROTZ, 0)
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_PM_ROTZ, 0)
        Else
            Await Task.Yield()
            ' With the C axis present, no command is added to CMDs2, and Counter is put in the
            ' warning to locate the source line.
            Services.ConversionContext.Diagnostics.RecordWarning("ROTARY TABLE MOVE statement ignored since CW43 is present. Source PP Line = " & Counter)
        End If
    End Function

    Public Async Function CasoMoveWristOffset() As Task
        Await Task.Yield()
        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand
        ' Wrist angle and wrist control are both copied at field index 0.
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_PM_WRIST_ANGLE, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_PM_WRIST_ANGLE, 0)
        Await Task.Yield()
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_PM_WRIST_CONTROL, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_PM_WRIST_CONTROL, 0)
    End Function

    Public Async Function CasoMoveExclusive() As Task
        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand
        Await Task.Yield()
        ' The XYZ mode and the I, J and K exclusion fields are copied at field index 0.
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_PM_XYZ_MODE, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_PM_XYZ_MODE, 0)
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_PM_EXCLI, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_PM_EXCLI, 0)
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_PM_EXCLI2, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_PM_EXCLI2, 0)
        Await Task.Yield()
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_PM_EXCLJ1, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_PM_EXCLJ1, 0)
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_PM_EXCLJ12, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_PM_EXCLJ12, 0)
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_PM_EXCLK1, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_PM_EXCLK1, 0)
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_PM_EXCLK12, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_PM_EXCLK12, 0)
    End Function

End Module

' Makes a second scan command from an existing PCDLRN scan command. It first picks the arm, then
' appends a command of the same type and takes it from the list, then gives it fixed modes and
' texts. It then copies field values from the source into the new command, mostly to the same
' field and index. Last, it copies per-point values in a loop whose count is read from the source.
' State lives in shared variables (Cmd2, InVal, RetVal, the language string,
' ThisIsABasicScanAlone), and each Await Task.Yield lets other work run. Two overlapping calls
' would overwrite the same Cmd2 and InVal, so each call should finish before the next begins.
Partial Module Procedures
    Public Async Function CreateBasicScanAsScan(NewScan As PCDLRN.Command) As Task
        ' The master flag is tested first, so a command marked for both arms gets arm 1. If
        ' neither flag is set, CurrentArm keeps whatever value it already held.
        If NewScan.MasterArm Then
            PCDPP2.CurrentArm = 1
        ElseIf NewScan.SlaveArm Then
            PCDPP2.CurrentArm = 2
        End If

        ' The new command is appended with the source command's type, and LastCommand is then read
        ' back into Cmd2. Every PutText below writes into this appended command, not into NewScan.
        CMDs2.Add(NewScan.Type, True)
        Cmd2 = CMDs2.LastCommand

        ' Yielding between groups of COM calls gives the awaiting context a chance to run other
        ' queued work. The method then continues, so its result is the same as if it ran straight
        ' through.
        Await Task.Yield()

        'basic scan as scan and as line scan
        If ThisIsABasicScanAlone Then
            InVal = NewScan.GetText(CType(2, PCDLRN.ENUM_FIELD_TYPES), 0)
            If strPCDMISLanguage = "EN" Then
                RetVal = Cmd2.PutText(InVal + "_MOTION", CType(2, PCDLRN.ENUM_FIELD_TYPES), 0)
            End If
            If strPCDMISLanguage = "ES" Then
                RetVal = Cmd2.PutText(InVal + "_MOVIMIENTO", CType(2, PCDLRN.ENUM_FIELD_TYPES), 0)
            End If
        End If
        ' These mode values are set before any field text is written, and the fields copied below
        ' are applied to a command already in this mode.
        Cmd2.BasicScanCommand.OperationMode = CType(500021, PCDLRN.BSCANOPMODE_ENUM)
        Cmd2.BasicScanCommand.NominalMode = CType(400002, PCDLRN.BSCANNMODE_ENUM)
        Await Task.Yield()

        ' The literal text must match the language in use, so EN and ES each have their own word.
        ' Under any other language this field is left as created.
        If strPCDMISLanguage = "EN" Then
            RetVal = Cmd2.PutText("FREEFORM", CType(476, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        End If
        If strPCDMISLanguage = "ES" Then
            RetVal = Cmd2.PutText("FORMALIBRE", CType(476, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        End If
        RetVal = Cmd2.PutText("NO", CType(236, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText("NO", CType(136, PCDLRN.ENUM_FIELD_TYPES), 0)

        ' From here on, each pair reads a field from the source and writes it to the same field
        ' type and index on the copy. Changing one side of a pair without the other would copy the
        ' value into a different slot.
        InVal = NewScan.GetText(CType(233, PCDLRN.ENUM_FIELD_TYPES), 1000006)
        RetVal = Cmd2.PutText(InVal, CType(233, PCDLRN.ENUM_FIELD_TYPES), 1000006)

        InVal = NewScan.GetText(CType(10, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(10, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        Await Task.Yield()

        InVal = NewScan.GetText(CType(11, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(11, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        InVal = NewScan.GetText(CType(12, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(12, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        InVal = NewScan.GetText(CType(13, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(13, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        InVal = NewScan.GetText(CType(14, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(14, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        InVal = NewScan.GetText(CType(15, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(15, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        Await Task.Yield()

        InVal = NewScan.GetText(CType(77, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(77, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        InVal = NewScan.GetText(CType(429, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(429, PCDLRN.ENUM_FIELD_TYPES), 0)
        InVal = NewScan.GetText(CType(265, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(265, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        InVal = NewScan.GetText(CType(266, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(266, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        InVal = NewScan.GetText(CType(267, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(267, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        InVal = NewScan.GetText(CType(271, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(271, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        Await Task.Yield()

        InVal = NewScan.GetText(CType(272, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(272, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        InVal = NewScan.GetText(CType(273, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(273, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        InVal = NewScan.GetText(CType(262, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(262, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        InVal = NewScan.GetText(CType(263, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(263, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        InVal = NewScan.GetText(CType(264, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(264, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        Await Task.Yield()

        InVal = NewScan.GetText(CType(268, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(268, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        InVal = NewScan.GetText(CType(269, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(269, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        InVal = NewScan.GetText(CType(270, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(270, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        InVal = NewScan.GetText(CType(259, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(259, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        InVal = NewScan.GetText(CType(260, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(260, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        InVal = NewScan.GetText(CType(261, PCDLRN.ENUM_FIELD_TYPES), 1000001)
        RetVal = Cmd2.PutText(InVal, CType(261, PCDLRN.ENUM_FIELD_TYPES), 1000001)

        ' This value is written as a literal rather than copied, so the copy gets it whatever the
        ' source holds.
        RetVal = Cmd2.PutText("VECTOR", CType(359, PCDLRN.ENUM_FIELD_TYPES), 1000005)
        InVal = NewScan.GetText(CType(472, PCDLRN.ENUM_FIELD_TYPES), 1000002)
        RetVal = Cmd2.PutText(InVal, CType(472, PCDLRN.ENUM_FIELD_TYPES), 1000002)
        InVal = NewScan.GetText(CType(82, PCDLRN.ENUM_FIELD_TYPES), 1000002)
        RetVal = Cmd2.PutText(InVal, CType(82, PCDLRN.ENUM_FIELD_TYPES), 1000002)
        InVal = NewScan.GetText(CType(432, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        RetVal = Cmd2.PutText(" ", CType(432, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        InVal = NewScan.GetText(CType(7, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        RetVal = Cmd2.PutText(InVal, CType(7, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        InVal = NewScan.GetText(CType(8, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        RetVal = Cmd2.PutText(InVal, CType(8, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        InVal = NewScan.GetText(CType(9, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        RetVal = Cmd2.PutText(InVal, CType(9, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        Await Task.Yield()

        ' The same field types copied above at index 1000001 are copied again here at index
        ' 1000004. Each index is a separate slot, so both groups are needed.
        InVal = NewScan.GetText(CType(265, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        RetVal = Cmd2.PutText(InVal, CType(265, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        InVal = NewScan.GetText(CType(266, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        RetVal = Cmd2.PutText(InVal, CType(266, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        InVal = NewScan.GetText(CType(267, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        RetVal = Cmd2.PutText(InVal, CType(267, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        InVal = NewScan.GetText(CType(268, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        RetVal = Cmd2.PutText(InVal, CType(268, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        InVal = NewScan.GetText(CType(269, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        RetVal = Cmd2.PutText(InVal, CType(269, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        InVal = NewScan.GetText(CType(270, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        RetVal = Cmd2.PutText(InVal, CType(270, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        InVal = NewScan.GetText(CType(274, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        RetVal = Cmd2.PutText(InVal, CType(274, PCDLRN.ENUM_FIELD_TYPES), 1000004)
        ' The text read here is the point count. It is copied to the new command and also drives
        ' the loop below, so it must convert to a number. CLng raises an error on non-numeric
        ' text, and a value of 0 skips the loop entirely.
        InVal = NewScan.GetText(CType(70, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(70, PCDLRN.ENUM_FIELD_TYPES), 0)

        ' A VB For loop evaluates its upper bound once at the start. Reusing InVal inside the loop
        ' therefore does not change the number of passes. For example, a count of "3" runs ix = 1,
        ' 2, 3 even after InVal holds coordinates.
        For ix As Long = 1 To CLng(InVal)

            ' For each point, each value read from the source is written twice on the copy: once
            ' to the same field type and once to a second field type. The field pairs are 7 to 22,
            ' 8 to 23 and 9 to 24.
            InVal = NewScan.GetText(CType(7, PCDLRN.ENUM_FIELD_TYPES), ix)
            RetVal = Cmd2.PutText(InVal, CType(7, PCDLRN.ENUM_FIELD_TYPES), ix)
            RetVal = Cmd2.PutText(InVal, CType(22, PCDLRN.ENUM_FIELD_TYPES), ix)

            InVal = NewScan.GetText(CType(8, PCDLRN.ENUM_FIELD_TYPES), ix)
            RetVal = Cmd2.PutText(InVal, CType(8, PCDLRN.ENUM_FIELD_TYPES), ix)
            RetVal = Cmd2.PutText(InVal, CType(23, PCDLRN.ENUM_FIELD_TYPES), ix)

            InVal = NewScan.GetText(CType(9, PCDLRN.ENUM_FIELD_TYPES), ix)
            RetVal = Cmd2.PutText(InVal, CType(9, PCDLRN.ENUM_FIELD_TYPES), ix)
            RetVal = Cmd2.PutText(InVal, CType(24, PCDLRN.ENUM_FIELD_TYPES), ix)
            Await Task.Yield()

            ' The second group of three follows the same double-write pattern, with pairs 16 to
            ' 25, 17 to 26 and 18 to 27, at the same point index ix.
            InVal = NewScan.GetText(CType(16, PCDLRN.ENUM_FIELD_TYPES), ix)
            RetVal = Cmd2.PutText(InVal, CType(16, PCDLRN.ENUM_FIELD_TYPES), ix)
            RetVal = Cmd2.PutText(InVal, CType(25, PCDLRN.ENUM_FIELD_TYPES), ix)

            InVal = NewScan.GetText(CType(17, PCDLRN.ENUM_FIELD_TYPES), ix)
            RetVal = Cmd2.PutText(InVal, CType(17, PCDLRN.ENUM_FIELD_TYPES), ix)
            RetVal = Cmd2.PutText(InVal, CType(26, PCDLRN.ENUM_FIELD_TYPES), ix)

            InVal = NewScan.GetText(CType(18, PCDLRN.ENUM_FIELD_TYPES), ix)
            RetVal = Cmd2.PutText(InVal, CType(18, PCDLRN.ENUM_FIELD_TYPES), ix)
            RetVal = Cmd2.PutText(InVal, CType(27, PCDLRN.ENUM_FIELD_TYPES), ix)
            ' The yield at the end of each pass lets other work run once per point, so a scan with
            ' many points does not hold the context for the whole copy.
            Await Task.Yield()
        Next

    End Function
End Module

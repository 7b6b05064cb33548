' Duplicates commands field by field, each routine handling one kind of command. A routine adds to
' CMDs2 a new command of the same type as the source command Cmd1, takes it back as Cmd2, and
' copies chosen fields from Cmd1 into it by numeric field type, reading with GetText and writing
' with PutText. Cmd1 and CMDs2 must be set before a routine is called. Cmd2, InVal, RetVal and ct1
' are shared state that each routine overwrites. Awaiting Task.Yield between groups of copies
' hands control back to the caller so that a long copy does not hold it.
Imports PCDLRN

Partial Module Procedures

    ''' <summary>
    ''' Copies three single-valued fields at index 0 into a new command of Cmd1's type.
    ''' </summary>
    Public Async Function CasoXMLStats() As Task

        ' Cmd2 is read as LastCommand only after the Add, so every PutText below writes to the
        ' command that CMDs2 reports as last once the new one has been added.
        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand

        ' Statistic Options
        Await Task.Yield()

        InVal = Cmd1.GetText(CType(247, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(247, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(248, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(248, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(922, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(922, ENUM_FIELD_TYPES), 0)

    End Function

    ''' <summary>
    ''' Copies three leading fields, then the variable-length list under field type 248, then the
    ''' remaining single-valued fields, with yields between groups.
    ''' </summary>
    Public Async Function CasoStats() As Task

        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand

        ' Numerics Page
        Await Task.Yield()

        InVal = Cmd1.GetText(CType(247, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(247, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(453, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(453, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(256, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(256, ENUM_FIELD_TYPES), 0)

        ' ct1 is shared and may hold a count left by an earlier call, so it is reset so that the
        ' list starts at index 0.
        ct1 = 0

        ' Copies entries of field type 248 at rising indices until one reads back empty. With
        ' three entries at indices 0 to 2, index 3 returns an empty string and the loop ends with
        ' ct1 = 3. The While test caps the copy at indices 0 through 1000, so at most 1001 entries
        ' are taken.
        Do
            Await Task.Yield()

            InVal = Cmd1.GetText(CType(248, ENUM_FIELD_TYPES), CInt(ct1))

            ' An empty string marks the end of the list, so an empty entry in the middle stops the
            ' copy and later entries are dropped.
            If InVal <> "" Then

                RetVal = Cmd2.PutText(InVal, CType(248, ENUM_FIELD_TYPES), CInt(ct1))

                ct1 = ct1 + 1

            Else

                Exit Do

            End If
        Loop While ct1 <= 1000

        InVal = Cmd1.GetText(CType(250, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(250, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(251, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(251, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(252, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(252, ENUM_FIELD_TYPES), 0)

        Await Task.Yield()

        InVal = Cmd1.GetText(CType(253, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(253, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(254, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(254, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(391, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(391, ENUM_FIELD_TYPES), 0)

        Await Task.Yield()

        InVal = Cmd1.GetText(CType(256, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(256, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(255, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(255, ENUM_FIELD_TYPES), 0)

    End Function


    ''' <summary>
    ''' Copies four single-valued fields at index 0, with no yields between them.
    ''' </summary>
    Public Async Function CasoTraceField() As Task

        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand

        ' Trace/Field Page
        Await Task.Yield()

        InVal = Cmd1.GetText(CType(256, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(256, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(473, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(473, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(257, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(257, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(258, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(258, ENUM_FIELD_TYPES), 0)


    End Function

    Public Async Function CasoReadPoint() As Task

        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand
        ' Of these routines, only this one also copies the ID, so the new read-point command
        ' carries the same identifier as its source.
        Cmd2.ID = Cmd1.ID
        ' Read Point Options
        Await Task.Yield()

        InVal = Cmd1.GetText(CType(7, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(7, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(8, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(8, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(9, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(9, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(16, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(16, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(17, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(17, ENUM_FIELD_TYPES), 0)

        Await Task.Yield()

        InVal = Cmd1.GetText(CType(18, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(18, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(22, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(22, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(23, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(23, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(24, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(24, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(25, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(25, ENUM_FIELD_TYPES), 0)

        Await Task.Yield()

        InVal = Cmd1.GetText(CType(26, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(26, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(27, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(27, ENUM_FIELD_TYPES), 0)

    End Function


    Public Async Function CasoGapRetrolinear() As Task

        ' Only source types 193 and 194 get a field copied. For any other type, the new command is
        ' still added, but nothing is copied into it.
        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand
        ' Replay from file Options
        Await Task.Yield()

        ' Display Gap Data Arrow and X&Y Values in MCS or RECS
        If Cmd1.Type = CType(193, PCDLRN.ENUM_COMMAND_TYPES) Then

            ' Field 183 is copied only for type 193. Type 194 uses field 188 in the next block.
            InVal = Cmd1.GetText(CType(183, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(183, ENUM_FIELD_TYPES), 0)
        End If

        If Cmd1.Type = CType(194, PCDLRN.ENUM_COMMAND_TYPES) Then

            InVal = Cmd1.GetText(CType(188, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(188, ENUM_FIELD_TYPES), 0)
        End If


    End Function

End Module

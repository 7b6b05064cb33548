' Duplicates a command through the PCDLRN automation interface. A new command of the same type as
' Cmd1 is appended to CMDs2 and given Cmd1's ID. It is then filled field by field: each text is
' read from Cmd1 with GetText and written to the new command with PutText. Every field type is a
' fixed integer code cast to ENUM_FIELD_TYPES and is read at index 0, at one fixed index, or
' across a fixed index range in a loop. Cmd1, CMDs2, Cmd2, InVal, RetVal and ct1 are declared
' outside this method and shared with the rest of the module, so Cmd1 and CMDs2 must be set before
' the call, and Cmd2 refers to the copy afterwards.
Imports PCDLRN

Partial Module Procedures

    ''' <summary>
    ''' Runs as an awaitable task that suspends itself at each Task.Yield. The caller should await
    ''' it before reading Cmd2 or starting any other procedure that uses the same shared variables,
    ''' because those variables could otherwise be changed while this method is suspended partway
    ''' through the copy.
    ''' </summary>
    Public Async Function CasoFeatureControlFrame() As Task
        ' Cmd2 is taken from LastCommand, so the code relies on the command just added being the
        ' last one in CMDs2. Anything appended between these two lines would be picked up instead
        ' of the copy.
        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand
        Cmd2.ID = Cmd1.ID

        ' Field 3 is read from index 1 upward until an empty text comes back or index 1000 has
        ' been copied, and the empty entry itself is not written. For example, with four filled
        ' entries the loop writes indices 1 to 4, reads an empty index 5 and exits, leaving later
        ' entries of the new command as they were created.
        ct1 = 1
        Do
            ' Task.Yield hands control back and resumes this method later, so a long run of COM
            ' calls does not hold the caller's context for the whole copy. It happens once per
            ' iteration here and before each later group of copies.
            Await Task.Yield()
            InVal = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), ct1)
            If InVal <> "" Then
                ' RetVal is overwritten by every PutText and not read in this method, so a write
                ' that the target does not accept does not stop the remaining copies.
                RetVal = Cmd2.PutText(InVal, CType(3, ENUM_FIELD_TYPES), ct1)
            Else
                Exit Do
            End If
            ct1 = ct1 + 1
        Loop While ct1 <= 1000

        ' Single-valued fields are read and written at index 0, and the source text is passed on
        ' unchanged, including an empty one.
        InVal = Cmd1.GetText(CType(708, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(708, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(866, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(866, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(166, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(166, ENUM_FIELD_TYPES), 0)

        '---- MOVED IN FROM THE BOTTOM SINCE PC-DMIS IS COMPLAINING ABOUT THESE FIELDS BEING EMPTY.
        Await Task.Yield()
        InVal = Cmd1.GetText(CType(167, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(167, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(168, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(168, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(867, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(867, ENUM_FIELD_TYPES), 0)

        '
        ct1 = 0
        ' Do ... Loop While tests after the body, so with ct1 starting at 0 this loop runs for
        ' indices 0 through 10, eleven passes. It copies the three field types side by side at
        ' each index without checking for empty text, unlike the first loop.
        Do
            Await Task.Yield()
            InVal = Cmd1.GetText(CType(888, ENUM_FIELD_TYPES), ct1)
            RetVal = Cmd2.PutText(InVal, CType(888, ENUM_FIELD_TYPES), ct1)
            InVal = Cmd1.GetText(CType(890, ENUM_FIELD_TYPES), ct1)
            RetVal = Cmd2.PutText(InVal, CType(890, ENUM_FIELD_TYPES), ct1)
            InVal = Cmd1.GetText(CType(693, ENUM_FIELD_TYPES), ct1)
            RetVal = Cmd2.PutText(InVal, CType(693, ENUM_FIELD_TYPES), ct1)
            ct1 = ct1 + 1
        Loop While ct1 <= 10
        '
        ct1 = 0
        ' Same pattern with the bound 6, so the two field types are copied at indices 0 to 6,
        ' seven passes in all.
        Do
            Await Task.Yield()
            InVal = Cmd1.GetText(CType(703, ENUM_FIELD_TYPES), ct1)
            RetVal = Cmd2.PutText(InVal, CType(703, ENUM_FIELD_TYPES), ct1)
            InVal = Cmd1.GetText(CType(725, ENUM_FIELD_TYPES), ct1)
            RetVal = Cmd2.PutText(InVal, CType(725, ENUM_FIELD_TYPES), ct1)
            ct1 = ct1 + 1
        Loop While ct1 <= 6
        '
        ct1 = 1
        ' Copies indices 1 to 3 of two field types, and ct1 must be reset to 1 before this loop
        ' because the previous loop left it at 7.
        Do
            Await Task.Yield()
            InVal = Cmd1.GetText(CType(132, ENUM_FIELD_TYPES), ct1)
            ' A source value of "<NEW>" is written to the copy as "<DEL>", and any other value is
            ' copied as is. For example, source entries "A", "<NEW>", "B" become "A", "<DEL>", "B"
            ' in the new command.
            If InVal = "<NEW>" Then
                RetVal = Cmd2.PutText("<DEL>", CType(132, ENUM_FIELD_TYPES), ct1)
            Else
                RetVal = Cmd2.PutText(InVal, CType(132, ENUM_FIELD_TYPES), ct1)
            End If
            InVal = Cmd1.GetText(CType(748, ENUM_FIELD_TYPES), ct1)
            RetVal = Cmd2.PutText(InVal, CType(748, ENUM_FIELD_TYPES), ct1)

            ct1 = ct1 + 1
        Loop While ct1 <= 3

        ' These six field types are copied at index 1 rather than index 0.
        InVal = Cmd1.GetText(CType(731, ENUM_FIELD_TYPES), 1)
        RetVal = Cmd2.PutText(InVal, CType(731, ENUM_FIELD_TYPES), 1)
        InVal = Cmd1.GetText(CType(732, ENUM_FIELD_TYPES), 1)
        RetVal = Cmd2.PutText(InVal, CType(732, ENUM_FIELD_TYPES), 1)
        InVal = Cmd1.GetText(CType(733, ENUM_FIELD_TYPES), 1)
        RetVal = Cmd2.PutText(InVal, CType(733, ENUM_FIELD_TYPES), 1)
        InVal = Cmd1.GetText(CType(892, ENUM_FIELD_TYPES), 1)
        RetVal = Cmd2.PutText(InVal, CType(892, ENUM_FIELD_TYPES), 1)
        InVal = Cmd1.GetText(CType(893, ENUM_FIELD_TYPES), 1)
        RetVal = Cmd2.PutText(InVal, CType(893, ENUM_FIELD_TYPES), 1)
        InVal = Cmd1.GetText(CType(894, ENUM_FIELD_TYPES), 1)
        RetVal = Cmd2.PutText(InVal, CType(894, ENUM_FIELD_TYPES), 1)

        Await Task.Yield()
        InVal = Cmd1.GetText(CType(49, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(49, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(154, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(154, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(730, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(730, ENUM_FIELD_TYPES), 0)

        '---- MOVED IN FROM THE BOTTOM SINCE PC-DMIS IS COMPLAINING ABOUT THESE FIELDS BEING EMPTY.
        Await Task.Yield()
        InVal = Cmd1.GetText(CType(772, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(772, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(326, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(326, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(724, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(724, ENUM_FIELD_TYPES), 0)

        ' The order of PutText calls is the order in which the new command receives its values,
        ' and the existing notes show that fields placed later can be reported empty. Moving a
        ' line between groups changes that order as well as where the yields fall.
        InVal = Cmd1.GetText(CType(172, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(172, ENUM_FIELD_TYPES), 0)
        ct1 = 1
        ' This short loop has no yield and copies field 162 at indices 1 and 2 only.
        Do
            InVal = Cmd1.GetText(CType(162, ENUM_FIELD_TYPES), ct1)
            RetVal = Cmd2.PutText(InVal, CType(162, ENUM_FIELD_TYPES), ct1)
            ct1 = ct1 + 1
        Loop While ct1 <= 2
        InVal = Cmd1.GetText(CType(163, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(163, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(164, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(164, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(886, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(886, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(165, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(165, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(64, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(64, ENUM_FIELD_TYPES), 0)
        ' 
        Await Task.Yield()
        InVal = Cmd1.GetText(CType(174, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(174, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(907, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(907, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(945, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(945, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(727, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(727, ENUM_FIELD_TYPES), 0)
        ' Field 303 is copied at index 1, while its neighbours in this group use index 0.
        InVal = Cmd1.GetText(CType(303, ENUM_FIELD_TYPES), 1)
        RetVal = Cmd2.PutText(InVal, CType(303, ENUM_FIELD_TYPES), 1)
        InVal = Cmd1.GetText(CType(200, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(200, ENUM_FIELD_TYPES), 0)

        Await Task.Yield()
        InVal = Cmd1.GetText(CType(136, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(136, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(723, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(723, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(728, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(728, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(639, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(639, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(703, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(703, ENUM_FIELD_TYPES), 0)

        ' Copies field 659 at indices 0 to 10, eleven passes, with one yield per pass.
        ct1 = 0
        Do
            Await Task.Yield()
            InVal = Cmd1.GetText(CType(659, ENUM_FIELD_TYPES), ct1)
            RetVal = Cmd2.PutText(InVal, CType(659, ENUM_FIELD_TYPES), ct1)
            ct1 = ct1 + 1
        Loop While ct1 <= 10

        ' Index-0 fields that follow the indexed 659 entries, copied before the next yield.
        InVal = Cmd1.GetText(CType(654, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(654, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(657, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(657, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(661, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(661, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(766, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(766, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(662, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(662, ENUM_FIELD_TYPES), 0)

        Await Task.Yield()
        InVal = Cmd1.GetText(CType(664, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(664, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(740, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(740, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(741, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(741, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(742, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(742, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(686, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(686, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(687, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(687, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(688, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(688, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(694, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(694, ENUM_FIELD_TYPES), 0)

        Await Task.Yield()
        InVal = Cmd1.GetText(CType(695, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(695, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(696, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(696, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(697, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(697, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(698, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(698, ENUM_FIELD_TYPES), 0)
        '
        ct1 = 0
        ' Repeats the eleven-pass pattern for field 670 at indices 0 to 10.
        Do
            Await Task.Yield()
            InVal = Cmd1.GetText(CType(670, ENUM_FIELD_TYPES), ct1)
            RetVal = Cmd2.PutText(InVal, CType(670, ENUM_FIELD_TYPES), ct1)
            ct1 = ct1 + 1
        Loop While ct1 <= 10

        ' Index-0 fields that follow the indexed 670 entries, in the same arrangement as the group
        ' after the 659 loop.
        InVal = Cmd1.GetText(CType(665, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(665, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(668, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(668, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(672, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(672, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(767, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(767, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(673, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(673, ENUM_FIELD_TYPES), 0)
        '
        Await Task.Yield()

        InVal = Cmd1.GetText(CType(675, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(675, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(743, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(743, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(744, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(744, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(745, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(745, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(770, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(770, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(771, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(771, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(773, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(773, ENUM_FIELD_TYPES), 0)
        '
        Await Task.Yield()
        InVal = Cmd1.GetText(CType(774, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(774, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(775, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(775, ENUM_FIELD_TYPES), 0)

        ' Still in the same yield group; every field from here to the next yield is copied at
        ' index 0.
        InVal = Cmd1.GetText(CType(699, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(699, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(700, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(700, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(641, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(641, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(677, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(677, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(678, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(678, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(679, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(679, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(680, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(680, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(681, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(681, ENUM_FIELD_TYPES), 0)

        ' Last group of copies; after it, no further yield happens before the method returns.
        Await Task.Yield()
        InVal = Cmd1.GetText(CType(682, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(682, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(683, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(683, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(689, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(689, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(182, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(182, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(763, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(763, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(280, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(280, ENUM_FIELD_TYPES), 0)

        ' Return completes the returned Task only after every copy above has been issued. An
        ' exception thrown by GetText or PutText would instead fault the task, leaving Cmd2
        ' already added to CMDs2 but only partly filled.
        Return

    End Function

End Module

' Copies one feature command, Cmd1, into a new command of the same type appended to CMDs2, field
' by field, through the PCDLRN command objects. The method works on module-level state: Cmd1 must
' be set before the call, while Cmd2, InVal, RetVal, ct1 and X1, Y1, Z1 serve as scratch and are
' overwritten. It creates Cmd2 first, then copies header text, two indexed lists, several point
' datasets and many single text fields. A last block runs only for two command types. Await
' Task.Yield between batches hands control back to the calling context, so a long copy is split
' into short steps.
Imports PCDLRN

Partial Module Procedures

    ''' <summary>
    ''' The method returns at its first Await, so callers must await the returned Task to know that
    ''' Cmd2 is complete.
    ''' </summary>
    Public Async Function CasoConstructedFeatures() As Task
        ' LastCid ends up holding the first element read and LastCmd the second; the element loop
        ' uses both as its repeat check.
        Dim LastCid As String = ""
        Dim LastCmd As String = ""
        ' Yielding before any work means even the first field copy runs after the caller has
        ' received the Task.
        Await Task.Yield

        ' get the CONSTRUCTED FEATURE commands
        '   -- create the command in the CMDS
        CMDs2.Add(Cmd1.Type, True)
        ' This relies on Add having placed the new command last, so nothing else may add to CMDs2
        ' between these two lines.
        Cmd2 = CMDs2.LastCommand
        '   -- set teh ID and TYPE
        Cmd2.ID = Cmd1.ID                   ' only the feature's ID field

        ' HEADER and FEATURE
        InVal = Cmd1.GetText(CType(39, ENUM_FIELD_TYPES), 0)
        ' Each PutText result goes into RetVal and is never checked here, so a rejected write does
        ' not stop the copy.
        RetVal = Cmd2.PutText(InVal, CType(39, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(794, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(794, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(131, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(131, ENUM_FIELD_TYPES), 0)

        ' -- Elements
        ct1 = 1
        ' Elements are copied from index 1 upward until an empty one is read. With elements A, B,
        ' C and then empty, indexes 1 to 3 are copied and the loop exits at 4. With A, A, A,
        ' LastCid and LastCmd both become A, so the third A matches both and the loop stops after
        ' copying two.
        Do
            Await Task.Yield
            InVal = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), ct1)
            '   Add to last_cid and last_cmd
            If InVal = "" Or ((LastCid = InVal) And (LastCmd = InVal)) Then
            Else
                ' This check comes before LastCid is set, so on the first pass LastCmd stays empty
                ' and only picks up the second element.
                If LastCmd = "" And Not LastCid = "" Then
                    LastCmd = InVal
                End If
                If LastCid = "" Then
                    LastCid = InVal
                End If
                RetVal = Cmd2.PutText(InVal, CType(3, ENUM_FIELD_TYPES), ct1)
                ct1 += 1
                ' After index 10000 is written, ct1 becomes 10001 and the loop ends, which bounds
                ' the copy if the source never returns an empty value.
                If ct1 > 10000 Then Exit Do
                ' The jump lands on the label just before Loop, so the Do repeats; falling through
                ' to Exit Do ends it.
                GoTo NextElement
            End If

            Exit Do

NextElement:
        Loop

        ct1 = 1
        ' This loop copies the second list the same way, stopping at the first empty value or
        ' after index 10000, but without the repeat check used for elements.
        Do
            Await Task.Yield
            InVal = Cmd1.GetText(CType(74, ENUM_FIELD_TYPES), ct1)
            If Not InVal = "" Then

                RetVal = Cmd2.PutText(InVal, CType(74, ENUM_FIELD_TYPES), ct1)
                ct1 += 1
                If ct1 > 10000 Then Exit Do
                GoTo NextAct
            End If

            Exit Do

NextAct:
        Loop

        ' Field 304 is copied here and again with the same source field further down.
        InVal = Cmd1.GetText(CType(304, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(304, ENUM_FIELD_TYPES), 0)
        With Cmd1.FeatureCommand
            ' X1, Y1 and Z1 are shared scratch; every GetPoint overwrites them, so each Put must
            ' come before the next Get.
            .GetPoint(CType(0, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
        End With
        With Cmd2.FeatureCommand
            ' The same point goes into both dataset 2 and dataset 27 of Cmd2, while the source is
            ' read from dataset 2 only.
            .PutPoint(CType(0, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
            .PutPoint(CType(0, FPOINT_TYPES), CType(27, FDATA_DATASET), X1, Y1, Z1)
        End With
        With Cmd1.FeatureCommand
            .GetPoint(CType(0, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)
        End With
        With Cmd2.FeatureCommand
            .PutPoint(CType(0, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)
        End With

        Await Task.Yield
        With Cmd1.FeatureCommand
            ' For point type 7 the coordinates are not written back as a point; they go as text
            ' into three separate single fields, one field per coordinate, for datasets 2 and 3.
            .GetPoint(CType(7, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
        End With
        RetVal = Cmd2.PutText(X1, CType(10, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(Y1, CType(11, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(Z1, CType(12, ENUM_FIELD_TYPES), 0)
        With Cmd1.FeatureCommand
            .GetPoint(CType(7, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)
        End With
        RetVal = Cmd2.PutText(X1, CType(310, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(Y1, CType(311, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(Z1, CType(312, ENUM_FIELD_TYPES), 0)


        With Cmd1.FeatureCommand
            ' Point type 1 follows the same pattern as type 0: dataset 2 is written to datasets 2
            ' and 27, then dataset 3 to dataset 3.
            .GetPoint(CType(1, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
        End With
        With Cmd2.FeatureCommand
            .PutPoint(CType(1, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
            .PutPoint(CType(1, FPOINT_TYPES), CType(27, FDATA_DATASET), X1, Y1, Z1)
        End With
        With Cmd1.FeatureCommand
            .GetPoint(CType(1, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)
        End With
        With Cmd2.FeatureCommand
            .PutPoint(CType(1, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)
        End With


        InVal = Cmd1.GetText(CType(794, ENUM_FIELD_TYPES), 0)
        ' Field 794 is written here for the second time from the same source field.
        RetVal = Cmd2.PutText(InVal, CType(794, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(34, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(34, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(155, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(155, ENUM_FIELD_TYPES), 0)


        Await Task.Yield
        InVal = Cmd1.GetText(CType(36, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(36, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(486, ENUM_FIELD_TYPES), 0)
        ' The source's field 486 goes into target field 40 here, but target field 40 is written
        ' again a few lines down from source field 40, so that later value is the one that
        ' remains.
        RetVal = Cmd2.PutText(InVal, CType(40, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(61, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(61, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(303, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(303, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(472, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(472, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(171, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(171, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(304, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(304, ENUM_FIELD_TYPES), 0)


        Await Task.Yield
        InVal = Cmd1.GetText(CType(40, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(40, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(51, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(51, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(185, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(185, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(486, ENUM_FIELD_TYPES), 0)
        ' Source field 486 is also copied to its own field here.
        RetVal = Cmd2.PutText(InVal, CType(486, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(62, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(62, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(393, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(393, ENUM_FIELD_TYPES), 0)
        ' Each of source fields 393, 394 and 395 is written twice, to its own field and to the
        ' field three numbers higher, so both targets get the same text.
        RetVal = Cmd2.PutText(InVal, CType(396, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(394, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(394, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(397, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(395, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(395, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(398, ENUM_FIELD_TYPES), 0)


        Await Task.Yield
        InVal = Cmd1.GetText(CType(431, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(431, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(83, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(83, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(132, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(132, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(435, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(435, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(65, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(65, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(317, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(317, ENUM_FIELD_TYPES), 0)


        Await Task.Yield
        InVal = Cmd1.GetText(CType(58, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(58, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(67, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(67, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(236, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(236, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(145, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(145, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(137, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(137, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(42, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(42, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(37, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(37, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(243, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(243, ENUM_FIELD_TYPES), 0)

        Await Task.Yield
        InVal = Cmd1.GetText(CType(112, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(112, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(113, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(113, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(114, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(114, ENUM_FIELD_TYPES), 0)

        ' The remaining fields are copied only for these two command types; for any other type the
        ' copy ends after the previous block.
        If Cmd1.Type = 527 Or Cmd1.Type = 539 Then
            Await Task.Yield
            InVal = Cmd1.GetText(CType(262, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(262, ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(263, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(263, ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(264, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(264, ENUM_FIELD_TYPES), 0)

            InVal = Cmd1.GetText(CType(268, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(268, ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(269, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(269, ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(270, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(270, ENUM_FIELD_TYPES), 0)

            Await Task.Yield
            InVal = Cmd1.GetText(CType(143, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(143, ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(144, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(144, ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(419, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(419, ENUM_FIELD_TYPES), 0)

            InVal = Cmd1.GetText(CType(420, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(420, ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(421, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(421, ENUM_FIELD_TYPES), 0)

            Await Task.Yield
            ' This is the last batch, and no final yield or check follows it, so the function
            ' completes as soon as field 424 is written.
            InVal = Cmd1.GetText(CType(422, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(422, ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(423, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(423, ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(424, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(424, ENUM_FIELD_TYPES), 0)
        End If
    End Function


End Module

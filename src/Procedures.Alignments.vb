' Copies alignment commands from the source command Cmd1 into a new command of the same type
' appended to CMDs2, field by field through GetText and PutText. Both methods work on shared
' module state: Cmd1 must be set before the call, and each call leaves Cmd2 pointing at the new
' command and overwrites InVal, RetVal and ct1. The Task.Yield awaits let the caller's context run
' other work partway through a copy.
Imports LaserConverter.HelperClass
Imports PCDLRN

Partial Module Procedures


    Public Async Function CasoAlignment1() As Task
        Dim methodName As String = $"{ConstClassName} - {NameOf(VerifyCloudLabel)}"
        Try
            CMDs2.Add(Cmd1.Type, True)
            ' Cmd2 is taken as the collection's last command, so this must run right after Add,
            ' before anything else is appended.
            Cmd2 = CMDs2.LastCommand

            Cmd2.AlignmentCommand.ID = Cmd1.AlignmentCommand.ID

            Cmd2.AlignmentCommand.InitID = Cmd1.AlignmentCommand.InitID

            ' Field type 3 is copied only at indices 1 and 2.
            InVal = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), 1)
            RetVal = Cmd2.PutText(InVal, CType(3, ENUM_FIELD_TYPES), 1)
            InVal = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), 2)
            RetVal = Cmd2.PutText(InVal, CType(3, ENUM_FIELD_TYPES), 2)

            Await Task.Yield()

            Cmd2.AlignmentCommand.AboutAxis = Cmd1.AlignmentCommand.AboutAxis

            Cmd2.AlignmentCommand.AXIS = Cmd1.AlignmentCommand.AXIS
            ' An empty or null source FeatID leaves the new command's own value in place.
            If Not String.IsNullOrEmpty(Cmd1.AlignmentCommand.FeatID) Then
                Cmd2.AlignmentCommand.FeatID = Cmd1.AlignmentCommand.FeatID
            End If
            Cmd2.AlignmentCommand.Offset = Cmd1.AlignmentCommand.Offset
            ' Only plain alignment commands update LastAlignmentID, so other types leave the
            ' previous ID unchanged.
            If Cmd1.Type = OBTYPE.PCD_ALIGNMENT Then
                LastAlignmentID = Cmd2.ID
            End If

            InVal = Cmd1.GetText(CType(153, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(153, ENUM_FIELD_TYPES), 0)
        Catch ex As Exception
            ' An exception stops the copy partway and shows the message, but the half-filled Cmd2
            ' stays in CMDs2.
            MessageBox.Show(ex.Message, methodName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' There is no Try block here, so any exception goes to the caller.
    ''' </summary>
    Public Async Function CasoIterativeAlign() As Task

        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand

        InVal = Cmd1.GetText(CType(83, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(83, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(466, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(466, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(465, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(465, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(467, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(467, ENUM_FIELD_TYPES), 0)

        ct1 = 1

        ' Field type 132 is copied at indices 1 to 3.
        Do While ct1 <= 3

            InVal = Cmd1.GetText(CType(132, ENUM_FIELD_TYPES), ct1)
            RetVal = Cmd2.PutText(InVal, CType(132, ENUM_FIELD_TYPES), ct1)
            Await Task.Yield()

            ct1 += 1
        Loop

        InVal = Cmd1.GetText(CType(141, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(141, ENUM_FIELD_TYPES), 0)

        ct1 = 1

        ' Each list is copied from index 1 until the first empty text, up to 1000 entries: if
        ' indices 1 to 7 hold text and index 8 is empty, seven entries are copied.
        Do While ct1 <= 1000

            InVal = Cmd1.GetText(CType(4, ENUM_FIELD_TYPES), ct1)
            If InVal = "" Then Exit Do
            RetVal = Cmd2.PutText(InVal, CType(4, ENUM_FIELD_TYPES), ct1)
            Await Task.Yield()

            ct1 += 1
        Loop

        ct1 = 1

        Do While ct1 <= 1000

            InVal = Cmd1.GetText(CType(5, ENUM_FIELD_TYPES), ct1)
            If InVal = "" Then Exit Do
            RetVal = Cmd2.PutText(InVal, CType(5, ENUM_FIELD_TYPES), ct1)
            Await Task.Yield()

            ct1 += 1
        Loop

        ct1 = 1

        Do While ct1 <= 1000

            InVal = Cmd1.GetText(CType(6, ENUM_FIELD_TYPES), ct1)
            If InVal = "" Then Exit Do
            RetVal = Cmd2.PutText(InVal, CType(6, ENUM_FIELD_TYPES), ct1)
            Await Task.Yield()

            ct1 += 1
        Loop

        InVal = Cmd1.GetText(CType(141, ENUM_FIELD_TYPES), 0)

        ' The flag is set only after every copy has finished, so an exception leaves it unchanged.
        IterativeJustCreated = True
    End Function
End Module

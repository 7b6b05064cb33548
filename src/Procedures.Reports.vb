' Copies a report command from the source command Cmd1 into a new command appended to CMDs2, then
' gives it Cmd1's arm assignment. The work passes through shared module state: Cmd1 must already
' be set, Cmd2 is repointed at each command as it is added, and InVal and RetVal carry each field
' value between GetText and PutText. CasoReports sets Cmd2 before calling SetMasterOrSlave,
' because that routine acts on whatever Cmd2 holds. Each step awaits Task.Yield so control returns
' to the caller between additions.
Imports System.Diagnostics.Eventing.Reader
Imports System.Net.WebRequestMethods
Imports System.Runtime.Intrinsics

Imports AvalonDock

Imports Common

Imports LaserConverter.Procedures

Imports MsgBx

Imports PCDLRN

Partial Module Procedures


    Async Function CasoReports() As Task

        'Raise Report Commands------------------------------------------

        'Program Point & Custom Report Command
        CMDs2.Add(Cmd1.Type, True)
        ' Every later PutText targets Cmd2, so Cmd2 must be switched to the newly added command
        ' before any field is copied.
        Cmd2 = CMDs2.LastCommand
        Cmd2.ID = Cmd1.ID
        Await Task.Yield()

        ' This call comes after Cmd2 is repointed, so the arm settings land on the new command and
        ' not on the previous one.
        Await SetMasterOrSlave()

        'Raise Program Point Common Data Fields ----------------------------------------

        '3-2021.004
        'mtt_Name_String =152 HexID=(9800)
        InVal = Cmd1.GetText(CType(152, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(152, ENUM_FIELD_TYPES), 0)
        '3-2021.001
        'mtt_Command_TypeString =219 HexID=(DB00)
        InVal = Cmd1.GetText(CType(219, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(219, ENUM_FIELD_TYPES), 0)
        '3-2021.001
        'mtt_Variable_Name_String =848 HexID=(5003)
        InVal = Cmd1.GetText(CType(848, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(848, ENUM_FIELD_TYPES), 0)



        '============================================================
        '3-2021.002

        'Raise Program Point Individual Data Fields ----------------------------------------
        'mtt_Laser_NameString =764 HexID=(FC02)
        Await Task.Yield()
        InVal = Cmd1.GetText(CType(764, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(764, ENUM_FIELD_TYPES), 0)
        'mtt_Travel_Speed_Double =195 HexID=(C300)
        InVal = Cmd1.GetText(CType(195, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(195, ENUM_FIELD_TYPES), 0)
        'mtt_Power_Double =136 HexID=(8800)
        InVal = Cmd1.GetText(CType(136, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(136, ENUM_FIELD_TYPES), 0)

        '------------------------------------------------
        'Raise Custom Report Fields--------------------------------------------------

        'mtt_Sequential_Group_String =133 HexID=(8500)
        'mtt_User_Text_String =134 HexID=(8600)

        ct1 = 1
        ' Copies the indexed group and user-text pairs from index 1 up to the first empty group
        ' string, with a limit of 1000. For example, if indexes 1 and 2 hold text and index 3 is
        ' empty, two pairs are copied and the loop exits with ct1 at 3. Only the group string is
        ' tested, so an empty user text is still copied.
        Do
            InVal = Cmd1.GetText(CType(133, ENUM_FIELD_TYPES), CInt(ct1))
            If InVal = "" Then Exit Do
            RetVal = Cmd2.PutText(InVal, CType(133, ENUM_FIELD_TYPES), CInt(ct1))
            InVal = Cmd1.GetText(CType(134, ENUM_FIELD_TYPES), CInt(ct1))
            RetVal = Cmd2.PutText(InVal, CType(134, ENUM_FIELD_TYPES), CInt(ct1))
            Await Task.Yield()
            ct1 += 1
            If ct1 > 1000 Then Exit Do
        Loop

        ' Cmd2 is still the copied report command at this point. The name read from field 152 is
        ' kept in InVal for the comment text and the warning below.
        If Cmd2.Type = 12352 Then
            InVal = Cmd1.GetText(CType(152, ENUM_FIELD_TYPES), 0)
            'Custom report comment--------------------
            CMDs2.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
            ' From here on, Cmd2 refers to the comment just added, so every later step acts on the
            ' last command added.
            Cmd2 = CMDs2.LastCommand
            Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
            Cmd2.CommentCommand.Comment = "**"
            Await Task.Yield()

            'Custom report comment--------------------
            CMDs2.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
            Cmd2 = CMDs2.LastCommand
            Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
            Cmd2.CommentCommand.Comment = "      CUSTOM REPORT COMMAND. PLEASE IMPORT FROM THE OTHER PARTPROGRAM"
            Await Task.Yield()

            'Custom report comment--------------------
            CMDs2.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
            Cmd2 = CMDs2.LastCommand
            Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
            Cmd2.CommentCommand.Comment = "      THE CUSTOM REPORT NAME ABOVE IS: " & InVal
            Await Task.Yield()

            'Custom report comment--------------------
            CMDs2.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
            Cmd2 = CMDs2.LastCommand
            Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
            Cmd2.CommentCommand.Comment = "**"
            Await Task.Yield()

            'Custom report warning--------------------
            Services.ConversionContext.Diagnostics.RecordWarning("WARNING: Custom report = " & Cmd1.ID & " must be imported from source Part Program. The Custom report name is: " & InVal)
        End If

        'Raise Custom Report Header Fields--------------------------------------------------
        If Cmd1.Type = 12353 Then

            ' If reading or writing field 323 throws, the error is swallowed and the command keeps
            ' its other copied fields.
            Try
                InVal = Cmd1.GetText(CType(323, ENUM_FIELD_TYPES), 0)
                RetVal = Cmd2.PutText(InVal, CType(323, ENUM_FIELD_TYPES), 0)
            Catch
            End Try

        End If


        Cmd2.Prev()

    End Function

    Async Function SetMasterOrSlave() As Task
        ' Returns without changes when either command is missing.
        If Cmd2 Is Nothing Or Cmd1 Is Nothing Then Return
        'Test for arm assignments if any then set both arms
        Await Task.Yield()
        If Cmd1.BothArms Then
            Cmd2.SetBothArms()
        Else
            ' Both of these checks can pass, in which case SetSlaveArm and then SetMasterArm are
            ' both called.
            If Cmd1.SlaveArm Then
                Cmd2.SetSlaveArm()
            End If
            If Cmd1.MasterArm Then
                Cmd2.SetMasterArm()
            End If
        End If
        ' A source with no arm flags set defaults to both arms. For example, all three flags False
        ' gives SetBothArms.
        If Not Cmd1.MasterArm And Not Cmd1.SlaveArm And Not Cmd1.BothArms Then
            Cmd2.SetBothArms()
        End If

        ' Runs on every path except the early return, so the command is redrawn after its arm
        ' assignment changes.
        Cmd2.ReDraw()
    End Function


End Module

' Converts PC-DMIS flow-control and thermal-compensation commands by appending a new command of
' the same type to CMDs2 and copying fields from the source command Cmd1 into it. Every routine
' shares module-level state: it reads from Cmd1, keeps the appended command in Cmd2 through
' CMDs2.LastCommand, and passes values through InVal and RetVal, with ct1 as the row counter. Cmd1
' must be set before any routine is called, and Add must run before LastCommand is read, or Cmd2
' would point at an earlier command. Task.Yield calls between field groups let the awaiting
' context run other work during long copies.
Imports System.Runtime.InteropServices
Imports PCDLRN
Imports PCDLRN.ENUM_CMD_TYPES
Imports PCDLRN.ENUM_FIELD_TYPES
Imports PcdmisInteractive

Imports LaserConverter.Services
Imports System.Threading.Tasks

Partial Module Procedures

    ''' <summary>
    ''' Copies a temperature compensation command, then records a warning because the compensation
    ''' method is not among the copied fields and must be chosen by hand.
    ''' </summary>
    Public Async Function CasoThermalComp() As Task

        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand
        ' The comment rows are copied at indices 1, 2 and 3 only, even when a row is empty.
        ct1 = 1
        Do
            Await Task.Yield()

            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_TEMPCOMP_COMMENT, ct1)
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_TEMPCOMP_COMMENT, ct1)
            ct1 = ct1 + 1
        Loop While ct1 <= 3

        ' The material coefficient goes through the TempCompCommand object rather than a text
        ' field, before the text-based coefficient fields below.
        InVal = Cmd1.TempCompCommand.MaterialCoefficient
        Cmd2.TempCompCommand.MaterialCoefficient = InVal
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_TEMPCOMP_SENSOR_ROWS, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_TEMPCOMP_SENSOR_ROWS, 0)

        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_TEMPCOMP_SENSOR_COLS, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_TEMPCOMP_SENSOR_COLS, 0)

        Await Task.Yield()
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_TEMPCOMP_NO_OF_COMP, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_TEMPCOMP_NO_OF_COMP, 0)

        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_TEMPCOMP_NO_OF_AXES, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_TEMPCOMP_NO_OF_AXES, 0)

        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_TEMPCOMP_MAT_COEF_CURRENT, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_TEMPCOMP_MAT_COEF_CURRENT, 0)

        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_TEMPCOMP_MAT_COEF_HISTORIC, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_TEMPCOMP_MAT_COEF_HISTORIC, 0)

        Await Task.Yield()
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_TEMPCOMP_ZEROTA_CURRENT, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_TEMPCOMP_ZEROTA_CURRENT, 0)

        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_TEMPCOMP_ZEROTA_HISTORIC, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_TEMPCOMP_ZEROTA_HISTORIC, 0)
        ConversionContext.Diagnostics.RecordWarning("TEMP COMP COMMAND FOUND. Please edit the command and select the option for Compensation Method. ")

    End Function

    ''' <summary>
    ''' Copies a loop start command, including its ID, loop variable, increment, end value, comment
    ''' rows, exit condition, name and inline flag.
    ''' </summary>
    Public Async Function CasoLoopStart() As Task
        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand


        Cmd2.ID = Cmd1.ID

        Await Task.Yield()
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_LOOP_START_LOOP_VAR, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_LOOP_START_LOOP_VAR, 0)
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_LOOP_START_INCREMENT, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_LOOP_START_INCREMENT, 0)
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_LOOP_START_END_VALUE, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_LOOP_START_END_VALUE, 0)
        ' Comment rows start at index 1. The loop stops at the first empty row or after index
        ' 1000; with two comment lines, indices 1 and 2 are copied and the empty text at index 3
        ' exits.
        ct1 = 1

        Do
            Await Task.Yield()
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_LOOP_START_COMMENT, ct1)
            If InVal <> "" Then
                RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_LOOP_START_COMMENT, ct1)
            Else
                Exit Do
            End If

            ct1 = ct1 + 1

        Loop While ct1 <= 1000
        ' Exit and naming fields come after the comment rows, so they are copied whether the loop
        ' stopped on an empty row or on the cap.
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_LOOP_START_EXIT_VARIABLE, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_LOOP_START_EXIT_VARIABLE, 0)
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_LOOP_START_EXIT_VALUE, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_LOOP_START_EXIT_VALUE, 0)
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_LOOP_START_LOOP_NAME, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_LOOP_START_LOOP_NAME, 0)
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_LOOP_START_INLINE_LOOP, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_LOOP_START_INLINE_LOOP, 0)

    End Function
    ''' <summary>
    ''' Copies a flow-control block command: the ON NO and GOTO targets, a name with spaces turned
    ''' into underscores, the description, and finally the expression through FlowControlCommand.
    ''' </summary>
    Public Async Function CasoControlPairs() As Task

        '> flow control block commands

        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand


        Await Task.Yield()
        ' workaround for laser converter: intr command as decision point: NOP command type
        ' > later update: intr command as decision point: DPT command, template command in converter = CMD_TYPE_FLOW_DPT for destination

        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_FLOW_ON_NO, 0)

        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_FLOW_ON_NO, 0)
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_FLOW_GOTO_COMMAND, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_FLOW_GOTO_COMMAND, 0)


        Await Task.Yield()
        ' The name is rewritten before PutText, so a source name "LABEL A" becomes "LABEL_A" in
        ' the new command.
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_FLOW_NAME, 0)
        ' removes spaces from new laser names
        InVal = Replace(InVal, " ", "_")
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_FLOW_NAME, 0)
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_COMMENT_DESC, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_COMMENT_DESC, 0)
        'Cmd2 flow control command expression
        Cmd2.FlowControlCommand.Expression = Cmd1.FlowControlCommand.Expression

    End Function
    ''' <summary>
    ''' Copies a subroutine start command with its ID and name, then, per argument index, its
    ''' variable, description and status.
    ''' </summary>
    Public Async Function CasoStartSub() As Task

        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand
        Cmd2.ID = Cmd1.ID
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_SUB_NAME, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_SUB_NAME, 0)
        ct1 = 1
        ' Arguments are read from index 1 until the first empty variable name, capped at 1000. An
        ' argument with an empty name ends the copy, so later arguments are not copied.
        Do
            Await Task.Yield()
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_SUB_VAR, ct1)
            If InVal <> "" Then
                RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_SUB_VAR, ct1)
                InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_COMMENT_DESC, ct1)
                RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_COMMENT_DESC, ct1)
                InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_SUB_VARIABLE_STATUS, ct1)
                RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_SUB_VARIABLE_STATUS, ct1)
            Else
                Exit Do
            End If
            ct1 = ct1 + 1

        Loop While ct1 <= 1000

    End Function
    ''' <summary>
    ''' Copies a subroutine call with its ID, subroutine name and command ID, followed by
    ''' description rows.
    ''' </summary>
    Public Async Function CasoCallSub() As Task

        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand
        Cmd2.ID = Cmd1.ID
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_SUB_NAME, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_SUB_NAME, 0)
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_SUB_COMMAND_ID, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_SUB_COMMAND_ID, 0)

        ' Descriptions are copied for indices 1 to 30 unconditionally, so empty rows are written
        ' too, and rows beyond 30 are never copied.
        ct1 = 1
        Do
            Await Task.Yield()

            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.iFT_COMMENT_DESC, ct1)

            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.iFT_COMMENT_DESC, ct1)

            ct1 = ct1 + 1

        Loop While ct1 <= 30

    End Function

End Module

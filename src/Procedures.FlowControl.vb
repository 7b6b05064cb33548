Imports System.Runtime.InteropServices
Imports PCDLRN
Imports PCDLRN.ENUM_CMD_TYPES
Imports PCDLRN.ENUM_FIELD_TYPES
Imports PcdmisInteractive

Imports LaserConverter.Services
Imports System.Threading.Tasks

Partial Module Procedures

    ''' <summary>
    ''' Copies a temperature compensation command from Cmd1 into a new command of the same type
    ''' appended to CMDs2, then warns that the compensation method must be set by hand.
    ''' </summary>
    Public Async Function CasoThermalComp() As Task

        Procedures.CMDs2.Add(Procedures.Cmd1.Type, True)
        ' Cmd2 must be read from LastCommand right after Add, so every PutText below lands on the
        ' command just appended.
        Procedures.Cmd2 = Procedures.CMDs2.LastCommand
        Procedures.ct1 = 1
        ' Comment rows 1 to 3 are always copied, even when empty.
        Do
            ' Yielding between automation calls lets the calling context process pending work. The
            ' shared module fields (ct1, InVal, Cmd1, Cmd2) must not be used by another routine
            ' while this one is suspended.
            Await Task.Yield()

            Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_TEMPCOMP_COMMENT, Procedures.ct1)
            Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_TEMPCOMP_COMMENT, Procedures.ct1)
            Procedures.ct1 = Procedures.ct1 + 1
        Loop While Procedures.ct1 <= 3

        Procedures.InVal = Procedures.Cmd1.TempCompCommand.MaterialCoefficient
        Procedures.Cmd2.TempCompCommand.MaterialCoefficient = Procedures.InVal
        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_TEMPCOMP_SENSOR_ROWS, 0)
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_TEMPCOMP_SENSOR_ROWS, 0)

        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_TEMPCOMP_SENSOR_COLS, 0)
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_TEMPCOMP_SENSOR_COLS, 0)

        Await Task.Yield()
        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_TEMPCOMP_NO_OF_COMP, 0)
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_TEMPCOMP_NO_OF_COMP, 0)

        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_TEMPCOMP_NO_OF_AXES, 0)
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_TEMPCOMP_NO_OF_AXES, 0)

        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_TEMPCOMP_MAT_COEF_CURRENT, 0)
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_TEMPCOMP_MAT_COEF_CURRENT, 0)

        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_TEMPCOMP_MAT_COEF_HISTORIC, 0)
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_TEMPCOMP_MAT_COEF_HISTORIC, 0)

        Await Task.Yield()
        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_TEMPCOMP_ZEROTA_CURRENT, 0)
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_TEMPCOMP_ZEROTA_CURRENT, 0)

        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_TEMPCOMP_ZEROTA_HISTORIC, 0)
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_TEMPCOMP_ZEROTA_HISTORIC, 0)
        ' This warning is recorded for every temperature compensation command converted, whatever
        ' its field values.
        ConversionContext.Diagnostics.RecordWarning("TEMP COMP COMMAND FOUND. Please edit the command and select the option for Compensation Method. ")

    End Function

    ''' <summary>
    ''' Copies a loop start command, including its ID, its counter settings, its comment rows and
    ''' its exit condition.
    ''' </summary>
    Public Async Function CasoLoopStart() As Task
        Procedures.CMDs2.Add(Procedures.Cmd1.Type, True)
        Procedures.Cmd2 = Procedures.CMDs2.LastCommand


        ' The target keeps the source command's ID.
        Procedures.Cmd2.ID = Procedures.Cmd1.ID

        Await Task.Yield()
        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_LOOP_START_LOOP_VAR, 0)
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_LOOP_START_LOOP_VAR, 0)
        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_LOOP_START_INCREMENT, 0)
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_LOOP_START_INCREMENT, 0)
        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_LOOP_START_END_VALUE, 0)
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_LOOP_START_END_VALUE, 0)
        Procedures.ct1 = 1

        Do
            Await Task.Yield()
            Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_LOOP_START_COMMENT, Procedures.ct1)
            ' The first empty comment row ends the copy, so later non-empty rows are not carried
            ' over. At most 1000 rows are copied.
            If Procedures.InVal <> "" Then
                Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_LOOP_START_COMMENT, Procedures.ct1)
            Else
                Exit Do
            End If

            Procedures.ct1 = Procedures.ct1 + 1

        Loop While Procedures.ct1 <= 1000
        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_LOOP_START_EXIT_VARIABLE, 0)
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_LOOP_START_EXIT_VARIABLE, 0)
        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_LOOP_START_EXIT_VALUE, 0)
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_LOOP_START_EXIT_VALUE, 0)
        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_LOOP_START_LOOP_NAME, 0)
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_LOOP_START_LOOP_NAME, 0)
        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_LOOP_START_INLINE_LOOP, 0)
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_LOOP_START_INLINE_LOOP, 0)

    End Function
    ''' <summary>
    ''' Copies a flow control command of whatever type Cmd1 has, with its goto target, name,
    ''' description and expression.
    ''' </summary>
    Public Async Function CasoControlPairs() As Task

        '> flow control block commands

        Procedures.CMDs2.Add(Procedures.Cmd1.Type, True)
        Procedures.Cmd2 = Procedures.CMDs2.LastCommand


        Await Task.Yield()
        ' workaround for laser converter: intr command as decision point: NOP command type
        ' > later update: intr command as decision point: DPT command, template command in converter = CMD_TYPE_FLOW_DPT for destination

        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_FLOW_ON_NO, 0)

        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_FLOW_ON_NO, 0)
        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_FLOW_GOTO_COMMAND, 0)
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_FLOW_GOTO_COMMAND, 0)


        Await Task.Yield()
        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_FLOW_NAME, 0)
        ' removes spaces from new laser names
        Procedures.InVal = Replace(Procedures.InVal, " ", "_")
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_FLOW_NAME, 0)
        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_COMMENT_DESC, 0)
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_COMMENT_DESC, 0)
        'Cmd2 flow control command expression
        Cmd2.FlowControlCommand.Expression = Cmd1.FlowControlCommand.Expression

    End Function
    ''' <summary>
    ''' Copies a subroutine start command with its name and argument rows.
    ''' </summary>
    Public Async Function CasoStartSub() As Task

        Procedures.CMDs2.Add(Procedures.Cmd1.Type, True)
        Procedures.Cmd2 = Procedures.CMDs2.LastCommand
        Procedures.Cmd2.ID = Procedures.Cmd1.ID
        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_SUB_NAME, 0)
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_SUB_NAME, 0)
        Procedures.ct1 = 1
        Do
            Await Task.Yield()
            Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_SUB_VAR, Procedures.ct1)
            ' Argument rows are copied until the first row with an empty variable. The description
            ' and status at the same index are copied only for rows that have a variable.
            If Procedures.InVal <> "" Then
                Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_SUB_VAR, Procedures.ct1)
                Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_COMMENT_DESC, Procedures.ct1)
                Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_COMMENT_DESC, Procedures.ct1)
                Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_SUB_VARIABLE_STATUS, Procedures.ct1)
                Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_SUB_VARIABLE_STATUS, Procedures.ct1)
            Else
                Exit Do
            End If
            Procedures.ct1 = Procedures.ct1 + 1

        Loop While Procedures.ct1 <= 1000

    End Function
    ''' <summary>
    ''' Copies a subroutine call with its name, target command ID and comment rows.
    ''' </summary>
    Public Async Function CasoCallSub() As Task

        Procedures.CMDs2.Add(Procedures.Cmd1.Type, True)
        Procedures.Cmd2 = Procedures.CMDs2.LastCommand
        Procedures.Cmd2.ID = Procedures.Cmd1.ID
        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_SUB_NAME, 0)
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_SUB_NAME, 0)
        Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_SUB_COMMAND_ID, 0)
        Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_SUB_COMMAND_ID, 0)

        Procedures.ct1 = 1
        Do
            Await Task.Yield()

            ' All 30 comment rows are copied whether empty or not.
            Procedures.InVal = Procedures.Cmd1.GetText(ENUM_FIELD_TYPES.iFT_COMMENT_DESC, Procedures.ct1)

            Procedures.RetVal = Procedures.Cmd2.PutText(Procedures.InVal, ENUM_FIELD_TYPES.iFT_COMMENT_DESC, Procedures.ct1)

            Procedures.ct1 = Procedures.ct1 + 1

        Loop While Procedures.ct1 <= 30

    End Function

End Module

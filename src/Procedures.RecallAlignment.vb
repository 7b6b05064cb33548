' Builds a recall-alignment command in CMDs2 from the parent command list's current alignment,
' fills its recall, mode and alignment fields from that alignment, then awaits SetMasterOrSlave.
Imports LaserConverter.HelperModules
Imports TorneTro.RS232Lib
Imports PCDLRN
Imports Polylib_X
Imports System.Windows
Imports TorneTro
Imports TorneTro.FileTxt
Imports TorneTro.HelperModules
Imports System.Windows.Media.Animation
Imports MegaSizeBitmap
Imports CadLib
Imports TorneTro.Comms.Serial
Imports TorneTro.Comms

Partial Module Procedures

#Region " Recall Commands "

    Async Function AddRecallAlignmentCommandBeforeScanOnTheTop(Cmd As PCDLRN.Command) As Task

        ' The new command takes the current alignment's type, and the command just added is read
        ' back through LastCommand.
        CMDs2.Add(CType(Cmd.Parent, PCDLRN.Commands).CurrentAlignment.Type, True)
        Cmd2 = CMDs2.LastCommand
        RetVal = Cmd2.PutText(CType(Cmd1.Parent, PCDLRN.Commands).CurrentAlignment.AlignmentCommand.InitID, PCDLRN.ENUM_FIELD_TYPES.FT_RECALL, 0)
        RetVal = Cmd2.PutText(UCase(CType(Cmd1.Parent, PCDLRN.Commands).CurrentAlignment.AlignmentCommand.ExternalID), PCDLRN.ENUM_FIELD_TYPES.FT_MODE, 0)

        ' Yields to the caller between the two groups of field writes.
        Await Task.Yield()

        RetVal = Cmd2.PutText(UCase(CType(Cmd1.Parent, PCDLRN.Commands).CurrentAlignment.AlignmentCommand.ExternalFileID), PCDLRN.ENUM_FIELD_TYPES.FT_RECALL, 0)
        RetVal = Cmd2.PutText(UCase(CType(Cmd1.Parent, PCDLRN.Commands).CurrentAlignment.AlignmentCommand.InitID), PCDLRN.ENUM_FIELD_TYPES.FT_ALIGNMENT, 0)

        ' Awaited only after every field is written.
        Await SetMasterOrSlave()

    End Function

#End Region

End Module

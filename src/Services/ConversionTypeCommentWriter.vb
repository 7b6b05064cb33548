Imports PCDLRN
Namespace Services
''' <summary>
''' Creates the standard conversion-intent comments for partprogram documentation.
''' </summary>
Friend NotInheritable Class ConversionTypeCommentWriter
    Implements IConversionTypeCommentWriter
    ''' <summary>
    ''' Adds the fixed comment lines explaining what type of conversion
    ''' (hidden geometry features without digitizing real Geometry) 
    ''' will be performed and what the intended output is.
    ''' </summary>
    Public Async Function WriteType1Async() As Task Implements IConversionTypeCommentWriter.WriteType1Async

        ' Each line is appended after the program's current last command, so the lines appear in
        ' the program in the order of these calls.
        Await AppendCommentAsync("** Machine motion not converted").ConfigureAwait(True)
        Await AppendCommentAsync("** Probe tips not Converted").ConfigureAwait(True)

        Await AppendCommentAsync("** All the new laser autofeatures are extracted from a new pointcloud.").ConfigureAwait(True)
        Await AppendCommentAsync("** If Scans are converted to Scans + Features, the scan commands are placed at the beginning of the partprogram.").ConfigureAwait(True)
        Await AppendCommentAsync("**").ConfigureAwait(True)
        Await AppendCommentAsync("** The new partprogram is ready to ADD all the needed Laser Scans in the top of the PP to cover al the needed areas for feature extraction").ConfigureAwait(True)
    End Function

    ''' <summary>
    ''' Adds the fixed comment lines explaining what type of conversion
    ''' (to real Geometry digitizing mode) will be performed
    ''' and what the intended output is.
    ''' </summary>
    Public Async Function WriteType2Async() As Task Implements IConversionTypeCommentWriter.WriteType2Async
        Await AppendCommentAsync("** Machine motion converted").ConfigureAwait(True)
        Await AppendCommentAsync("** Probe tips converted").ConfigureAwait(True)
        ' The C=0 note is written only when CAxisPresent is set. Otherwise this block has four
        ' lines.
        If CAxisPresent Then
            Await AppendCommentAsync("** The C Axis is set to C=0 in all the tip angles").ConfigureAwait(True)
        End If
        Await AppendCommentAsync("** All the new laser autofeatures are directly measured.").ConfigureAwait(True)
        Await AppendCommentAsync("** The new partprogram is ready to DEBUG. ").ConfigureAwait(True)
    End Function

    Private Shared Async Function AppendCommentAsync(text As String) As Task
        PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
        ' The new comment is read back as the last command right after Add. Successive calls
        ' therefore each edit the line they just created, and the lines keep their call order.
        Cmd2 = PCDPP2.Commands.LastCommand
        Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
        Cmd2.CommentCommand.Comment = text
        Cmd2.SetMasterArm()
        Cmd2.ReDraw()

        ' Yielding after each line lets the captured context process pending work.
        ' ConfigureAwait(True) brings the next append back to that same context.
        Await Task.Yield()
    End Function
End Class
End Namespace

Imports PCDLRN

Partial Module Procedures

    Public Async Function CasoPrintCommand() As Task

        ' Yielding between blocks of automation calls lets the UI thread process pending messages
        ' during a long copy.
        Await Task.Yield

        '..................................... write 3 x comment command
        CMDs2.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
        ' The three comments are added first so the banner sits directly above the print command
        ' added below.
        Cmd2 = CMDs2.LastCommand
        Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
        Cmd2.CommentCommand.Comment = "**"
        Await Task.Yield

        CMDs2.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
        Cmd2 = CMDs2.LastCommand
        Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
        Cmd2.CommentCommand.Comment = "            P  R  I N  T       C  O  M  M  A  N  D"
        Await Task.Yield

        CMDs2.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
        Cmd2 = CMDs2.LastCommand
        Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
        Cmd2.CommentCommand.Comment = "**"
        Await Task.Yield

        CMDs2.Add(Cmd1.Type, True)    ' stessa gestione di scanning e point follows !!!!
        Cmd2 = CMDs2.LastCommand                'questa parte va sempre invocata prima di qualsiasi CMD1.GETTEXT o PUTEXT 

        '....................................
        ' String  FORMAT      ="nnnnn" //"nnnnn"<On Not Comments>         String: =String only 4 times are allowed for each line Variable
        InVal = Cmd1.GetText(CType(374, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(374, ENUM_FIELD_TYPES), 0)
        ' double  LINEWEIGHT  =# +######.#####- ON <-> INVISIBLE: > Hide <On PrintOut>                Dig Number SFS: Invisible ###.### <Not Exposed to User>
        InVal = Cmd1.GetText(CType(152, ENUM_FIELD_TYPES), 2)
        RetVal = Cmd2.PutText(InVal, CType(152, ENUM_FIELD_TYPES), 2)
        ' BOOL    PAGEFEED    =T //T:TRUE, F:FALSE <On Not Comments           Boolean: =Boolean only
        InVal = Cmd1.GetText(CType(204, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(204, ENUM_FIELD_TYPES), 0)
        'BOOL EDGEDETECTION =T//T:TRUE, F:FALSE<On Not Comments
        InVal = Cmd1.GetText(CType(206, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(206, ENUM_FIELD_TYPES), 0)

        Await Task.Yield
        InVal = Cmd1.GetText(CType(375, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(375, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(377, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(377, ENUM_FIELD_TYPES), 0)

        Await Task.Yield
        InVal = Cmd1.GetText(CType(449, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(449, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(446, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(446, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(447, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(447, ENUM_FIELD_TYPES), 0)

        Await Task.Yield
        InVal = Cmd1.GetText(CType(448, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(448, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(58, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(58, ENUM_FIELD_TYPES), 0)

    End Function

    Public Async Function CasoDimensionStart() As Task

        ' +++++++++++++++++++++++++++++++++++++++++++++++++++++ dimension start      LASER....DIMENSION
        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand                'questa parte va sempre invocata prima di qualsiasi CMD1.GETTEXT o PUTEXT 
        ' The target dimension keeps the source ID, so later commands that refer to it by name
        ' still match.
        Cmd2.ID = Cmd1.ID

        InvalMemory = ""
        ' Feature names are read from index 1 upward; index 0 is not copied by this loop.
        ct1 = 1                             ' nr Parameters for the Dimension Name

        ' The copy stops at an empty name, at a name equal to the one just copied, or after 1000
        ' entries. A feature listed twice in a row therefore ends the copy early, and any names
        ' after it are dropped.
        While ct1 <= 1000
            Await Task.Yield
            InVal = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), CInt(ct1))
            If InVal = "" Or InVal = InvalMemory Then
                Exit While
            End If
            InvalMemory = InVal
            RetVal = Cmd2.PutText(InVal, CType(3, ENUM_FIELD_TYPES), CInt(ct1))
            ct1 += 1
        End While

        InVal = Cmd1.GetText(CType(162, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(162, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(163, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(163, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(164, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(164, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(165, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(165, ENUM_FIELD_TYPES), 0)

        Await Task.Yield
        InVal = Cmd1.GetText(CType(880, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(880, ENUM_FIELD_TYPES), 0)
        ' #######boxed and 3D dimensions for Lock Market or Virtual Gage  "".......
        If Cmd1.Type = 1200 Then
            InVal = Cmd1.GetText(CType(452, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(452, ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(280, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(280, ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(171, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(171, ENUM_FIELD_TYPES), 0)
        End If
    End Function

End Module

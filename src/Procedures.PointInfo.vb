' Duplicates a command into a second command list. It appends a new command of Cmd1's type to
' CMDs2 and gives it Cmd1's ID. It then copies each listed field's text from Cmd1 to the new
' command through GetText and PutText. Cmd1 and CMDs2 must be set before the call, and the method
' overwrites the shared state Cmd2, InVal and RetVal.
Imports System.Windows
Imports PCDLRN

Partial Module Procedures

#Region " AppliedData "

#Region " PointInfo "

    Public Async Function CasoPointInfo() As Task
        CMDs2.Add(Cmd1.Type, True)
        ' The new command is found as the last one in CMDs2, so the Add call must come first.
        Cmd2 = CMDs2.LastCommand
        Cmd2.ID = Cmd1.ID

        ' Each yield gives control back to the caller's context before copying resumes.
        Await Task.Yield()

        ' Each field is read from Cmd1 and written to Cmd2 with the same field type and index, and
        ' RetVal holds only the latest PutText result.
        InVal = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(3, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(301, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(301, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(302, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(302, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(378, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(378, ENUM_FIELD_TYPES), 0)

        Await Task.Yield()

        InVal = Cmd1.GetText(CType(379, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(379, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(380, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(380, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(381, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(381, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(382, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(382, ENUM_FIELD_TYPES), 0)

        ' This field is copied at indexes 0 through 10, eleven entries in all.
        For ct1 = 0 To 10

            Await Task.Yield()

            InVal = Cmd1.GetText(CType(135, ENUM_FIELD_TYPES), CInt(ct1))
            RetVal = Cmd2.PutText(InVal, CType(135, ENUM_FIELD_TYPES), CInt(ct1))
        Next ct1

        InVal = Cmd1.GetText(CType(184, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(184, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(185, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(185, ENUM_FIELD_TYPES), 0)

        Await Task.Yield()

        InVal = Cmd1.GetText(CType(179, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(179, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(458, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(458, ENUM_FIELD_TYPES), 0)

        ' This field is copied only at indexes 1 through 4, so index 0 is not copied.
        For ct1 = 1 To 4

            Await Task.Yield()

            InVal = Cmd1.GetText(CType(186, ENUM_FIELD_TYPES), CInt(ct1))
            RetVal = Cmd2.PutText(InVal, CType(186, ENUM_FIELD_TYPES), CInt(ct1))
        Next ct1

    End Function

#End Region '" PointInfo "

#End Region '" AppliedData "

#Region " ReportCaptions "


#End Region '" ReportCaptions "

End Module

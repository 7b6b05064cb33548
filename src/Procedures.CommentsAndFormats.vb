' Copies commands of several kinds from a source command into a second command collection. Each
' handler adds a new command of the source's type to CMDs2 and takes it back as Cmd2. It then
' transfers field values one at a time, reading text from Cmd1 and writing it to Cmd2 under the
' same field code and index. Cmd1, Cmd2, CMDs2, InVal, RetVal and ct1 are module-level state
' shared by every handler, so Cmd1 must be set beforehand and handlers must not interleave.
' Task.Yield calls hand control back between steps.
Option Explicit On
Imports System.Threading.Tasks
Imports Common.Enums
Imports Serilog
Imports PCDLRN

Partial Module Procedures

#Region "Handlers"
#Region "Comments"
  Async Function CasoComments() As Task
    Await Task.Yield
    CMDs2.Add(Cmd1.Type, True)
    ' Cmd2 is read as LastCommand straight after Add, so it refers to the command just added and
    ' every later write goes to that copy.
    Cmd2 = CMDs2.LastCommand
    ' ID, comment type and comment text are carried over through properties, while the remaining
    ' values are copied as raw text by field code.
    Cmd2.ID = Cmd1.ID
    Cmd2.CommentCommand.CommentType = Cmd1.CommentCommand.CommentType
    Cmd2.CommentCommand.Comment = Cmd1.CommentCommand.Comment
    InVal = Cmd1.GetText(CType(165, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(165, ENUM_FIELD_TYPES), 0)
    InVal = Cmd1.GetText(CType(185, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(185, ENUM_FIELD_TYPES), 0)
    InVal = Cmd1.GetText(CType(450, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(450, ENUM_FIELD_TYPES), 0)
    Await Task.Yield
  End Function
#End Region
#Region "Spreadsheet"
  Async Function CasoTableFormat() As Task
    CMDs2.Add(Cmd1.Type, True) : Cmd2 = CMDs2.LastCommand
    InVal = Cmd1.GetText(CType(184, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(184, ENUM_FIELD_TYPES), 0)
    Await Task.Yield
    InVal = Cmd1.GetText(CType(185, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(185, ENUM_FIELD_TYPES), 0)
    ' Rows are copied from index 1 upward until field 296 returns an empty string, up to 100 rows,
    ' with field 494 copied at the same index; if index 4 is empty, only rows 1 to 3 are copied.
    For ct1 = 1 To 100
      Await Task.Yield
      InVal = Cmd1.GetText(CType(296, ENUM_FIELD_TYPES), ct1) : If InVal = "" Then Exit For
      RetVal = Cmd2.PutText(InVal, CType(296, ENUM_FIELD_TYPES), ct1)
      InVal = Cmd1.GetText(CType(494, ENUM_FIELD_TYPES), ct1)
      RetVal = Cmd2.PutText(InVal, CType(494, ENUM_FIELD_TYPES), ct1)
    Next
    ' The second list follows the same pattern with fields 286 and 493, and ct1 restarts at 1.
    For ct1 = 1 To 100
      Await Task.Yield
      InVal = Cmd1.GetText(CType(286, ENUM_FIELD_TYPES), ct1) : If InVal = "" Then Exit For
      RetVal = Cmd2.PutText(InVal, CType(286, ENUM_FIELD_TYPES), ct1)
      InVal = Cmd1.GetText(CType(493, ENUM_FIELD_TYPES), ct1)
      RetVal = Cmd2.PutText(InVal, CType(493, ENUM_FIELD_TYPES), ct1)
    Next
  End Function
  Async Function CasoDimensionFormat() As Task
    CMDs2.Add(Cmd1.Type, True) : Cmd2 = CMDs2.LastCommand
    Await Task.Yield
    InVal = Cmd1.GetText(CType(177, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(177, ENUM_FIELD_TYPES), 0)
    InVal = Cmd1.GetText(CType(179, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(179, ENUM_FIELD_TYPES), 0)
    InVal = Cmd1.GetText(CType(178, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(178, ENUM_FIELD_TYPES), 0)
    Await Task.Yield
    InVal = Cmd1.GetText(CType(180, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(180, ENUM_FIELD_TYPES), 0)
    InVal = Cmd1.GetText(CType(181, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(181, ENUM_FIELD_TYPES), 0)
    ' All seven indexed entries are written even when empty, since there is no early exit here.
    For ct1 = 1 To 7
      Await Task.Yield
      InVal = Cmd1.GetText(CType(182, ENUM_FIELD_TYPES), ct1) : RetVal = Cmd2.PutText(InVal, CType(182, ENUM_FIELD_TYPES), ct1)
    Next
  End Function
  Async Function CasoDimensionInfo() As Task
    CMDs2.Add(Cmd1.Type, True) : Cmd2 = CMDs2.LastCommand
    InVal = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(3, ENUM_FIELD_TYPES), 0)
    ' Indexing starts at 0 here, and all 11 entries are copied without an empty check.
    For ct1 = 0 To 10
      Await Task.Yield
      InVal = Cmd1.GetText(CType(135, ENUM_FIELD_TYPES), ct1) : RetVal = Cmd2.PutText(InVal, CType(135, ENUM_FIELD_TYPES), ct1)
    Next
    InVal = Cmd1.GetText(CType(179, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(179, ENUM_FIELD_TYPES), 0)
    InVal = Cmd1.GetText(CType(458, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(458, ENUM_FIELD_TYPES), 0)
    For ct1 = 0 To 10
      Await Task.Yield
      InVal = Cmd1.GetText(CType(159, ENUM_FIELD_TYPES), ct1) : RetVal = Cmd2.PutText(InVal, CType(159, ENUM_FIELD_TYPES), ct1)
    Next
    ' This list spans 31 entries, indices 0 to 30.
    For ct1 = 0 To 30
      Await Task.Yield
      InVal = Cmd1.GetText(CType(160, ENUM_FIELD_TYPES), ct1) : RetVal = Cmd2.PutText(InVal, CType(160, ENUM_FIELD_TYPES), ct1)
    Next
  End Function
#End Region
#End Region
End Module

' Duplicates a command by appending a new command of the same type to CMDs2, then copying Cmd1's
' field values into that new Cmd2 one field code and index at a time with GetText and PutText.
' CasoBestFit and CasoPointcloudAlign follow the same pattern with different field sets: first
' fixed fields, then rows read from index 1 until the first empty key field, capped at 1000. Both
' expect Cmd1 and CMDs2 to be set beforehand. Both also share ct1, InVal, RetVal and Cmd2, none of
' which are locals, so one call must finish before another begins.
Option Strict On
Option Explicit On

Imports LaserConverter.HelperModule
Imports System.Drawing
Imports PCDLRN
Imports Serilog
Imports Serilog.Sinks.File
Imports PcdmisSettings.PcdmisComponents
Imports Microsoft.Win32
Imports System.Runtime.CompilerServices

Partial Module Procedures
#Region "Pcdmis routines"
    ''' <summary>
    ''' Cmd2 is reassigned here, so any reference it held before the call is replaced by the newly
    ''' added command.
    ''' </summary>
    Public Async Function CasoBestFit() As Task
        CMDs2.Add(Cmd1.Type, True)
        ' Cmd2 is read from LastCommand right after Add, so every later PutText writes into that
        ' command.
        Cmd2 = CMDs2.LastCommand
        InVal = Cmd1.GetText(CType(51, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(51, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(132, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(132, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(433, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(433, ENUM_FIELD_TYPES), 0)
        ' Copies indices 0 to 2: ct1 goes 0, 1, 2, then becomes 3, and the Until test 3 > 2 ends
        ' the loop.
        ct1 = 0
        Do
            ' Yielding lets other work queued on the caller's context run between field copies;
            ' the method then resumes where it left off.
            Await Task.Yield()
            InVal = Cmd1.GetText(CType(52, ENUM_FIELD_TYPES), CInt(ct1))
            RetVal = Cmd2.PutText(InVal, CType(52, ENUM_FIELD_TYPES), CInt(ct1))
            ct1 += 1
        Loop Until ct1 > 2
        InVal = Cmd1.GetText(CType(796, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(796, ENUM_FIELD_TYPES), 0)
        ' This loop and the next one start at 1, so they copy indices 1, 2 and 3 and never touch
        ' index 0.
        ct1 = 1
        Do
            Await Task.Yield()
            InVal = Cmd1.GetText(CType(74, ENUM_FIELD_TYPES), CInt(ct1))
            RetVal = Cmd2.PutText(InVal, CType(74, ENUM_FIELD_TYPES), CInt(ct1))
            ct1 += 1
        Loop Until ct1 > 3
        ct1 = 1
        Do
            Await Task.Yield()
            InVal = Cmd1.GetText(CType(149, ENUM_FIELD_TYPES), CInt(ct1))
            RetVal = Cmd2.PutText(InVal, CType(149, ENUM_FIELD_TYPES), CInt(ct1))
            ct1 += 1
        Loop Until ct1 > 3
        InVal = Cmd1.GetText(CType(142, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(142, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(135, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(135, ENUM_FIELD_TYPES), 0)
        Await Task.Yield()
        InVal = Cmd1.GetText(CType(136, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(136, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(946, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(946, ENUM_FIELD_TYPES), 0)
        ' Copies rows from index 1 while field code 3 holds text. With rows 1 to 4 filled, it
        ' copies four rows and exits on row 5. The Until test stops the walk after index 1000.
        ct1 = 1
        Do
            Await Task.Yield()
            InVal = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), CInt(ct1))
            ' The row's other five fields are copied only when its code 3 value is non-empty, so
            ' no partial row is written past the end of the list.
            If InVal <> "" Then
                RetVal = Cmd2.PutText(InVal, CType(3, ENUM_FIELD_TYPES), CInt(ct1))
                InVal = Cmd1.GetText(CType(303, ENUM_FIELD_TYPES), CInt(ct1))
                RetVal = Cmd2.PutText(InVal, CType(303, ENUM_FIELD_TYPES), CInt(ct1))
                InVal = Cmd1.GetText(CType(138, ENUM_FIELD_TYPES), CInt(ct1))
                RetVal = Cmd2.PutText(InVal, CType(138, ENUM_FIELD_TYPES), CInt(ct1))
                Await Task.Yield()
                InVal = Cmd1.GetText(CType(350, ENUM_FIELD_TYPES), CInt(ct1))
                RetVal = Cmd2.PutText(InVal, CType(350, ENUM_FIELD_TYPES), CInt(ct1))
                InVal = Cmd1.GetText(CType(351, ENUM_FIELD_TYPES), CInt(ct1))
                RetVal = Cmd2.PutText(InVal, CType(351, ENUM_FIELD_TYPES), CInt(ct1))
                InVal = Cmd1.GetText(CType(352, ENUM_FIELD_TYPES), CInt(ct1))
                RetVal = Cmd2.PutText(InVal, CType(352, ENUM_FIELD_TYPES), CInt(ct1))
            Else
                Exit Do
            End If
            ct1 += 1
        Loop Until ct1 > 1000
    End Function
    ''' <summary>
    ''' Applies the same duplication to another command kind: two fixed fields, then rows keyed on
    ''' field code 7.
    ''' </summary>
    Public Async Function CasoPointcloudAlign() As Task
        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand
        InVal = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), 1)
        RetVal = Cmd2.PutText(InVal, CType(3, ENUM_FIELD_TYPES), 1)
        InVal = Cmd1.GetText(CType(136, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(136, ENUM_FIELD_TYPES), 0)
        ' A Do body runs at least once, so an empty code 7 at index 1 exits before any row field
        ' is written, leaving only the two fixed fields copied.
        ct1 = 1
        Do
            Await Task.Yield()
            InVal = Cmd1.GetText(CType(7, ENUM_FIELD_TYPES), CInt(ct1))
            If InVal <> "" Then
                RetVal = Cmd2.PutText(InVal, CType(7, ENUM_FIELD_TYPES), CInt(ct1))
                InVal = Cmd1.GetText(CType(8, ENUM_FIELD_TYPES), CInt(ct1))
                RetVal = Cmd2.PutText(InVal, CType(8, ENUM_FIELD_TYPES), CInt(ct1))
                InVal = Cmd1.GetText(CType(9, ENUM_FIELD_TYPES), CInt(ct1))
                RetVal = Cmd2.PutText(InVal, CType(9, ENUM_FIELD_TYPES), CInt(ct1))
                InVal = Cmd1.GetText(CType(16, ENUM_FIELD_TYPES), CInt(ct1))
                RetVal = Cmd2.PutText(InVal, CType(16, ENUM_FIELD_TYPES), CInt(ct1))
                InVal = Cmd1.GetText(CType(17, ENUM_FIELD_TYPES), CInt(ct1))
                RetVal = Cmd2.PutText(InVal, CType(17, ENUM_FIELD_TYPES), CInt(ct1))
                Await Task.Yield()
                InVal = Cmd1.GetText(CType(18, ENUM_FIELD_TYPES), CInt(ct1))
                RetVal = Cmd2.PutText(InVal, CType(18, ENUM_FIELD_TYPES), CInt(ct1))
                InVal = Cmd1.GetText(CType(22, ENUM_FIELD_TYPES), CInt(ct1))
                RetVal = Cmd2.PutText(InVal, CType(22, ENUM_FIELD_TYPES), CInt(ct1))
                InVal = Cmd1.GetText(CType(23, ENUM_FIELD_TYPES), CInt(ct1))
                RetVal = Cmd2.PutText(InVal, CType(23, ENUM_FIELD_TYPES), CInt(ct1))
                InVal = Cmd1.GetText(CType(24, ENUM_FIELD_TYPES), CInt(ct1))
                RetVal = Cmd2.PutText(InVal, CType(24, ENUM_FIELD_TYPES), CInt(ct1))
            Else
                Exit Do
            End If
            ct1 += 1
        Loop Until ct1 > 1000
    End Function
#End Region
End Module

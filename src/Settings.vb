' Holds application settings: the selected PCD version and its index, the theme, the language and
' several flags. It saves and loads them as XML with XmlSerializer. XMLSerialize writes the
' current instance to a file, and XmlDeserialize reads one back. XmlDeserialize returns default
' values whenever the file name is empty, the file is absent or reading fails.
Imports System.IO
Imports System.Xml.Serialization
<Serializable>
Public Class Settings

    ''' <summary>
    ''' Starts at -1. Like every other setter except Language, its setter stores whatever is
    ''' assigned with no check.
    ''' </summary>
    Protected _SelectedPCDVersionIndex As Integer = -1
    Protected _SelectedPCDVersion As String = String.Empty
    Protected _CanEditComment As Boolean = False
    <System.ComponentModel.Browsable(False)>
    Protected _Theme As Integer = 1
    <System.ComponentModel.Browsable(False)>
    Protected _Language As String = String.Empty
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsPCDVisible As Boolean
    Public Property SelectedPCDVersionIndex() As Integer
        Get
            Return _SelectedPCDVersionIndex
        End Get
        Set(Value As Integer)
            _SelectedPCDVersionIndex = Value
        End Set
    End Property

    Public Property SelectedPCDVersion() As String
        Get
            Return _SelectedPCDVersion
        End Get
        Set(Value As String)
            _SelectedPCDVersion = Value
        End Set
    End Property

    Public Property CanEditComment() As Boolean
        Get
            Return _CanEditComment
        End Get
        Set(Value As Boolean)
            _CanEditComment = Value
        End Set
    End Property
    Public Property Theme() As Integer
        Get
            Return _Theme
        End Get
        Set(Value As Integer)
            _Theme = Value
        End Set
    End Property

    Public Property Language() As String
        Get
            Return _Language
        End Get
        Set(Value As String)
            ' Nothing is stored as an empty string, so assigning Nothing through this property
            ' still leaves an empty string.
            _Language = If(Value, String.Empty)
        End Set
    End Property

    Public Property IsPCDVisible() As Boolean
        Get
            Return _IsPCDVisible
        End Get
        Set(Value As Boolean)
            _IsPCDVisible = Value
        End Set
    End Property

    ''' <summary>
    ''' StreamWriter creates or overwrites the file. Exceptions from opening or serializing are not
    ''' caught here and reach the caller, unlike in XmlDeserialize.
    ''' </summary>
    Public Sub XMLSerialize(ByVal Dateiname As String)
        Dim xs As New XmlSerializer(GetType(Settings))
        Using writer As New StreamWriter(Dateiname)
            xs.Serialize(writer, Me)
            writer.Flush()
            writer.Close()
        End Using
    End Sub

    Public Shared Function XmlDeserialize(ByVal Dateiname As String) As Settings
        Dim result As New Settings()
        Dim xs As XmlSerializer = Nothing
        Dim reader As StreamReader = Nothing
        Try
            If [String].IsNullOrEmpty(Dateiname) Then
                Return result
            End If
            Dim type As Type = GetType(Settings)
            xs = New XmlSerializer(type)
            Dim fi As New FileInfo(Dateiname)
            ' A missing file is not an error, and result keeps its defaults.
            If fi.Exists Then
                reader = New StreamReader(Dateiname)
                result = TryCast(xs.Deserialize(reader), Settings)
            End If
        Catch exp As Exception
            ' If Deserialize throws, the assignment to result never happens, so the defaults are
            ' returned after this warning dialog.
            MessageBox.Show(exp.Message & vbCrLf & vbCrLf & Dateiname, "Settings  - XmlDeserialize()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            xs = Nothing
            ' The reader is closed here rather than by Using, so it is released whether
            ' deserialization succeeds or fails.
            If reader IsNot Nothing Then reader.Close()
        End Try
        Return result
    End Function

End Class

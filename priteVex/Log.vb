Imports System.ComponentModel

Public Class Log
    Inherits Component

    Public FlushTime As DateTime = Now()

    ''' <summary>
    ''' Base disposal runs first and then Flush writes any buffered lines; with an empty buffer
    ''' Flush returns at once without touching the file.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        Flush()
    End Sub
    Public Enum ETYPE
        STARTUP
        SHUTDOWN
        [ERROR]
        NORMAL
        NETWORK
        KEYBOARD
        MOUSE
        PROCESS
        USER
        BARCODE
        VISION
        PRINTER
        MOTION
        SQL
        RS232
        DATABASE
        ETC
        CALC
        INFO
        ATTENTION
    End Enum
    Const ENDOFLINE As String = vbCrLf
    ''' <summary>
    ''' Lines appended since the last successful flush; compared with AutoFlushCount.
    ''' </summary>
    Private CurCount As Integer = 0
    ''' <summary>
    ''' File name last produced by MakeFileName; when a new entry yields a different name, the old
    ''' buffer is flushed to the old file before switching.
    ''' </summary>
    Private setdate As String = ""
    Dim File As System.IO.FileInfo
    Private buffer As Text.StringBuilder
    Dim LastTime As DateTime = Now().AddSeconds(-100)
    ''' <summary>
    ''' Last line accepted, timestamp included, so an entry identical to the one just before it
    ''' (same millisecond, type and message) is silently dropped.
    ''' </summary>
    Private LastLogMessage As String = ""

    Sub New()
        Me.New(My.Application.Info.DirectoryPath & "\Log", ".txt")
    End Sub
    Sub New(ByVal BaseDir As String)
        Me.New(BaseDir, ".txt")
    End Sub

    Property EnableMsgEvent As Boolean = False

    ''' <summary>
    ''' An empty BaseDir falls back to the application's Log folder; the default formats give one
    ''' file per day inside year\month\day folders.
    ''' </summary>
    Sub New(ByVal BaseDir As String, ByVal _BaseExt As String)
        If BaseDir = "" Then BaseDir = My.Application.Info.DirectoryPath & "\Log"
        Me.BaseDirectory = BaseDir
        Me.BaseExt = _BaseExt
        buffer = New Text.StringBuilder
        Me.FileNameFormat = "{yyyyMMdd}"
        Me.SubDirectory = "{yyyy|MM|dd}"
    End Sub

    Public Event RaiseMsg(ByVal LogTime As DateTime, ByVal TypeStr As String, ByVal Message As String)
    Public Property DivChar As Char = vbTab
    Public Property Header As String = String.Empty
    ''' <summary>
    ''' Both limits are strict: with the defaults the 31st line, or a buffer over 150 characters,
    ''' triggers a flush.
    ''' </summary>
    Public Property AutoFlushCount As UInteger = 30
    Public Property AutoFlushLength As UInteger = 150

    Public Property DefType As String = "NORMAL"
    Public Property TimeFormat As String = "yyyy-MM-dd HH:mm:ss.fff"

    Public Property BaseDirectory As String
    Public Property SubDirectory As String
    Public Property BaseExt As String
    Public Property FileNameFormat As String

    Public Sub AddE(ByVal Message As String)
        Add(ETYPE.ERROR, Message)
    End Sub

    Public Sub AddI(ByVal Message As String)
        Add(ETYPE.INFO, Message)
    End Sub

    Public Sub AddAT(ByVal Message As String)
        Add(ETYPE.ATTENTION, Message)
    End Sub


    Public Sub Add(ByVal Message As String, Optional ByVal RaiseLog As Boolean = True)
        Add(DefType, Message, RaiseLog)
    End Sub
    Public Sub Add(ByVal TYPE As ETYPE, ByVal Message As String, Optional ByVal RaiseLog As Boolean = True)
        Add(TYPE.ToString, Message, RaiseLog)
    End Sub
    Public Sub Add(ByVal TypeStr As String, ByVal Message As String, Optional ByVal RaiseLog As Boolean = True)
        Add(Now(), TypeStr, Message, RaiseLog)
    End Sub


    Sub Add(ByVal DataTime As DateTime, ByVal Message As String)
        Add(DataTime, DefType, Message)
    End Sub
    ''' <summary>
    ''' If SubDirectory lacks "{0:", "0:" is inserted after its first "{", turning "{yyyy|MM|dd}"
    ''' into the format item "{0:yyyy|MM|dd}" for String.Format. Pipes then become backslashes, so
    ''' that pattern yields year\month\day under BaseDirectory.
    ''' </summary>
    Private Function MakeSaveDirectory(ByVal DataTime As DateTime) As String
        Dim BaseDir As String = BaseDirectory
        Dim FName As String = SubDirectory
        Dim Dirs, SaveDir As String

        If Not FName.IndexOf("{0:") <> -1 Then
            Dim s As Integer = FName.IndexOf("{")
            If s <> -1 Then
                FName = FName.Substring(0, s + 1) & "0:" & FName.Substring(s + 1)
            End If
        End If

        Dirs = String.Format(FName, DataTime)

        SaveDir = BaseDir
        ' A pattern that already begins with a backslash is appended as is, avoiding a doubled
        ' separator.
        If Dirs.StartsWith("\") Then
            SaveDir &= Dirs.Replace("|", "\")
        Else
            SaveDir &= "\" & Dirs.Replace("|", "\")
        End If
        Return SaveDir
    End Function
    Private Function MakeFileName(ByVal DataTime As DateTime) As String
        Dim fn As String = Me.FileNameFormat
        Dim FName As String

        ' Same "{0:" insertion as for the directory: "{yyyyMMdd}" plus ".txt" gives an eight-digit
        ' day stamp and the extension; any pipe left in the name becomes a subfolder.
        If Not fn.IndexOf("{0:") <> -1 Then
            Dim s As Integer = fn.IndexOf("{")
            If s <> -1 Then
                fn = fn.Substring(0, s + 1) & "0:" & fn.Substring(s + 1)
            End If
        End If
        FName = String.Format(fn, DataTime) & Me._BaseExt
        Return FName.Replace("|", "\")
    End Function
    ''' <summary>
    ''' The target file follows the entry's own timestamp, not the current time, so entries dated on
    ''' different days go to different files.
    ''' </summary>
    Sub Add(ByVal DataTime As DateTime, ByVal TypeStr As String, ByVal Msg As String, Optional ByVal RaiseLog As Boolean = True)

        Dim sDate As String = Me.MakeFileName(DataTime)

        If setdate <> sDate Then
            Me.Flush()
            setdate = sDate

            ' The folder is created only when the file name changes; folders removed later are not
            ' recreated here.
            Me.File = New System.IO.FileInfo(MakeSaveDirectory(DataTime) & "\" & setdate)
            If Not File.Directory.Exists Then
                File.Directory.Create()
            End If
        End If

        Dim line As String = DataTime.ToString(TimeFormat) & DivChar & TypeStr & DivChar & Msg
        If line <> LastLogMessage Then
            CurCount += 1
            buffer.AppendLine(line)
            LastLogMessage = line

            ' Thresholds are checked after the append, so the line that crosses a limit is
            ' included in that flush.
            If buffer.Length > AutoFlushLength OrElse CurCount > AutoFlushCount Then
                Flush()
            End If

            ' The event fires only for lines accepted into the buffer, and only when both
            ' EnableMsgEvent and RaiseLog are set.
            If Me.EnableMsgEvent AndAlso RaiseLog Then
                RaiseEvent RaiseMsg(DataTime, TypeStr, Msg)
            End If
        Else


        End If

    End Sub
    ''' <summary>
    ''' The Header line is written only when the file does not yet exist. The buffer and counter are
    ''' reset only after the append succeeds, so on any exception the lines stay buffered for the
    ''' next call and False is returned.
    ''' </summary>
    Function Flush() As Boolean
        Try
            If buffer.Length < 1 Then Return True
            If Not System.IO.File.Exists(File.FullName) Then
                If Not Header = "" Then
                    My.Computer.FileSystem.WriteAllText(File.ToString, Header & ENDOFLINE, True)
                End If
            End If
            My.Computer.FileSystem.WriteAllText(File.ToString, buffer.ToString, True)
            buffer = New Text.StringBuilder
            FlushTime = Now
            CurCount = 0
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns only what has reached disk; lines still in the buffer are not included, and any read
    ''' failure yields an empty string.
    ''' </summary>
    Overrides Function ToString() As String
        Try
            Return My.Computer.FileSystem.ReadAllText(File.FullName)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ReadOnly Property FileName As String
        Get
            Return File.FullName
        End Get
    End Property

    ''' <summary>
    ''' Holds only lines written since the last successful flush.
    ''' </summary>
    Function GetBuffer() As String
        Return buffer.ToString
    End Function

End Class

' Stand-in for the maker's logging library (RenleTro.Logger), which is not to be had: an
' application-wide list of loggers, each with its own level, writing plain-text log files.
Imports System.IO

Namespace RenleTro.Logger

    ''' <summary>Lower values are more severe; a logger writes messages at or below its level.</summary>
    Public Enum LogLevel
        Fatal = 0
        Danger = 1
        Fault = 2
        [Error] = 3
        Err = 3
        EXCEPT = 3
        Warn = 4
        Info = 5
        DebugCritical = 6
        DebugInfo = 7
        Details = 8
        Debug = 9
    End Enum

    Public MustInherit Class Logger
        Public ReadOnly Level As LogLevel

        Protected Sub New(Level As LogLevel)
            Me.Level = Level
        End Sub

        Public MustOverride Sub Write(Level As LogLevel, Text As String)
    End Class

    ''' <summary>Appends to a text file; WriteLine is serialised per file.</summary>
    Public Class FileLogger
        Inherits Logger

        Private ReadOnly FileName As String

        ''' <summary>Logs/ProcessName.log beside the program.</summary>
        Public Sub New(Level As LogLevel)
            Me.New(Level, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs", Process.GetCurrentProcess().ProcessName & ".log"))
        End Sub

        Protected Sub New(Level As LogLevel, FileName As String)
            MyBase.New(Level)
            Me.FileName = FileName
            Directory.CreateDirectory(Path.GetDirectoryName(FileName))
        End Sub

        Public Overrides Sub Write(Level As LogLevel, Text As String)
            SyncLock GetType(FileLogger)
                File.AppendAllText(FileName, String.Format("{0:yyyy-MM-dd HH:mm:ss.fff} {1,-8} {2}{3}", Date.Now, Level, Text, Environment.NewLine))
            End SyncLock
        End Sub
    End Class

    ''' <summary>
    ''' The Windows event log has no reader here, so the entries go to the file
    ''' LogName.log in the temporary folder (/tmp/CabinetTrack.log), each tagged with its source.
    ''' </summary>
    Public Class WindowsEventLogLogger
        Inherits FileLogger

        Private ReadOnly Source As String

        Public Sub New(Level As LogLevel, Source As String, LogName As String)
            MyBase.New(Level, Path.Combine(Path.GetTempPath(), LogName & ".log"))
            Me.Source = Source
        End Sub

        Public Overrides Sub Write(Level As LogLevel, Text As String)
            MyBase.Write(Level, Source & ": " & Text)
        End Sub
    End Class

    Public Module AppLogger
        Private ReadOnly Loggers As New List(Of Logger)

        Public Sub Add(Log As Logger)
            SyncLock Loggers
                Loggers.Add(Log)
            End SyncLock
        End Sub

        Public Sub Clear()
            SyncLock Loggers
                Loggers.Clear()
            End SyncLock
        End Sub

        ''' <summary>The most detailed level any logger writes, or -1 with no logger.</summary>
        Public ReadOnly Property MaxLogLevel As Integer
            Get
                SyncLock Loggers
                    Return If(Loggers.Count = 0, -1, Loggers.Max(Function(l) CInt(l.Level)))
                End SyncLock
            End Get
        End Property

        Public Sub LogMsg(Level As LogLevel, Format As String, ParamArray Args() As Object)
            Write(Level, False, Format, Args)
        End Sub

        ''' <summary>Written by every logger, whatever its level.</summary>
        Public Sub LogMsgUncond(Level As LogLevel, Format As String, ParamArray Args() As Object)
            Write(Level, True, Format, Args)
        End Sub

        Private Sub Write(Level As LogLevel, Always As Boolean, Format As String, Args() As Object)
            Dim Targets() As Logger
            SyncLock Loggers
                Targets = Loggers.Where(Function(l) Always OrElse Level <= l.Level).ToArray()
            End SyncLock
            If Targets.Length = 0 Then Return
            Dim Text As String = Format
            If Args IsNot Nothing AndAlso Args.Length > 0 Then
                Try
                    Text = String.Format(Format, Args)
                Catch ex As FormatException
                    Text = Format & " " & String.Join(" ", Args)
                End Try
            End If
            For Each Target In Targets
                Try
                    Target.Write(Level, Text)
                Catch
                End Try
            Next
        End Sub
    End Module

End Namespace

' Provides two ILogFactory implementations for the static Log class: one hands out console
' loggers, the other hands out loggers that append lines to a text file. Each call to a factory's
' Log method builds a new logger, tagged with the name of the type it was given. The file factory
' settles its path once, in its constructor, and creates the folder and file there. Every logger
' it later creates appends to that same path.
Imports System
Namespace Cylato.Blog.Common.Log.Factory

''' <summary>
''' Instantiate an instance of a logger to log all incoming log requests from outside world.
''' </summary>
Class ConsoleLogFactory
    Implements ILogFactory

    Public Overridable Function Log(ByVal type As Type) As ILog Implements ILogFactory.Log
        Return New ConsoleLogger(type)
    End Function

    ''' <summary>
    ''' Logs messages to a console.
    ''' </summary>
    Private Class ConsoleLogger
        Implements ILog

        Private ReadOnly _objectType As String
        Public Sub New(ByVal type As Type)
            ' TypeOf type Is Type is False only when type is Nothing, so a null type is recorded
            ' as the text "Null" instead of throwing.
            _objectType = If((TypeOf type Is Type), type.ToString(), "Null")
        End Sub

        Public Overridable Sub Message(ByVal statusType As StatusType, ByVal message__1 As String) Implements ILog.Message
        End Sub
    End Class
End Class
    ''' <summary>
    ''' Instantiate an instance of a logger to log all incoming log requests from outside world to the file.
    ''' </summary>
    Public Class FileTextLogFactory
        Implements ILogFactory

        Private ReadOnly _logFilePath As String

        Public Sub New(ByVal logFilePath As String)
            _logFilePath = logFilePath

            ' An empty or missing path falls back to the default file under the user's local
            ' application data folder.
            If String.IsNullOrEmpty(_logFilePath) Then
                _logFilePath = GetTempPath()
            End If

            ' An existing file is used as it is and is neither recreated nor truncated.
            If System.IO.File.Exists(_logFilePath) Then
                Return
            End If

            Try
                Dim filePath = System.IO.Path.GetDirectoryName(_logFilePath)

                If Not System.IO.Directory.Exists(filePath) Then
                    IO.Directory.CreateDirectory(filePath)
                End If
                IO.File.Create(_logFilePath).Close()
            Catch e As UnauthorizedAccessException
                ' Reports through whatever factory is bound to Log at this moment, which cannot
                ' yet be this instance, then retries with the default path.
                ZentaDex.Cylato.Blog.Common.Log.Log.Entry(Me).Message(StatusType.[Error], String.Format("FIleTextLogFactory , {0}{1}", e.Message, e.StackTrace))
                _logFilePath = GetTempPath()
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(_logFilePath))
                ' CreateDirectory does nothing when the folder already exists, and the file is
                ' created only if it is absent, so earlier log lines are kept.
                If Not IO.File.Exists(_logFilePath) Then IO.File.Create(_logFilePath).Close()
            Catch e As ArgumentException
                ZentaDex.Cylato.Blog.Common.Log.Log.Entry(Me).Message(StatusType.[Error], String.Format("FileTextLogFactory , {0}{1}", e.Message & e.Source, e.StackTrace))
                _logFilePath = GetTempPath()
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(_logFilePath))
                If Not IO.File.Exists(_logFilePath) Then IO.File.Create(_logFilePath).Close()
            End Try
        End Sub

        Public Function Log(ByVal type As Type) As ILog Implements ILogFactory.Log
            Return New FileTextLogger(_logFilePath, type)
        End Function

        Private Shared Function GetTempPath() As String
            Dim defaultDirectory = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
            ' For example, a local application data folder of LocalAppData gives
            ' LocalAppData\Cylato\logs\Cylato.Common.Domain.log.
            defaultDirectory = IO.Path.Combine(defaultDirectory, "Cylato\logs\Cylato.Common.Domain.log")
            Return defaultDirectory
        End Function

        ''' <summary>
        ''' Logs messages to a file.
        ''' </summary>
        Private Class FileTextLogger
            Implements ILog

            Private ReadOnly _logFilePath As String
            Private ReadOnly _objectType As String
            Public Sub New(ByVal logFilePath As String, ByVal type As Type)
                _logFilePath = logFilePath
                _objectType = If((TypeOf type Is Type), type.ToString(), "Null")
            End Sub

            Public Sub Message(ByVal statusType As StatusType, ByVal message__1 As String) Implements ILog.Message
                ' The file is opened and closed again for each message, so it stays unlocked
                ' between calls.
                Using streamWriter = IO.File.AppendText(_logFilePath)
                    ' Writes one comma-separated line: the date as day/month/year with 24-hour
                    ' time, then the type name, the status and the text.
                    Dim logMesasge = String.Format("{0},{1},{2},{3}", DateTime.Now.ToString("d/M/yyyy HH:mm:ss"), _objectType, statusType, message__1)
                    streamWriter.WriteLine(logMesasge)
                End Using
            End Sub
        End Class
    End Class
End Namespace

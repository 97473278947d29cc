Imports System
Imports ZentaDex.Cylato.Blog.Common.Log.Factory

Namespace Cylato.Blog.Common.Log
''' <summary>
''' Static Logger , Log messages to various provider like
'''                    Console(default)
'''                    
''' Sample usage : 1.Create a factory (subclass of ILogFactory) whose Log method creates an instance of your logger (subclass of ILog) and keep it handy
'''                2.Before logging log messages bind your factory to static Log class
'''                3.All messages are passed to your log factor's Log instance to log this messages
''' </summary>
Public Class Log
    Private Shared _activeFactory As ILogFactory

    ''' <summary>
    ''' Runs before the first use of Log, so Entry writes to the console until BindFactory is
    ''' called.
    ''' </summary>
    Shared Sub New()
        If _activeFactory Is Nothing Then
            _activeFactory = New ZentaDex.Cylato.Blog.Common.Log.Factory.ConsoleLogFactory()
        End If
    End Sub

    ''' <summary>
    ''' bind a factory to Static Log class.
    ''' </summary>
    ''' <param name="factory"></param>
    Public Shared Sub BindFactory(ByVal factory As ILogFactory)
        ' Applies to every later Entry call. Binding Nothing makes Entry throw
        ' NullReferenceException.
        _activeFactory = factory
    End Sub

    ''' <summary>
    ''' Instantiate a new log class of Ilog type
    ''' </summary>
    ''' <param name="type"></param>
    ''' <returns>log instance</returns>
    Public Shared Function Entry(ByVal type As type) As ILog
        Return _activeFactory.Log(type)
    End Function

    ''' <summary>
    ''' Factory chooses an appropriate log type based on your object type , this is handy in situations where you dont 
    ''' have your object in scope.
    ''' </summary>
    ''' <param name="objectType"></param>
    ''' <returns></returns>
    Public Shared Function Entry(ByVal objectType As Object) As ILog
        ' A Nothing object still yields a logger, built with a Nothing type.
        If objectType Is Nothing Then
            Return Entry(CType(Nothing, Type))
        End If
        Return Entry(objectType.GetType())
    End Function
End Class
End Namespace

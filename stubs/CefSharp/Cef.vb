' Stand-in for CefSharp (not served here): only the members the project calls, without a browser engine.
Namespace CefSharp
    Public NotInheritable Class Cef
        Public Shared ReadOnly Property IsInitialized As Boolean
        Public Shared ReadOnly Property Settings As CefSettings
        Public Shared ReadOnly Property UIThreadTaskFactory As New TaskFactory
        Private Shared ReadOnly RequestContext As New RequestContext
        Private Shared ReadOnly CookieManager As New CookieManager

        ''' <summary>
        ''' Always succeeds, ignores the dependency check and handler, and may be called again;
        ''' CefSharp allows only one Initialize per process and throws on a second call.
        ''' </summary>
        Public Shared Function Initialize(settings As CefSettings, performDependencyCheck As Boolean, browserProcessHandler As IBrowserProcessHandler) As Boolean
            _Settings = settings
            _IsInitialized = True
            Return True
        End Function

        Public Shared Function GetGlobalRequestContext() As RequestContext
            Return RequestContext
        End Function

        Public Shared Function GetGlobalCookieManager() As CookieManager
            Return CookieManager
        End Function
    End Class

    ''' <summary>Invalid when the library file it names does not exist.</summary>
    Public Class CefLibraryHandle
        Implements IDisposable
        Public ReadOnly Property IsInvalid As Boolean

        Public Sub New(path As String)
            ' Only the file's presence is checked; CefSharp's handle loads the library, so an
            ' unloadable file would be invalid there.
            IsInvalid = Not IO.File.Exists(path)
        End Sub

        ''' <summary>Holds no library, so there is nothing to free.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class CefSettings
        Public Property BrowserSubprocessPath As String
        Public Property LocalesDirPath As String
        Public Property ResourcesDirPath As String
        Public Property UserDataPath As String
        Public Property CachePath As String
        Public Property LogFile As String
        Public Property Locale As String
        Public Property WindowlessRenderingEnabled As Boolean
        Public Property MultiThreadedMessageLoop As Boolean
        Public Property IgnoreCertificateErrors As Boolean
        Public Property UserAgent As String
        Public ReadOnly Property CefCommandLineArgs As New CommandLineArgDictionary
    End Class

    Public Class CommandLineArgDictionary
        Inherits Dictionary(Of String, String)

        ''' <summary>A switch without value.</summary>
        Public Overloads Sub Add(name As String)
            Add(name, "")
        End Sub
    End Class

    Public Class RequestContext
        Private ReadOnly Preferences As New Dictionary(Of String, Object)

        ''' <summary>
        ''' Always returns True and leaves errorMessage untouched; CefSharp checks the name and
        ''' value and can return False with a message.
        ''' </summary>
        Public Function SetPreference(name As String, value As Object, ByRef errorMessage As String) As Boolean
            SyncLock Preferences
                Preferences(name) = value
            End SyncLock
            Return True
        End Function
    End Class

    Public Enum CefState
        [Default]
        Enabled
        Disabled
    End Enum

    Public Class BrowserSettings
        Public Property Javascript As CefState
        Public Property FileAccessFromFileUrls As CefState
        Public Property UniversalAccessFromFileUrls As CefState
        Public Property JavascriptAccessClipboard As CefState

        Public Shared Function Create(Optional autoDispose As Boolean = False) As BrowserSettings
            Return New BrowserSettings
        End Function
    End Class

    Public Class Cookie
        Public Property Name As String
        Public Property Value As String
        Public Property Domain As String
        Public Property Path As String
    End Class

    Public Interface ICookieVisitor
        Inherits IDisposable
        Function Visit(cookie As Cookie, count As Integer, total As Integer, ByRef deleteCookie As Boolean) As Boolean
    End Interface

    ''' <summary>Holds the cookies that replies set; Dispose on the visitor marks the end of a visit.</summary>
    Public Class CookieManager
        Friend ReadOnly Container As New CookieContainer
        Private ReadOnly All As New List(Of System.Net.Cookie)

        Friend Sub Keep(cookies As CookieCollection)
            SyncLock All
                For Each c As System.Net.Cookie In cookies
                    All.RemoveAll(Function(o) o.Name = c.Name AndAlso o.Domain = c.Domain AndAlso o.Path = c.Path)
                    All.Add(c)
                Next
            End SyncLock
        End Sub

        Public Function VisitAllCookies(visitor As ICookieVisitor) As Boolean
            SyncLock All
                Return Visit(All.ToArray, visitor)
            End SyncLock
        End Function

        Public Function VisitUrlCookies(url As String, includeHttpOnly As Boolean, visitor As ICookieVisitor) As Boolean
            Return Visit(Container.GetCookies(New Uri(url)).Cast(Of System.Net.Cookie).Where(Function(c) includeHttpOnly OrElse Not c.HttpOnly).ToArray, visitor)
        End Function

        Private Function Visit(cookies As System.Net.Cookie(), visitor As ICookieVisitor) As Boolean
            For i = 0 To cookies.Length - 1
                Dim c = cookies(i)
                ' A fixed False is passed, so a visitor that sets deleteCookie deletes nothing,
                ' unlike CefSharp.
                If Not visitor.Visit(New Cookie With {.Name = c.Name, .Value = c.Value, .Domain = c.Domain, .Path = c.Path}, i, cookies.Length, False) Then Exit For
            Next
            visitor.Dispose()
            Return True
        End Function
    End Class
End Namespace

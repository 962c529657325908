' Stand-in for CefSharp (not served here): only the members the project calls, without a browser engine.
Namespace CefSharp.JavascriptBinding
    Public Class JavascriptBindingSettings
        Public Property JavascriptBindingApiEnabled As Boolean
        Public Property LegacyBindingEnabled As Boolean
    End Class

    ''' <summary>Names bound objects' members for script; with no script engine nothing asks it.</summary>
    Public Interface IJavascriptNameConverter
    End Interface
End Namespace

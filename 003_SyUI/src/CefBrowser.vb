Imports System.Collections.Specialized
Imports System.IO
Imports System.Threading.Tasks
Imports CefSharp
Imports CefSharp.JavascriptBinding
Imports CefSharp.WinForms
Imports Sy.Net
Imports Sy.UI.Cef


''' <summary>
''' Wraps CefSharp's WinForms browser so that CEF is set up once per process from folders under
''' AppPath, and every instance shares the same handlers for menus, drag, downloads, loading,
''' dialogs, requests and display. The shared handlers call the Friend On... methods, which move
''' onto the control's thread before raising this class's own events. LoadBrowser is the usual entry
''' point: it creates a browser, lets the caller adjust it, then docks it into a parent. When the
''' main frame finishes loading, its source goes to a SourceVisitor. Cookies and DOM HTML are read
''' by blocking until CEF's asynchronous callbacks finish.
''' </summary>
Public Class CefBrowser
    Inherits ChromiumWebBrowser

    ''' <summary>
    ''' Runs Init before any instance is built, so the base constructor never meets an uninitialised
    ''' CEF; an earlier explicit Init call makes this a no-op.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    ''' <summary>
    ''' Lock object for Init, so two threads cannot both pass the IsInitialized check and both call
    ''' Cef.Initialize.
    ''' </summary>
    Private Shared ReadOnly Once As New Object

    ''' <summary>
    ''' Builds CefSettings from AppPath-relative paths, adds command-line switches, initialises CEF
    ''' with the shared browser process handler, then sets a plugin preference on the CEF UI thread.
    ''' If libcef.dll cannot be loaded, it returns quietly and leaves CEF uninitialised.
    ''' </summary>
    Public Shared Sub Init()
        SyncLock Once
            'if Cef is already initialized stop
            If CefSharp.Cef.IsInitialized Then
                Exit Sub
            End If
            'CEF 依存文件夹
            Dim CefResourcesDirPath As String = Path.Combine(AppPath, "lib\cef\")
            ' This file is later passed as ppapi-flash-path; the ppapi-flash-version switch below
            ' is written out separately from this file name.
            Dim CefFlashPath As String = Path.Combine(AppPath, "lib\flash\pepflashplayer32_33_0_0_401.dll")
            Dim CefDllPath As String = Path.Combine(AppPath, "lib\Cef\libcef.dll")
            Dim browserSubprocessPath As String = Path.Combine(AppPath, "lib\Cef\CefSharp.BrowserSubprocess.exe")
            Dim CefLocalesDirPath As String = Path.Combine(AppPath, "lib\Cef\locales\")
            Dim CefLogFile As String = Path.Combine(AppPath, "Config\Cef\debug.log")
            Dim CefUserDataPath As String = Path.Combine(AppPath, "Config\Cef\UserData\")
            Dim CefCachePath As String = Path.Combine(AppPath, "Config\cef\Cache\")
            '判断文件是否完整
            Using CefLibrary As New CefLibraryHandle(CefDllPath)
                ' Loading the DLL only checks that it can be loaded; the Using block frees it
                ' again, and an invalid handle stops Init before Cef.Initialize would fail.
                If CefLibrary.IsInvalid Then
                    Exit Sub
                End If
            End Using
            '配置Cef
            Dim CefSettings = New CefSettings
            With CefSettings
                .BrowserSubprocessPath = browserSubprocessPath '指定CEF子进程位置
                .LocalesDirPath = CefLocalesDirPath
                .ResourcesDirPath = CefResourcesDirPath
                .UserDataPath = CefUserDataPath
                .CachePath = CefCachePath
                .LogFile = CefLogFile
                .Locale = "zh_CN"
                .WindowlessRenderingEnabled = False
                ' With this set, CEF runs its own message loop thread, so handler callbacks arrive
                ' off the WinForms thread; that is why the On... methods below marshal with
                ' BeginInvoke or Invoke.
                .MultiThreadedMessageLoop = True
                .IgnoreCertificateErrors = False
            End With
            CefSettings.UserAgent = $"Mozilla/5.0 (Windows NT 10.0; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/70.0.3538.25 Safari/537.36 Core/1.70.3676.400 QQBrowser/10.4.3505.400"
            ' Merges switches: an existing key gets the new value appended after a comma, and a
            ' new key with an empty or Nothing value is added as a bare flag. Example: adding
            ' "disable-features" with "A" and then "B" leaves "A,B".
            Dim AddCefCommand = Sub(Key As String, Value As String)
                                    If (CefSettings.CefCommandLineArgs.ContainsKey(Key)) Then
                                        CefSettings.CefCommandLineArgs.Item(Key) += $",{Value}"
                                    Else
                                        If IsNullOrEmpty(Value) Then
                                            CefSettings.CefCommandLineArgs.Add(Key)
                                        Else
                                            CefSettings.CefCommandLineArgs.Add(Key, Value)
                                        End If
                                    End If
                                End Sub
            AddCefCommand("disable-features", "SameSiteByDefaultCookies,CookiesWithoutSameSiteMustBeSecure")
            ' Nothing makes this a flag without a value.
            AddCefCommand("proxy-auto-detect", Nothing)
            '需要支持插件
            AddCefCommand("enable-npapi", "1")
            AddCefCommand("ppapi-out-of-process", "1")
            AddCefCommand("enable-media-stream", "1")
            AddCefCommand("plugin-policy", "allow")
            AddCefCommand("ppapi-flash-version", "33.0.0.401")
            AddCefCommand("ppapi-flash-path", CefFlashPath)
            '开启自动播放
            CefSettings.CefCommandLineArgs.Item("autoplay-policy") = "no-user-gesture-required"

            '初始化Cef
            CefSharp.Cef.Initialize(CefSettings, performDependencyCheck:=False, browserProcessHandler:=SingletonOtherObject(Of Cef.BrowserProcessHandler).Instance)
            ' Preferences must be changed on CEF's UI thread, so the call is queued through
            ' UIThreadTaskFactory rather than run here.
            Dim RequestContext = CefSharp.Cef.GetGlobalRequestContext
            Dim ErrorMsg As String
            CefSharp.Cef.UIThreadTaskFactory.StartNew(Sub()
                                                          RequestContext.SetPreference("profile.default_content_setting_values.plugins", 1, ErrorMsg)
                                                      End Sub)
            If IsNotWhiteSpace(ErrorMsg) Then
            End If
        End SyncLock
    End Sub
    ''' <summary>
    ''' Used by the parameterless constructor and by LoadBrowser when no Url is given; a change
    ''' affects only browsers created afterwards.
    ''' </summary>
    Public Shared Property DefaultLoadURL As String = "https://www.baidu.com/"
    Public Sub New()
        Me.New(DefaultLoadURL)
    End Sub

    ''' <summary>
    ''' Applies per-browser settings and assigns handlers; all of them except the name converter are
    ''' process-wide singletons, so any state they keep is shared by every CefBrowser.
    ''' </summary>
    Public Sub New(Url As String)
        MyBase.New(Url)
        Location = New Point(0, 0)
        BrowserSettings = CefSharp.BrowserSettings.Create(True)
        With BrowserSettings
            .Javascript = CefState.Enabled
            ' Lets pages loaded from file URLs read other files and other origins, which relaxes
            ' same-origin checks for local content.
            .FileAccessFromFileUrls = CefState.Enabled
            .UniversalAccessFromFileUrls = CefState.Enabled
            .JavascriptAccessClipboard = CefState.Enabled
        End With
        With JavascriptObjectRepository.Settings
            .JavascriptBindingApiEnabled = True
            ' Both binding modes are enabled, so objects from RegisterJsObject can be reached
            ' through the BindObjectAsync API and also through legacy automatic binding.
            .LegacyBindingEnabled = True
        End With
        MenuHandler = SingletonOtherObject(Of MenuHandler).Instance
        DragHandler = SingletonOtherObject(Of DragHandler).Instance
        DownloadHandler = SingletonOtherObject(Of DownloadHandler).Instance
        LoadHandler = SingletonOtherObject(Of LoadHandler).Instance
        LifeSpanHandler = SingletonOtherObject(Of LifeSpanHandler).Instance
        ' The shared JsDialogHandler is given this browser before it is assigned; because the
        ' handler is a singleton, every new browser repeats this call.
        SingletonOtherObject(Of JsDialogHandler).Instance.SetUI(Me)
        JsDialogHandler = SingletonOtherObject(Of JsDialogHandler).Instance
        JavascriptObjectRepository.NameConverter = Lazy_JavascriptNameConverter.Value
        RequestHandler = SingletonOtherObject(Of RequestHandler).Instance
        DisplayHandler = SingletonOtherObject(Of DisplayHandler).Instance
    End Sub
    ''' <summary>
    ''' Instance field initialisers run right after MyBase.New, so this Lazy already exists when the
    ''' constructor body reads its Value.
    ''' </summary>
    Private Lazy_JavascriptNameConverter As New Lazy(Of JavascriptNameConverter)(Function() New JavascriptNameConverter)
    ''' <summary>
    ''' Registers with isAsync False, so the object's methods are exposed as synchronous calls; with
    ''' legacy binding, objects registered before a page loads are bound into it automatically.
    ''' </summary>
    Public Overloads Sub RegisterJsObject(JsObjName As String, obj As Object)
        JavascriptObjectRepository.Register(JsObjName, obj, False, BindingOptions.DefaultBinder)
    End Sub

    ''' <summary>
    ''' Runs beforeAddToCtl before AddTo calls CreateControl, so the callback can register JS
    ''' objects or replace handlers before the native browser exists. The browser is returned
    ''' already docked.
    ''' </summary>
    Public Shared Function LoadBrowser(Control As Control _
                                       , Optional Url As String = Nothing _
                                       , Optional beforeAddToCtl As Action(Of CefBrowser) = Nothing
                                       ) As CefBrowser
        If Url Is Nothing Then
            Url = DefaultLoadURL
        End If
        Dim CefBrowser = New CefBrowser(Url)
        If beforeAddToCtl Is Nothing Then

        Else
            beforeAddToCtl.Invoke(CefBrowser)
        End If
        CefBrowser.AddTo(Control)
        Return CefBrowser
    End Function
    ''' <summary>
    ''' Holds the container passed to AddTo.
    ''' </summary>
    Private WithEvents ParentControl As Control
    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        MyBase.OnSizeChanged(e)
    End Sub
    ''' <summary>
    ''' Suspending layout lets Dock Fill take effect in a single pass at ResumeLayout(True).
    ''' CreateControl forces the handle, and with it the CEF browser, before the control joins its
    ''' parent.
    ''' </summary>
    Private Sub AddTo(ParentControl As Control)
        ParentControl.SuspendLayout()
        Me.ParentControl = ParentControl
        CreateControl()
        Me.ParentControl.Controls.Add(Me)
        Me.Dock = DockStyle.Fill
        ParentControl.ResumeLayout(True)
    End Sub

    ''' <summary>
    ''' Shadows the base Address as read-only; Url below returns the same value.
    ''' </summary>
    Public Shadows ReadOnly Property Address As String
        Get
            Return MyBase.Address
        End Get
    End Property


    Public ReadOnly Property Url As String
        Get
            Return MyBase.Address
        End Get
    End Property
    ''' <summary>
    ''' Reads and writes a shared setting, so a change made through one browser changes the header
    ''' that OnBeforeResourceLoad applies for every browser.
    ''' </summary>
    Public Property AcceptLanguage As String
        Get
            Return Net.AcceptLanguage.Config
        End Get
        Set(value As String)
            Net.AcceptLanguage.Config = value
        End Set
    End Property

    Public Event DocumentCompleted(sender As CefBrowser, DocumentCompletedEventArgs As DocumentCompletedEventArgs)
    Public Event SourceCompleted(sender As CefBrowser, Url As String)

    ''' <summary>
    ''' Posts the event without waiting, so the CEF thread that calls this is not held up by
    ''' subscribers.
    ''' </summary>
    Friend Sub OnDocumentCompleted(DocumentCompletedEventArgs As DocumentCompletedEventArgs)
        BeginInvokEx(Me, Sub()
                             RaiseEvent DocumentCompleted(Me, DocumentCompletedEventArgs)
                         End Sub)
    End Sub

    Friend Sub OnSourceCompleted(Url As String)
        BeginInvokEx(Me, Sub()
                             RaiseEvent SourceCompleted(Me, Url)
                         End Sub)
    End Sub
    ''' <summary>
    ''' Only a valid, live main frame has its source requested; subframe loads and torn-down frames
    ''' are skipped, and the SourceVisitor receives the HTML asynchronously.
    ''' </summary>
    Private Sub SyCefBrowser_FrameLoadEnd(sender As Object, e As FrameLoadEndEventArgs) Handles Me.FrameLoadEnd
        If e.Frame.IsValid = False Then Exit Sub
        If Not e.Frame.IsMain Then Exit Sub
        If e.Frame.IsDisposed Then Exit Sub
        Dim visitor = New SourceVisitor(Me)
        e.Frame.GetSource(visitor)
    End Sub
    Public Overloads Sub Navigate(Url As String)
        Load(Url)
    End Sub
    ''' <summary>
    ''' Blocks until the CookieVisitor signals completion. With no Url, every cookie in the global
    ''' store is returned; otherwise cookies for Url are returned without HttpOnly ones, because
    ''' includeHttpOnly is False.
    ''' </summary>
    Public Overloads ReadOnly Property GetCookie(Optional ByVal Url As String = Nothing) As List(Of CefSharp.Cookie)
        Get
            Dim cookieManager = CefSharp.Cef.GetGlobalCookieManager()
            Dim visitor = New CookieVisitor()
            If Url Is Nothing Then
                cookieManager.VisitAllCookies(visitor)
            Else
                cookieManager.VisitUrlCookies(Url, False, visitor)
            End If
            visitor.Wait()
            Return visitor.Cookies
        End Get
    End Property
    Public Function GetDomHtml() As String
        Const Js As String = "document.documentElement.outerHTML"
        Dim JsTask As Task(Of JavascriptResponse)
        If CanExecuteJavascriptInMainFrame Then
            JsTask = Me.EvaluateScriptAsync(Js)
        Else
            Dim MainFrame = Me.GetMainFrame
            JsTask = MainFrame.EvaluateScriptAsync(Js, "about:blank", 1)
        End If
        JsTask.Wait()
        Return JsTask.Result.Result
    End Function

    Public Event LoadingStateChanged(sender As CefBrowser, loadingStateChangedArgs As LoadingStateChangedEventArgs)
    Friend Sub OnLoadingStateChange(loadingStateChangedArgs As LoadingStateChangedEventArgs)
        BeginInvoke(Sub() RaiseEvent LoadingStateChanged(Me, loadingStateChangedArgs))
    End Sub
    Public Event NewWindow(sender As CefBrowser, e As NewWindowEventArgs)
    Public Sub OnNewWindow(e As NewWindowEventArgs)
        BeginInvoke(Sub() RaiseEvent NewWindow(Me, e))
    End Sub
    Public Event BeforeNavigate(sender As CefBrowser, URL As String)

    Public Event BeforeLoad(sender As CefBrowser, URL As String)
    ''' <summary>
    ''' A single posted call raises BeforeNavigate and then BeforeLoad, both with the same URL.
    ''' </summary>
    Friend Sub OnFrameLoadStart(URL As String)
        BeginInvoke(Sub()
                        RaiseEvent BeforeNavigate(Me, URL)
                        RaiseEvent BeforeLoad(Me, URL)
                    End Sub)
    End Sub
    Public Event TitleChanged(sender As CefBrowser, Title As String)
    Friend Sub OnTitleChanged(Title As String)
        BeginInvoke(Sub() RaiseEvent TitleChanged(Me, Title))
    End Sub
    Public Event AddressChanged(sender As CefBrowser, Address As String)
    Friend Sub OnAddressChanged(Address As String)
        BeginInvoke(Sub() RaiseEvent AddressChanged(Me, Address))
    End Sub

    Public Event BeforeResourceLoad(sender As CefBrowser, BeforeResourceLoadEventArgs As BeforeResourceLoadEventArgs)
    ''' <summary>
    ''' Reading Headers gives a copy, so the changed collection is assigned back. Invoke waits for
    ''' subscribers, so their changes to the args are in place before Return is read and handed to
    ''' CEF.
    ''' </summary>
    Friend Function OnBeforeResourceLoad(BeforeResourceLoadEventArgs As BeforeResourceLoadEventArgs) As CefReturnValue
        Dim requestHeaders As NameValueCollection = BeforeResourceLoadEventArgs.Request.Headers
        requestHeaders.Set("Accept-Language", AcceptLanguage)
        BeforeResourceLoadEventArgs.Request.Headers = requestHeaders
        Invoke(Sub() RaiseEvent BeforeResourceLoad(Me, BeforeResourceLoadEventArgs))
        Return BeforeResourceLoadEventArgs.Return
    End Function
End Class

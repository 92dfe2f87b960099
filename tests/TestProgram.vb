Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.ExceptionServices
Imports System.Threading

' The program keeps its state in modules and reaches its window through a default instance, so the
' tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program in this process as a user runs it: the main window through its default
''' instance on an STA thread, modal dialogs answered as they open.
''' </summary>
Module TestProgram

    ''' <summary>
    ''' The repository, found above the test folder.
    ''' </summary>
    Public ReadOnly Property Repository As String
        Get
            Dim Folder As String = AppDomain.CurrentDomain.BaseDirectory
            Do Until Directory.Exists(Path.Combine(Folder, "stubs"))
                Folder = Path.GetDirectoryName(Folder.TrimEnd(Path.DirectorySeparatorChar))
            Loop
            Return Folder
        End Get
    End Property

    Private Answers As Queue(Of Action(Of Form))
    Private Answered As HashSet(Of Form)
    Private Failures As List(Of Exception)

    Private ReadOnly Work As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private UiThread As Thread

    ''' <summary>
    ''' Runs Body on the one STA thread all tests share, with a settings store of its own, then disposes
    ''' every window. Mono marshals async continuations to the thread that made the first control, so
    ''' tests touch the program's modules (whose start makes a form) only in Body.
    ''' </summary>
    Public Sub OnUiThread(Body As Action)
        If UiThread Is Nothing Then
            UiThread = New Thread(Sub()
                                      SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
                                      For Each Item As Action In Work.GetConsumingEnumerable()
                                          Item()
                                      Next
                                  End Sub) With {.IsBackground = True}
            UiThread.SetApartmentState(ApartmentState.STA)
            UiThread.Start()
        End If
        Dim Failure As Exception = Nothing
        Dim Finished As New ManualResetEventSlim
        Work.Add(
            Sub()
                Answers = New Queue(Of Action(Of Form))
                Answered = New HashSet(Of Form)
                Failures = New List(Of Exception)
                Dim Pump As New System.Windows.Forms.Timer With {.Interval = 50}
                AddHandler Pump.Tick, AddressOf AnswerDialogs
                Pump.Start()
                Try
                    ClearSettings()
                    Body()
                    Assert.Empty(Failures)
                    Assert.True(Answers.Count = 0, "A dialog the test answers did not open.")
                Catch ex As Exception
                    Failure = If(Failures.FirstOrDefault(), ex)
                Finally
                    Pump.Dispose()
                    For Each Window As Form In Application.OpenForms.Cast(Of Form).ToList()
                        Window.Dispose()
                    Next
                    Finished.Set()
                End Try
            End Sub)
        If Not Finished.Wait(TimeSpan.FromMinutes(2)) Then Throw New TimeoutException("The program did not finish.")
        If Failure IsNot Nothing Then ExceptionDispatchInfo.Capture(Failure).Throw()
    End Sub

    Public Sub ClearSettings()
        Try
            DeleteSetting(AppName)
        Catch ex As ArgumentException
        End Try
    End Sub

    ''' <summary>
    ''' Starts the program as a new process would: no connection, the module state it begins with,
    ''' then the main window.
    ''' </summary>
    Public Function StartProgram() As FormWorkspaces
        AdoNet.Close()
        Security = 1
        EnabledButtons = ""
        AppUser = ""
        WorkSpaceButtons.Clear()
        Dim Window As FormWorkspaces = Global.Direct_Launch_Settings.My.MyProject.Forms.FormWorkspaces
        Window.Show()
        Application.DoEvents()
        Return Window
    End Function

    ''' <summary>
    ''' Runs Body on the program started against a SQL Server stand-in of its own; Prepare, when given,
    ''' runs first, with the settings already pointing at the stand-in.
    ''' </summary>
    Public Sub WithProgram(Body As Action(Of FormWorkspaces), Optional Prepare As Action(Of SqlStandIn) = Nothing)
        Using Sql As New SqlStandIn
            OnUiThread(
                Sub()
                    Sql.UseIt()
                    If Prepare IsNot Nothing Then Prepare(Sql)
                    Body(StartProgram())
                End Sub)
        End Using
    End Sub

    ''' <summary>
    ''' Answer runs on the next window that opens over the main window.
    ''' </summary>
    Public Sub WhenDialog(Answer As Action(Of Form))
        Answers.Enqueue(Answer)
    End Sub

    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        For Each Dialog As Form In Application.OpenForms.Cast(Of Form).ToList()
            If TypeOf Dialog Is FormWorkspaces OrElse Not Dialog.Visible OrElse Not Answered.Add(Dialog) Then Continue For
            Try
                If Answers.Count = 0 Then Throw New Exception("Unexpected dialog: " & DialogText(Dialog))
                Answers.Dequeue()(Dialog)
            Catch ex As Exception
                Failures.Add(ex)
                Dialog.Close()
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The texts of the dialog's labels.
    ''' </summary>
    Public Function DialogText(Dialog As Control) As String
        Return String.Join(" ", Descendants(Dialog).OfType(Of Label).Select(Function(Label) Label.Text))
    End Function

    Public Function Descendants(Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control).SelectMany(Function(Child) {Child}.Concat(Descendants(Child)))
    End Function

    Public Function Find(Parent As Control, Name As String) As Control
        Return Parent.Controls.Find(Name, True).First()
    End Function

    ''' <summary>
    ''' The Home view of the main window.
    ''' </summary>
    Public Function HomeView(Window As FormWorkspaces) As MyView
        Return Find(Window, "60")
    End Function

    ''' <summary>
    ''' A ribbon button and its greyed copy share a place; the one in front is what the user sees.
    ''' </summary>
    Public Function RibbonEnabled(Window As FormWorkspaces, Name As String) As Boolean
        Dim Button As MyButton = Find(Window.Controls("Home"), Name)
        Return Button.Parent.Controls.GetChildIndex(Button) < Button.Parent.Controls.GetChildIndex(Button.DisabledButton)
    End Function

    ''' <summary>
    ''' Clicks the ribbon button the user sees; a greyed one does nothing.
    ''' </summary>
    Public Sub ClickRibbon(Window As FormWorkspaces, Name As String)
        Dim Button As MyButton = Find(Window.Controls("Home"), Name)
        If RibbonEnabled(Window, Name) Then Button.PerformClick() Else Button.DisabledButton.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' A click with the mouse button (1 left, 3 right) in the middle of Area of the control, as the X
    ''' server delivers it.
    ''' </summary>
    Public Sub MouseClick(Target As Control, Area As Drawing.Rectangle, Button As Integer)
        Dim Middle As Drawing.Point = Target.PointToScreen(New Drawing.Point(Area.X + Area.Width \ 2, Area.Y + Area.Height \ 2))
        Process.Start("xdotool", "mousemove " & Middle.X & " " & Middle.Y).WaitForExit()
        Dim Clock As Stopwatch = Stopwatch.StartNew()
        WaitFor(Function() Clock.ElapsedMilliseconds > 300, "")
        Process.Start("xdotool", "click " & Button).WaitForExit()
    End Sub

    Public Sub Click(Parent As Control, Name As String)
        CType(Find(Parent, Name), Button).PerformClick()
        Application.DoEvents()
    End Sub

    Public Function TemporaryFolder() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    ''' <summary>
    ''' Pumps messages until Done holds, or fails after ten seconds.
    ''' </summary>
    Public Sub WaitFor(Done As Func(Of Boolean), What As String)
        Dim Clock As Stopwatch = Stopwatch.StartNew()
        Do Until Done()
            If Clock.Elapsed > TimeSpan.FromSeconds(10) Then Throw New TimeoutException(What)
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

End Module

''' <summary>
''' A python3 service on a free loopback port, ended with the test.
''' </summary>
Public Class Service
    Implements IDisposable

    Public ReadOnly Port As Integer
    Private ReadOnly Process As Process

    Public Sub New(Arguments As String)
        Port = FreePort()
        Process = Process.Start(New ProcessStartInfo("python3", String.Format(Arguments, Port)) With {.UseShellExecute = False})
        Dim Clock As Stopwatch = Stopwatch.StartNew()
        Do Until Listening()
            If Clock.Elapsed > TimeSpan.FromSeconds(10) Then Throw New TimeoutException("The service did not start: python3 " & Arguments)
            Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>
    ''' A loopback port nothing listens on.
    ''' </summary>
    Public Shared Function FreePort() As Integer
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        FreePort = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
    End Function

    Private Function Listening() As Boolean
        Try
            Using Client As New TcpClient("127.0.0.1", Port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Kill()
        Process.WaitForExit()
    End Sub

End Class

''' <summary>
''' The SQL Server stand-in with a database folder of its own.
''' </summary>
Public Class SqlStandIn
    Inherits Service

    Public Const User As String = "launcher"
    Public Const Password As String = "Secret#1"
    Public Const Database As String = "Launch"

    Public Sub New()
        MyBase.New("""" & Path.Combine(Repository, "stubs", "SqlServer", "sqlserver.py") & """ --port {0} --user " & User &
                   " --password " & Password & " --data """ & TemporaryFolder() & """")
    End Sub

    Public ReadOnly Property Server As String
        Get
            Return "127.0.0.1," & Port
        End Get
    End Property

    ''' <summary>
    ''' Stores the settings the Connect dialog stores for this stand-in.
    ''' </summary>
    Public Sub UseIt()
        SetKey("server", Server)
        SetKey("Database", Database)
        SetKey("User", User)
        SetKey("Password", GetEncrypted(Password))
    End Sub

    ''' <summary>
    ''' Runs SQL on the stand-in's database over a connection of the test's own.
    ''' </summary>
    Public Sub Execute(Sql As String, ParamArray Values() As Object)
        Using Connection As New SqlConnection("Data Source=" & Server & ";Initial Catalog=" & Database & ";User ID=" & User & ";Password=" & Password)
            Connection.Open()
            Dim Command As New SqlCommand(Sql, Connection)
            For Index As Integer = 0 To Values.Length - 1
                Command.Parameters.AddWithValue("@p" & Index, Values(Index))
            Next
            Command.ExecuteNonQuery()
        End Using
    End Sub

End Class

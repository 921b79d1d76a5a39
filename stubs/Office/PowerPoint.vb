' Stand-in for Microsoft PowerPoint and its interop assembly (Microsoft.Office.Interop.PowerPoint):
' only the members the player kernel calls. CreateObject("PowerPoint.Application") makes an
' Application. A presentation is read from its file: a .pptx holds its slides as
' ppt/slides/slideN.xml; any other file counts as one slide. A slide show shows each slide's text in
' a full-screen window and moves on after the slide's advance time (its p:transition advTm, else
' 2 s), raising SlideShowNextSlide; after the last slide it raises SlideShowEnd, or starts again
' when LoopUntilStopped is set.
Imports System.IO
Imports System.IO.Compression
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.PowerPoint

    Public Enum PpSlideShowPointerType
        ppSlideShowPointerNone = 0
        ppSlideShowPointerArrow = 1
        ppSlideShowPointerAlwaysHidden = 3
    End Enum

    Public Enum PpSlideShowState
        ppSlideShowRunning = 1
        ppSlideShowPaused = 2
        ppSlideShowDone = 5
    End Enum

    Public Enum MsoAnimEffect
        msoAnimEffectMediaPlay = 83
    End Enum

    Public Enum MsoAnimTriggerType
        msoAnimTriggerOnPageClick = 1
        msoAnimTriggerWithPrevious = 2
    End Enum

    ''' <summary>
    ''' A 1-based list, as PowerPoint's collections are.
    ''' </summary>
    Public Class Collection(Of T)
        Friend ReadOnly List As New List(Of T)

        Public ReadOnly Property Count() As Integer
            Get
                SyncLock List
                    Return List.Count
                End SyncLock
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As T
            Get
                SyncLock List
                    ' An index outside 1 to Count throws ArgumentOutOfRangeException here, where
                    ' PowerPoint raises a COM error.
                    Return List(Index - 1)
                End SyncLock
            End Get
        End Property

        Friend Sub Add(ByVal value As T)
            SyncLock List
                List.Add(value)
            End SyncLock
        End Sub

        Friend Sub Remove(ByVal value As T)
            SyncLock List
                List.Remove(value)
            End SyncLock
        End Sub

        Friend Function ToArray() As T()
            SyncLock List
                Return List.ToArray
            End SyncLock
        End Function
    End Class

    <System.Runtime.InteropServices.ProgId("PowerPoint.Application")> _
    Public Class Application
        Public Event SlideShowEnd(ByVal Pres As Presentation)
        Public Event SlideShowNextSlide(ByVal Wn As SlideShowWindow)

        Public ReadOnly Presentations As New Presentations(Me)
        Public ReadOnly SlideShowWindows As New SlideShowWindows

        ''' <summary>
        ''' Ends PowerPoint: its slide shows stop and its presentations close, without events.
        ''' </summary>
        Public Sub Quit()
            For Each w As SlideShowWindow In SlideShowWindows.ToArray
                w.End(False)
            Next
            Presentations.List.Clear()
        End Sub

        Friend Sub OnSlideShowNextSlide(ByVal Wn As SlideShowWindow)
            RaiseEvent SlideShowNextSlide(Wn)
        End Sub

        Friend Sub OnSlideShowEnd(ByVal Pres As Presentation)
            RaiseEvent SlideShowEnd(Pres)
        End Sub
    End Class

    Public Class Presentations
        Inherits Collection(Of Presentation)
        Private ReadOnly _application As Application

        Friend Sub New(ByVal Application As Application)
            _application = Application
        End Sub

        ''' <summary>
        ''' ReadOnly, Untitled and WithWindow are ignored here, so no window opens and the
        ''' presentation is never read-only, whereas PowerPoint honours all three; a missing file
        ''' throws FileNotFoundException, where PowerPoint raises a COM error.
        ''' </summary>
        Public Function Open(ByVal FileName As String, Optional ByVal [ReadOnly] As MsoTriState = MsoTriState.msoFalse, Optional ByVal Untitled As MsoTriState = MsoTriState.msoFalse, Optional ByVal WithWindow As MsoTriState = MsoTriState.msoTrue) As Presentation
            If Not File.Exists(FileName) Then Throw New FileNotFoundException("PowerPoint could not open the file.", FileName)
            Dim p As New Presentation(_application, Path.GetFullPath(FileName))
            Add(p)
            Return p
        End Function
    End Class

    Public Class Presentation
        Friend ReadOnly Application As Application
        Public ReadOnly FullName As String
        Public Saved As MsoTriState = MsoTriState.msoTrue
        Public ReadOnly Slides As New Slides
        Public ReadOnly SlideShowSettings As SlideShowSettings
        Public ReadOnly Tags As New Tags
        ''' <summary>
        ''' Always msoFalse in this stub, whatever the file holds; PowerPoint reports whether the
        ''' presentation actually has a title master.
        ''' </summary>
        Public ReadOnly HasTitleMaster As MsoTriState = MsoTriState.msoFalse
        Public ReadOnly TitleMaster As New Master
        Public ReadOnly PageSetup As New PageSetup

        Friend Sub New(ByVal Application As Application, ByVal FileName As String)
            Me.Application = Application
            FullName = FileName
            SlideShowSettings = New SlideShowSettings(Me)
            If Not Regex.IsMatch(FileName, "\.(pptx|ppsx|pptm|ppsm)$", RegexOptions.IgnoreCase) Then
                Slides.Add(New Slide(Path.GetFileName(FileName), 2000, False))
                Return
            End If
            Dim a As XNamespace = "http://schemas.openxmlformats.org/drawingml/2006/main"
            Dim p As XNamespace = "http://schemas.openxmlformats.org/presentationml/2006/main"
            Using zip As New ZipArchive(File.OpenRead(FileName))
                Dim entries = From e In zip.Entries Let m = Regex.Match(e.FullName, "^ppt/slides/slide(\d+)\.xml$") Where m.Success Order By CInt(m.Groups(1).Value) Select e
                For Each entry As ZipArchiveEntry In entries
                    Dim x As XDocument
                    Using s As Stream = entry.Open
                        x = XDocument.Load(s)
                    End Using
                    Dim advance As XAttribute = x.Descendants(p + "transition").Attributes("advTm").FirstOrDefault
                    Slides.Add(New Slide(String.Join(" ", x.Descendants(a + "t").Select(Function(t) t.Value)), If(advance Is Nothing, 2000, CInt(advance.Value)), CStr(x.Root.Attribute("show")) = "0"))
                Next
            End Using
        End Sub

        Public Sub Close()
            For Each w As SlideShowWindow In Application.SlideShowWindows.ToArray
                If w.Presentation Is Me Then w.End(True)
            Next
            Application.Presentations.Remove(Me)
        End Sub
    End Class

    Public Class Slides
        Inherits Collection(Of Slide)
    End Class

    Public Class Slide
        ''' <summary>
        ''' Always starts empty, since the slide's shapes are not read from the file; in PowerPoint
        ''' this lists every shape on the slide.
        ''' </summary>
        Public ReadOnly Shapes As New Shapes
        Public ReadOnly SlideShowTransition As New SlideShowTransition
        Public ReadOnly TimeLine As New TimeLine
        Friend ReadOnly Text As String
        Friend ReadOnly AdvanceTime As Integer

        Friend Sub New(ByVal Text As String, ByVal AdvanceTime As Integer, ByVal Hidden As Boolean)
            Me.Text = Text
            Me.AdvanceTime = AdvanceTime
            SlideShowTransition.Hidden = If(Hidden, MsoTriState.msoTrue, MsoTriState.msoFalse)
        End Sub
    End Class

    Public Class SlideShowTransition
        Public Hidden As MsoTriState = MsoTriState.msoFalse
    End Class

    Public Class Master
        Public ReadOnly Shapes As New Shapes
    End Class

    Public Class PageSetup
        ''' <summary>
        ''' Fixed at 720 points in this stub for every file; PowerPoint gives the presentation's own
        ''' slide width.
        ''' </summary>
        Public SlideWidth As Single = 720
    End Class

    Public Class Shapes
        Inherits Collection(Of Shape)

        Public Function AddMediaObject(ByVal FileName As String, Optional ByVal Left As Single = 0, Optional ByVal Top As Single = 0, Optional ByVal Width As Single = -1, Optional ByVal Height As Single = -1) As Shape
            Dim sh As New Shape(Me) With {.Type = MsoShapeType.msoMedia, .Left = Left, .Top = Top, .Width = Width, .Height = Height}
            sh.LinkFormat.SourceFullName = FileName
            Add(sh)
            Return sh
        End Function
    End Class

    Public Class Shape
        Private ReadOnly _shapes As Shapes
        Public Type As MsoShapeType
        Public ReadOnly LinkFormat As New LinkFormat
        Public Left, Top, Width, Height As Single

        Friend Sub New(ByVal Shapes As Shapes)
            _shapes = Shapes
        End Sub

        Public Sub Delete()
            _shapes.Remove(Me)
        End Sub
    End Class

    Public Class LinkFormat
        Public SourceFullName As String = ""
    End Class

    Public Class TimeLine
        Public ReadOnly MainSequence As New Sequence
    End Class

    Public Class Sequence
        Inherits Collection(Of Effect)

        ''' <summary>
        ''' Level, trigger and Index are ignored and the effect always goes at the end of the
        ''' sequence, while PowerPoint uses them for the effect's trigger and place in the sequence.
        ''' </summary>
        Public Function AddEffect(ByVal Shape As Shape, ByVal effectId As MsoAnimEffect, Optional ByVal Level As Integer = 0, Optional ByVal trigger As MsoAnimTriggerType = MsoAnimTriggerType.msoAnimTriggerOnPageClick, Optional ByVal Index As Integer = -1) As Effect
            Dim e As New Effect With {.Shape = Shape, .EffectType = effectId}
            Add(e)
            Return e
        End Function
    End Class

    Public Class Effect
        Public Shape As Shape
        Public EffectType As MsoAnimEffect
    End Class

    ''' <summary>
    ''' Names are kept in capitals, as PowerPoint does.
    ''' </summary>
    Public Class Tags
        Private ReadOnly _tags As New List(Of KeyValuePair(Of String, String))

        Public ReadOnly Property Count() As Integer
            Get
                Return _tags.Count
            End Get
        End Property

        Public ReadOnly Property Name(ByVal Index As Integer) As String
            Get
                Return _tags(Index - 1).Key
            End Get
        End Property

        Public ReadOnly Property Value(ByVal Index As Integer) As String
            Get
                Return _tags(Index - 1).Value
            End Get
        End Property

        Public Sub Add(ByVal Name As String, ByVal Value As String)
            Delete(Name)
            _tags.Add(New KeyValuePair(Of String, String)(Name.ToUpper, Value))
        End Sub

        Public Sub Delete(ByVal Name As String)
            _tags.RemoveAll(Function(t) t.Key = Name.ToUpper)
        End Sub
    End Class

    Public Class SlideShowSettings
        Private ReadOnly _presentation As Presentation
        Public LoopUntilStopped As MsoTriState = MsoTriState.msoFalse

        Friend Sub New(ByVal Presentation As Presentation)
            _presentation = Presentation
        End Sub

        Public Function Run() As SlideShowWindow
            Dim w As New SlideShowWindow(_presentation)
            _presentation.Application.SlideShowWindows.Add(w)
            w.Start()
            Return w
        End Function
    End Class

    Public Class SlideShowWindows
        Inherits Collection(Of SlideShowWindow)
    End Class

    Public Class SlideShowWindow
        Public ReadOnly Presentation As Presentation
        Public ReadOnly View As SlideShowView
        Private _timer As Threading.Timer
        Private _form As Form
        Private _ended As Boolean

        Friend Sub New(ByVal Presentation As Presentation)
            Me.Presentation = Presentation
            View = New SlideShowView(Me)
        End Sub

        ''' <summary>
        ''' PowerPoint's window thread: every show's window runs on it, as in PowerPoint's own
        ''' process.
        ''' </summary>
        Private Shared _windowThread As Control

        Private Shared Function WindowThread() As Control
            SyncLock GetType(SlideShowWindow)
                If _windowThread Is Nothing Then
                    Dim ready As New ManualResetEvent(False)
                    Dim ui As New Thread(Sub()
                                             _windowThread = New Control
                                             Dim handle As IntPtr = _windowThread.Handle
                                             ready.Set()
                                             System.Windows.Forms.Application.Run()
                                         End Sub) With {.IsBackground = True}
                    ui.Start()
                    ready.WaitOne()
                End If
                Return _windowThread
            End SyncLock
        End Function

        ''' <summary>
        ''' The show's window is an ordinary window, shown on PowerPoint's window thread; the first
        ''' slide follows at once.
        ''' </summary>
        Friend Sub Start()
            WindowThread.Invoke(New MethodInvoker(Sub()
                                                      _form = New Form With {.FormBorderStyle = FormBorderStyle.None, .StartPosition = FormStartPosition.Manual, .Bounds = Screen.PrimaryScreen.Bounds, .BackColor = Drawing.Color.Black, .Text = Path.GetFileName(Presentation.FullName)}
                                                      _form.Controls.Add(New Label With {.Dock = DockStyle.Fill, .ForeColor = Drawing.Color.White, .Font = New Drawing.Font(Drawing.FontFamily.GenericSansSerif, 28), .TextAlign = Drawing.ContentAlignment.MiddleCenter})
                                                      _form.Show()
                                                  End Sub))
            View.Started = Now
            _timer = New Threading.Timer(AddressOf ShowNext)
            _timer.Change(0, Timeout.Infinite)
        End Sub

        Private Sub ShowNext(ByVal state As Object)
            Dim visible As List(Of Integer) = Enumerable.Range(1, Presentation.Slides.Count).Where(Function(i) Presentation.Slides(i).SlideShowTransition.Hidden = MsoTriState.msoFalse).ToList
            Dim position As Integer = visible.FirstOrDefault(Function(i) i > View.CurrentShowPosition)
            If position = 0 Then
                If Presentation.SlideShowSettings.LoopUntilStopped = MsoTriState.msoFalse OrElse visible.Count = 0 Then
                    [End](True)
                    Return
                End If
                position = visible(0)
            End If
            SyncLock Me
                If _ended Then Return
                View.CurrentShowPosition = position
                OnForm(Sub() _form.Controls(0).Text = Presentation.Slides(position).Text & vbCrLf & vbCrLf & position & " / " & Presentation.Slides.Count)
                _timer.Change(Presentation.Slides(position).AdvanceTime, Timeout.Infinite)
            End SyncLock
            Presentation.Application.OnSlideShowNextSlide(Me)
        End Sub

        Friend Sub [End](ByVal RaiseEnd As Boolean)
            SyncLock Me
                If _ended Then Return
                _ended = True
                _timer.Dispose()
                View.State = PpSlideShowState.ppSlideShowDone
            End SyncLock
            Presentation.Application.SlideShowWindows.Remove(Me)
            OnForm(AddressOf _form.Dispose)
            If RaiseEnd Then Presentation.Application.OnSlideShowEnd(Presentation)
        End Sub

        Private Sub OnForm(ByVal action As MethodInvoker)
            If _form IsNot Nothing AndAlso _form.IsHandleCreated Then _form.BeginInvoke(action)
        End Sub

        Public Sub Activate()
            If _form IsNot Nothing AndAlso _form.IsHandleCreated Then _form.Invoke(New MethodInvoker(AddressOf _form.Activate))
        End Sub

        Public Property Left() As Single
            Get
                Return _form.Left
            End Get
            Set(ByVal value As Single)
                ' The new value is posted to the window's thread and applied later, so reading the
                ' property straight afterwards can still give the old value; in PowerPoint the
                ' change holds once the call returns.
                OnForm(Sub() _form.Left = CInt(value))
            End Set
        End Property

        Public Property Top() As Single
            Get
                Return _form.Top
            End Get
            Set(ByVal value As Single)
                OnForm(Sub() _form.Top = CInt(value))
            End Set
        End Property

        Public Property Width() As Single
            Get
                Return _form.Width
            End Get
            Set(ByVal value As Single)
                OnForm(Sub() _form.Width = CInt(value))
            End Set
        End Property

        Public Property Height() As Single
            Get
                Return _form.Height
            End Get
            Set(ByVal value As Single)
                OnForm(Sub() _form.Height = CInt(value))
            End Set
        End Property
    End Class

    Public Class SlideShowView
        Private ReadOnly _window As SlideShowWindow
        Public CurrentShowPosition As Integer
        ''' <summary>
        ''' Setting this changes nothing in this stub; in PowerPoint it shows or hides the pointer
        ''' during the show.
        ''' </summary>
        Public PointerType As PpSlideShowPointerType = PpSlideShowPointerType.ppSlideShowPointerArrow
        ''' <summary>
        ''' Setting this to ppSlideShowPaused does not stop the advance timer here, so slides keep
        ''' moving on; in PowerPoint that setting pauses the show.
        ''' </summary>
        Public State As PpSlideShowState = PpSlideShowState.ppSlideShowRunning
        Friend Started As Date

        Friend Sub New(ByVal Window As SlideShowWindow)
            _window = Window
        End Sub

        ''' <summary>
        ''' Seconds since the show started.
        ''' </summary>
        Public ReadOnly Property PresentationElapsedTime() As Single
            Get
                Return CSng((Now - Started).TotalSeconds)
            End Get
        End Property

        Public Sub [Exit]()
            _window.End(True)
        End Sub
    End Class
End Namespace

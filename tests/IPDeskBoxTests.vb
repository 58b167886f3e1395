Imports System.Diagnostics
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports Xunit

' Runs under the README's test command: a network namespace of its own whose lo carries 127.0.0.1,
' 198.51.100.7, 192.0.2.10, 203.0.113.5, 169.254.9.9 and 198.18.172.1, in that order.
Public Class IPDeskBoxTests

    Private Shared ReadOnly Shown As String() = {"198.51.100.7", "203.0.113.5"}
    ''' <summary>
    ''' Reflection has to reach the form's private controls and the protected On* handlers, so
    ''' lookups include non-public instance members.
    ''' </summary>
    Private Const AnyMember As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>
    ''' Tries a property first and falls back to a field of the same name; if neither exists,
    ''' GetField returns Nothing and the call throws, which fails the test.
    ''' </summary>
    Private Shared Function Member(ByVal target As Object, ByVal name As String) As Object
        Dim p = target.GetType().GetProperty(name, AnyMember)
        If p IsNot Nothing Then Return p.GetValue(target, Nothing)
        Return target.GetType().GetField(name, AnyMember).GetValue(target)
    End Function

    ''' <summary>
    ''' Calls a protected handler such as OnClick or OnTick directly, so the control raises its
    ''' event without real input or window focus.
    ''' </summary>
    Private Shared Sub Raise(ByVal target As Object, ByVal handler As String, ByVal e As EventArgs)
        target.GetType().GetMethod(handler, AnyMember).Invoke(target, New Object() {e})
    End Sub

    Private Shared Function Boxes(ByVal form As IPDeskBox) As TextBox()
        Return Member(form, "FLASH")
    End Function

    ''' <summary>
    ''' Slots may be Nothing or hidden, so only visible boxes count, and their texts keep array
    ''' order for the comparison with Shown.
    ''' </summary>
    Private Shared Function VisibleTexts(ByVal form As IPDeskBox) As String()
        Return Boxes(form).Where(Function(b) b IsNot Nothing AndAlso b.Visible).Select(Function(b) b.Text).ToArray()
    End Function

    ''' <summary>
    ''' DoEvents after Show lets Load and any queued messages run before a test reads the boxes.
    ''' </summary>
    Private Shared Function Started() As IPDeskBox
        Dim form As New IPDeskBox
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' WinForms timers fire through the message queue, so the loop keeps pumping it on this thread
    ''' rather than just sleeping; Pump(2500) makes about 250 passes.
    ''' </summary>
    Private Shared Sub Pump(ByVal milliseconds As Integer)
        Dim watch = Stopwatch.StartNew()
        Do While watch.ElapsedMilliseconds < milliseconds
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Starts the command without the shell and fails the test on any nonzero exit code, such as a
    ''' refused ip addr add.
    ''' </summary>
    Private Shared Sub Run(ByVal file As String, ByVal args As String)
        Using p = Process.Start(New ProcessStartInfo(file, args) With {.UseShellExecute = False})
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
        End Using
    End Sub

    ' Mono tries a URL as a path under the working directory first: a script there stands for the
    ' browser and counts the times it is asked for https://www.sylator.com.
    Private Shared Function TimesLinkOpened(ByVal action As Action) As Integer
        ' A fresh random directory keeps each call's marker apart, so the count starts from zero.
        Dim dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim marker = Path.Combine(dir, "opened")
        Dim script = Path.Combine(dir, "https:/www.sylator.com")
        Directory.CreateDirectory(Path.GetDirectoryName(script))
        ' Each launch appends one line to the marker, so its line count is the number of launches.
        File.WriteAllText(script, "#!/bin/sh" & vbLf & "echo >> '" & marker & "'" & vbLf)
        Run("chmod", "+x " & script)
        Dim before = Environment.CurrentDirectory
        ' The directory is changed only around the action and restored in Finally even if the
        ' action throws.
        Environment.CurrentDirectory = dir
        Try
            action()
        Finally
            Environment.CurrentDirectory = before
        End Try
        ' The launch does not block the test, so it waits up to five seconds for the marker and
        ' returns 0 if none appears.
        Dim watch = Stopwatch.StartNew()
        Do Until File.Exists(marker) OrElse watch.ElapsedMilliseconds > 5000
            Threading.Thread.Sleep(50)
        Loop
        Return If(File.Exists(marker), File.ReadAllLines(marker).Length, 0)
    End Function

    <Fact>
    Public Sub StartShowsTheStripAtTheTopRight()
        Dim main = GetType(IPDeskBox).Assembly.GetType("WindowsApplication1.My.MyApplication").GetMethod("Main", BindingFlags.Static Or BindingFlags.NonPublic)
        ' Main runs its own message loop on a second thread, so this thread must use Invoke to
        ' read or close the form.
        Dim app As New Threading.Thread(Sub() main.Invoke(Nothing, New Object() {New String() {}}))
        app.Start()
        Dim watch = Stopwatch.StartNew()
        Do While Application.OpenForms.Count = 0 AndAlso watch.ElapsedMilliseconds < 10000
            Threading.Thread.Sleep(50)
        Loop
        Dim form = Application.OpenForms(0)
        ' Reads all four values on the form's thread in one Invoke, packed so one Equal compares
        ' them.
        Dim seen = form.Invoke(Function() New Object() {form.Visible, form.FormBorderStyle, form.Width, form.Location})
        form.Invoke(Sub() form.Close())
        ' Closing the form ends Main's loop, and Join returning within ten seconds shows that it
        ' did.
        Assert.True(app.Join(10000))
        Assert.IsType(Of IPDeskBox)(form)
        ' The strip is 95 wide at X = working width − 95 and Y = 1, so a 1920-pixel working area
        ' gives X = 1825.
        Assert.Equal(New Object() {True, FormBorderStyle.None, 95, New Point(Screen.PrimaryScreen.WorkingArea.Width - 95, 1)}, seen)
    End Sub

    <Fact>
    Public Sub LoadShowsTheAddressesThatPassTheFilter()
        Using form As IPDeskBox = Started()
            Assert.Equal(Shown, VisibleTexts(form))
            Assert.True(Boxes(form)(0).ReadOnly)
            ' 63 is two rows of 21 plus 21 more, so height grows by 21 per shown address.
            Assert.Equal(2 * 21 + 21, form.Height)
        End Using
    End Sub

    <Fact>
    Public Sub RefreshFollowsAddedAndRemovedAddresses()
        Using form As IPDeskBox = Started()
            Assert.Equal(Shown, VisibleTexts(form))
            Try
                Run("ip", "addr add 203.0.113.9/32 dev lo")
                ' The pump lets the refresh timer tick on this thread, so the new address can
                ' appear before the check.
                Pump(2500)
                Assert.Equal(New String() {"198.51.100.7", "203.0.113.5", "203.0.113.9"}, VisibleTexts(form))
                Assert.Equal(3 * 21 + 21, form.Height)
            Finally
                ' Removal sits in Finally so the namespace's addresses are restored even when an
                ' assertion fails.
                Run("ip", "addr del 203.0.113.9/32 dev lo")
            End Try
            Pump(2500)
            Assert.Equal(Shown, VisibleTexts(form))
            Assert.Equal(2 * 21 + 21, form.Height)
        End Using
    End Sub

    <Fact>
    Public Sub HoverShowsTheButtonsUntilTheFifthTick()
        Using form As IPDeskBox = Started()
            Dim link As Button = Member(form, "BtnLink")
            Dim move As Button = Member(form, "BtnMove")
            Dim timer As Timer = Member(form, "TrmLink")
            ' The second round checks that a new hover starts the tick count afresh.
            For hover As Integer = 1 To 2
                Raise(Boxes(form)(0), "OnMouseHover", EventArgs.Empty)
                For tick As Integer = 1 To 4
                    ' Ticks are raised by hand, so the real interval plays no part; four must
                    ' leave both buttons shown.
                    Raise(timer, "OnTick", EventArgs.Empty)
                Next
                Assert.True(link.Visible AndAlso move.Visible, "hidden before the fifth tick of hover " & hover)
                Raise(timer, "OnTick", EventArgs.Empty)
                Assert.False(link.Visible OrElse move.Visible OrElse timer.Enabled)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub MoveDragsWithTheLeftButtonOnly()
        Using form As IPDeskBox = Started()
            Dim move As Button = Member(form, "BtnMove")
            Dim start As Point = form.Location
            Raise(move, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 10, 5, 0))
            ' Down at (10,5) and a move to (15,8) is a shift of (5,3) that the location must
            ' follow.
            Raise(move, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 15, 8, 0))
            Raise(move, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 15, 8, 0))
            Assert.Equal(New Point(start.X + 5, start.Y + 3), form.Location)
            ' With the right button, neither down nor move may shift the form from where the left
            ' drag left it.
            Raise(move, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 10, 5, 0))
            Raise(move, "OnMouseMove", New MouseEventArgs(MouseButtons.Right, 0, 40, 40, 0))
            Assert.Equal(New Point(start.X + 5, start.Y + 3), form.Location)
        End Using
    End Sub

    <Fact>
    Public Sub LinkOpensTheHelpPage()
        Using form As IPDeskBox = Started()
            Assert.Equal(1, TimesLinkOpened(Sub() Raise(Member(form, "BtnLink"), "OnClick", EventArgs.Empty)))
        End Using
    End Sub

    <Fact>
    Public Sub ClickingAnAddressOpensTheHelpPageWithLinkHidden()
        Using form As IPDeskBox = Started()
            ' BtnLink is hidden right after start, yet the address click must still open the page
            ' once.
            Assert.False(CType(Member(form, "BtnLink"), Button).Visible)
            Assert.Equal(1, TimesLinkOpened(Sub() Raise(Boxes(form)(0), "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))))
        End Using
    End Sub

    <Fact>
    Public Sub LeavingAnAddressTurnsTheRefreshOn()
        Using form As IPDeskBox = Started()
            Dim timer As Timer = Member(form, "TrmIP")
            ' Disabled first so that only the leave handler can have switched it back on.
            timer.Enabled = False
            Raise(Boxes(form)(0), "OnMouseLeave", EventArgs.Empty)
            Assert.True(timer.Enabled)
        End Using
    End Sub

End Class

Imports System.Net

Partial Public Class IPDeskBox

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Pool of boxes shared by Load and the refresh timer; only indexes 0 to 14 are created and
    ''' used.
    ''' </summary>
    Dim FLASH(15) As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Counts TrmLink ticks since the buttons were shown and goes back to zero when they hide.
    ''' </summary>
    Dim Flashcount As Integer
    ''' <summary>
    ''' Set while the left button is held on BtnMove; MouseMove drags the form only while it is
    ''' True.
    ''' </summary>
    Dim Flag_Click_Form As Boolean = False
    ''' <summary>
    ''' Pointer position inside BtnMove at press time, the reference point for dragging.
    ''' </summary>
    Dim mm_x As Short
    Dim mm_y As Short

    Public Sub IPDeskBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim rowHeight As Integer
        Dim row As Integer
        Dim ipmark As Integer
        Dim addresses As System.Net.IPAddress()
        Dim address As System.Net.IPAddress
        Me.Width = 95
        rowHeight = 21

        ' An empty host name makes DNS return the local machine's own addresses.
        addresses = Dns.GetHostAddresses(String.Empty)
        For row = 0 To 14 Step 1
            FLASH(row) = New System.Windows.Forms.TextBox
            ' Row 0 starts one row down at y=21, leaving the top row free; row 2 sits at y=63.
            FLASH(row).Location = New System.Drawing.Point(2, (row + 1) * rowHeight)
            FLASH(row).Size = New System.Drawing.Size(90, 200)
            FLASH(row).Visible = False
            FLASH(row).Text = String.Empty
            FLASH(row).TextAlign = HorizontalAlignment.Center
            FLASH(row).ReadOnly = True
            Me.Controls.Add(FLASH(row))
            FLASH(row).Enabled = True
            FLASH(row).ForeColor = Color.Black
            FLASH(row).BackColor = Color.LightGray
            FLASH(row).TabStop = False
            ' Handlers are attached once here, so the refresh timer only has to change text and
            ' visibility.
            AddHandler FLASH(row).MouseHover, AddressOf Me.ON_TrmLink
            AddHandler FLASH(row).MouseLeave, AddressOf Me.ON_TrmIP
            AddHandler FLASH(row).MouseClick, AddressOf Me.Start_IEhelp
        Next


        For Each address In addresses
            ' The empty Then branch skips matching addresses; every other address fills the next
            ' free box in order.
            If address.ToString.Contains("::") Or address.ToString.StartsWith("127.0.0.1") Or address.ToString.StartsWith("169.254") Or address.ToString.StartsWith("192.") Or address.ToString = String.Empty Or address.ToString.Contains("172.") Then
            Else
                FLASH(ipmark).Text = address.ToString
                FLASH(ipmark).Visible = True
                ipmark = ipmark + 1
            End If
        Next

        ' The extra row covers the free top row; two addresses give 2*21+21=63.
        Me.Height = (ipmark * rowHeight) + rowHeight
        ' Aligns the right edge with the working area, one pixel below the top.
        Me.Location = New System.Drawing.Point(Screen.PrimaryScreen.WorkingArea.Width - Me.Width, 1)
        Me.TrmIP.Enabled = True
    End Sub

    Private Sub TrmIP_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrmIP.Tick
        Dim LcIP As Integer
        Dim addresses As System.Net.IPAddress()
        Dim address As System.Net.IPAddress
        addresses = Dns.GetHostAddresses(String.Empty)
        For LcIP = 0 To 14 Step 1
            ' Clearing every box first keeps old addresses from staying in boxes that this pass
            ' does not fill.
            FLASH(LcIP).Text = String.Empty
        Next

        LcIP = 0

        For Each address In addresses
            If address.ToString.Contains("::") Or address.ToString.StartsWith("127.0.0.1") Or address.ToString.StartsWith("169.254") Or address.ToString.StartsWith("192.") Or address.ToString = String.Empty Or address.ToString.Contains("172.") Then
            Else
                FLASH(LcIP).Text = address.ToString
                FLASH(LcIP).Visible = True
                LcIP = LcIP + 1
            End If
        Next

        For row As Integer = LcIP To 14 Step 1
            ' Hides boxes left over from an earlier pass that found more addresses.
            FLASH(row).Visible = False
        Next

        Me.Height = (LcIP * 21) + 21
    End Sub

    Private Sub ON_TrmLink()
        BtnLink.Visible = True
        BtnMove.Visible = True
        BtnLink.Enabled = True
        ' Flashcount is not reset here, so hovering again while the timer runs does not lengthen
        ' the display.
        Me.TrmLink.Enabled = True
    End Sub

    Private Sub TrmLink_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrmLink.Tick
        Flashcount = Flashcount + 1
        If Flashcount = 5 Then
            BtnLink.Visible = False
            BtnMove.Visible = False
            Flashcount = 0
            Me.TrmLink.Enabled = False
        End If
    End Sub

    Private Sub BtnMove_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BtnMove.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Flag_Click_Form = True
            mm_x = CShort(e.X)
            mm_y = CShort(e.Y)
        End If
    End Sub

    Private Sub BtnMove_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BtnMove.MouseMove
        Dim po As System.Drawing.Point
        If Flag_Click_Form Then
            ' Moves the form by the pointer's offset from the press point; pressing at (10,5) and
            ' moving to (14,5) shifts it 4 px right.
            po.X = Me.Location.X + (e.X - mm_x)
            po.Y = Me.Location.Y + (e.Y - mm_y)
            Me.Location = po
        End If
    End Sub

    Private Sub BtnMove_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BtnMove.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Flag_Click_Form = False
        End If
    End Sub

    Private Sub Start_IEhelp()
        ' Reuses the BtnLink handler so a click on a box and a click on the button act the same.
        Call BtnLink_Click(Me, System.EventArgs.Empty)
    End Sub

    Private Sub ON_TrmIP()
        ' Called when the pointer leaves a box, this enables the refresh timer.
        Me.TrmIP.Enabled = True
    End Sub

    Private Sub BtnLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnLink.Click
        Call System.Diagnostics.Process.Start("https://www.sylator.com")
    End Sub
End Class

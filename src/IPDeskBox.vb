Imports System.Net

Partial Public Class IPDeskBox

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    Dim FLASH(15) As System.Windows.Forms.TextBox
    Dim Flashcount As Integer
    Dim Flag_Click_Form As Boolean = False
    Dim mm_x As Short
    Dim mm_y As Short

    Public Sub IPDeskBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim xx As Integer
        Dim yy As Integer
        Dim ipmark As Integer
        Dim dd As System.Net.IPAddress()
        Dim iip As System.Net.IPAddress
        Me.Width = 95
        xx = 21

        dd = Dns.GetHostAddresses(String.Empty)
        For yy = 0 To 14 Step 1
            FLASH(yy) = New System.Windows.Forms.TextBox
            ' Rows start at y=21, so box 0 sits below the 22-pixel-high Move/Link buttons at y=0.
            FLASH(yy).Location = New System.Drawing.Point(2, (yy + 1) * 21)
            FLASH(yy).Size = New System.Drawing.Size(90, 200)
            FLASH(yy).Visible = False
            FLASH(yy).Text = String.Empty
            FLASH(yy).TextAlign = HorizontalAlignment.Center
            FLASH(yy).ReadOnly = True
            Me.Controls.Add(FLASH(yy))
            FLASH(yy).Enabled = True
            FLASH(yy).ForeColor = Color.Black
            FLASH(yy).BackColor = Color.LightGray
            FLASH(yy).TabStop = False
            AddHandler FLASH(yy).MouseHover, AddressOf Me.ON_TrmLink
            AddHandler FLASH(yy).MouseLeave, AddressOf Me.ON_TrmIP
            AddHandler FLASH(yy).MouseClick, AddressOf Me.Start_IEhelp
        Next


        For Each iip In dd
            ' Hides addresses whose text contains "::", loopback, link-local, anything starting
            ' "192." and anything containing "172."; the rest fill boxes from index 0 in DNS
            ' order.
            If iip.ToString.Contains("::") Or iip.ToString.StartsWith("127.0.0.1") Or iip.ToString.StartsWith("169.254") Or iip.ToString.StartsWith("192.") Or iip.ToString = String.Empty Or iip.ToString.Contains("172.") Then
            Else
                FLASH(ipmark).Text = iip.ToString
                FLASH(ipmark).Visible = True
                ipmark = ipmark + 1
            End If
        Next

        ' One 21-pixel row per shown address plus the button row: three addresses give 3*21+21 =
        ' 84.
        Me.Height = (ipmark * xx) + xx
        Me.Location = New System.Drawing.Point(Screen.PrimaryScreen.WorkingArea.Width - Me.Width, 1)
        ' The refresh timer starts only after all fifteen boxes exist, because each tick touches
        ' indices 0 to 14.
        Me.TrmIP.Enabled = True
    End Sub

    Private Sub TrmIP_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrmIP.Tick
        Dim LcIP As Integer
        Dim dd As System.Net.IPAddress()
        Dim iip As System.Net.IPAddress
        dd = Dns.GetHostAddresses(String.Empty)
        ' Clears every box first, so an address that disappeared since the last tick does not
        ' linger.
        For LcIP = 0 To 14 Step 1
            FLASH(LcIP).Text = String.Empty
        Next

        LcIP = 0

        For Each iip In dd
            If iip.ToString.Contains("::") Or iip.ToString.StartsWith("127.0.0.1") Or iip.ToString.StartsWith("169.254") Or iip.ToString.StartsWith("192.") Or iip.ToString = String.Empty Or iip.ToString.Contains("172.") Then
            Else
                FLASH(LcIP).Text = iip.ToString
                FLASH(LcIP).Visible = True
                LcIP = LcIP + 1
            End If
        Next

        ' Boxes not refilled this tick are hidden, so the strip shrinks with the height below.
        For ex As Integer = LcIP To 14 Step 1
            FLASH(ex).Visible = False
        Next

        Me.Height = (LcIP * 21) + 21
    End Sub

    Private Sub ON_TrmLink()
        BtnLink.Visible = True
        BtnMove.Visible = True
        BtnLink.Enabled = True
        Me.TrmLink.Enabled = True
    End Sub

    Private Sub TrmLink_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrmLink.Tick
        Flashcount = Flashcount + 1
        ' TrmLink ticks every 1000 ms, so the buttons hide about five seconds after hover; the
        ' reset lets the next hover count from zero.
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
            po = New System.Drawing.Point
            ' The grab offset stays under the cursor: grabbed at x=10, now at x=15, the form moves
            ' 5 pixels right.
            po.X = Me.Location.X + (e.X - mm_x)
            po.Y = Me.Location.Y + (e.Y - mm_y)
            Me.Location = po
            po = New System.Drawing.Point
        End If
    End Sub

    Private Sub BtnMove_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BtnMove.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Flag_Click_Form = False
        End If
    End Sub

    Private Sub Start_IEhelp()
        Call BtnLink_Click(Me, System.EventArgs.Empty)
    End Sub

    Private Sub ON_TrmIP()
        Me.TrmIP.Enabled = True
    End Sub

    Private Sub BtnLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnLink.Click
        Call System.Diagnostics.Process.Start("https://www.sylator.com")
    End Sub
End Class

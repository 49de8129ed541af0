''' <summary>
''' The three controls on one form, filled from the .mdb file and the SQL given on the command line;
''' the button shows the codes chosen.
''' </summary>
Public Class ExampleForm
    Inherits Form

    ''' <summary>
    ''' The list box, the checked list box and the radio button list sit side by side at x 10, 220
    ''' and 430, each 200 pixels square.
    ''' </summary>
    Private ReadOnly m_lst As New cctListBoxAccess With {.Location = New Point(10, 10), .Size = New Size(200, 200)}
    Private ReadOnly m_chk As New cctCheckedListBoxAccess With {.Location = New Point(220, 10), .Size = New Size(200, 200)}
    Private ReadOnly m_rbl As New cctRadioButtonListAccess With {.Location = New Point(430, 10), .Size = New Size(200, 200)}
    Private ReadOnly m_lbl As New Label With {.Location = New Point(100, 225), .AutoSize = True}

    Public Sub New(ByVal strFNM As String, ByVal strSQL As String)
        Me.Text = "cctListBoxAccess / cctCheckedListBoxAccess / cctRadioButtonListAccess"
        Me.ClientSize = New Size(640, 260)
        Dim btn As New Button With {.Text = "Codes", .Location = New Point(10, 220)}
        ' CODES and CODE are read when the button is clicked, so the label shows the selection as
        ' it is at that moment.
        AddHandler btn.Click, Sub() m_lbl.Text = "CODES " & m_lst.CODES & "   CODES " & m_chk.CODES & "   CODE " & m_rbl.CODE
        ' Because ctl is typed Object, FNM and SQL are set through late binding. Each setter
        ' reloads the control, so the rows load on the SQL set, once both values are non-blank.
        For Each ctl As Object In New Control() {m_lst, m_chk, m_rbl}
            ctl.FNM = strFNM
            ctl.SQL = strSQL
        Next
        Me.Controls.AddRange(New Control() {m_lst, m_chk, m_rbl, btn, m_lbl})
    End Sub

    <STAThread>
    Public Shared Sub Main(ByVal args() As String)
        ' The first argument is the .mdb path and must be given. The second argument, the SQL, is
        ' optional and falls back to a query on FPdev.
        Application.Run(New ExampleForm(args(0), If(args.Length > 1, args(1), "SELECT id, UserName FROM FPdev")))
    End Sub
End Class

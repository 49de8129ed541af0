Imports Xunit

''' <summary>
''' The three controls on the sample database testodbc.mdb (table FPdev: id, UserName, InstEmail),
''' read through the Access engine's stand-in in stubs/.
''' </summary>
Public Class ControlTests
    ''' <summary>
    ''' The filter keeps ids 1 to 3, which match the three names below in order.
    ''' </summary>
    Private Const SQL3 As String = "SELECT id, UserName FROM FPdev WHERE id < 4"
    Private ReadOnly m_strNames() As String = {"Michael Van Canneyt", "Florian Klaempfl", "Carl-Eric Codere"}
    Private ReadOnly m_strFNM As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "testodbc.mdb")

    Private Shared Function AllThree() As Control()
        Return {New cctListBoxAccess, New cctCheckedListBoxAccess, New cctRadioButtonListAccess}
    End Function

    ''' <summary>Sets ShowCode, FNM and SQL in that order, as a form would.</summary>
    Private Function Load(ByVal ctl As Object, ByVal strSQL As String, Optional ByVal intShowCode As Integer = -1) As Control
        ' ShowCode is set first so that the reloads triggered by FNM and SQL already use it.
        ctl.ShowCode = intShowCode
        ctl.FNM = m_strFNM
        ctl.SQL = strSQL
        Return ctl
    End Function

    ''' <summary>The texts that the control shows: its items, or its buttons.</summary>
    Private Shared Function Texts(ByVal ctl As Control) As String()
        ' CheckedListBox derives from ListBox, so both list controls take this branch; the radio
        ' list is read through its RadioButton children.
        If TypeOf ctl Is ListBox Then Return DirectCast(ctl, ListBox).Items.Cast(Of Object).Select(Function(o) o.ToString).ToArray
        Return ctl.Controls.OfType(Of RadioButton).Select(Function(b) b.Text).ToArray
    End Function

    <Fact>
    Public Sub ListBox_LoadsRowsSelectsFirstAndJoinsSelectedCodes()
        Dim lst As New cctListBoxAccess With {.SelectionMode = SelectionMode.MultiExtended}
        Load(lst, SQL3)
        Assert.Equal(m_strNames, Texts(lst))
        Assert.Equal(0, lst.SelectedIndex)
        ' After a load the first row is selected, so CODES gives "1" before the user selects
        ' anything.
        Assert.Equal("1", lst.CODES)
        ' With MultiExtended, selecting index 2 adds to index 0, and the codes join in item order.
        lst.SetSelected(2, True)
        Assert.Equal("1,3", lst.CODES)
    End Sub

    <Fact>
    Public Sub CheckedListBox_JoinsCheckedCodes()
        Dim lst As New cctCheckedListBoxAccess
        Load(lst, SQL3)
        Assert.Equal(m_strNames, Texts(lst))
        ' Nothing is checked after a load, so the joined string is empty.
        Assert.Equal("", lst.CODES)
        lst.SetItemChecked(0, True)
        lst.SetItemChecked(2, True)
        Assert.Equal("1,3", lst.CODES)
    End Sub

    <Fact>
    Public Sub RadioButtonList_OneButtonARowAndAClickChangesCode()
        Dim rbl As New cctRadioButtonListAccess
        Load(rbl, SQL3)
        Dim btns = rbl.Controls.OfType(Of RadioButton).ToArray
        Assert.Equal(m_strNames, Texts(rbl))
        Assert.True(btns(0).Checked)
        Assert.Equal("1", rbl.CODE)
        btns(2).PerformClick()
        Assert.Equal("3", rbl.CODE)
        ' A reload replaces the buttons and checks the first one again.
        rbl.ShowCode = 0
        ' A reload disposes the old buttons, so any references held to them must be fetched again.
        Assert.All(btns, Sub(b) Assert.True(b.IsDisposed))
        btns = rbl.Controls.OfType(Of RadioButton).ToArray
        ' All codes are one byte long, so padding with ShowCode 0 adds no spaces.
        Assert.Equal({"1：Michael Van Canneyt", "2：Florian Klaempfl", "3：Carl-Eric Codere"}, Texts(rbl))
        Assert.True(btns(0).Checked)
        Assert.Equal("1", rbl.CODE)
        ' A reload with no rows leaves no code of the old rows behind.
        rbl.SQL = SQL3 & " AND id > 3"
        ' Adding id > 3 to id < 4 matches no rows, and reading CODE then throws.
        Assert.Throws(Of NullReferenceException)(Function() rbl.CODE)
    End Sub

    <Fact>
    Public Sub RadioButtonList_RepeatDirectionLaysTheButtonsInOneRow()
        ' The e-mail labels are wider than a button's default width.
        Dim rbl As New cctRadioButtonListAccess With {.RepeatDirection = True, .HorizontalInterval = 5, .Width = 900}
        Load(rbl, "SELECT id, InstEmail FROM FPdev WHERE id < 4")
        Using frm As New Form
            frm.Controls.Add(rbl)
            frm.Show()
            Dim btns = rbl.Controls.OfType(Of RadioButton).ToArray
            Assert.Equal(3, btns.Length)
            For i = 1 To btns.Length - 1
                Assert.Equal(0, btns(i).Top)
                ' Each button must start at least HorizontalInterval pixels past the right edge of
                ' the previous button.
                Assert.True(btns(i).Left >= btns(i - 1).Right + 5, btns(i).Left & " < " & btns(i - 1).Right & " + 5")
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ShowCode_PadsCodesToShiftJisWidthInAllThree()
        ' UserName is the code here, so the codes differ in length (19 and 16 bytes).
        Const strSQL As String = "SELECT UserName, id FROM FPdev WHERE id < 3"
        For Each ctl As Object In AllThree()
            ' LenB counts Shift_JIS bytes: "あ" takes 2 and "A" takes 1, so the result is 3.
            Assert.Equal(3, ctl.LenB("あA"))
            ' ShowCode -1 shows only the second column, so the labels are the ids.
            Assert.Equal({"1", "2"}, Texts(Load(ctl, strSQL, -1)))
        Next
        For Each ctl In AllThree()
            ' ShowCode 0 pads to the longest code, which is 19 bytes, so the 16-byte name gets
            ' three spaces before the colon.
            Assert.Equal({"Michael Van Canneyt：1", "Florian Klaempfl   ：2"}, Texts(Load(ctl, strSQL, 0)))
        Next
        For Each ctl In AllThree()
            ' ShowCode 20 pads every code to 20 bytes, giving one space after the 19-byte name and
            ' four after the 16-byte one.
            Assert.Equal({"Michael Van Canneyt ：1", "Florian Klaempfl    ：2"}, Texts(Load(ctl, strSQL, 20)))
        Next
    End Sub

    <Fact>
    Public Sub Password_LoadsTheSameRowsInAllThree()
        For Each ctl As Object In AllThree()
            ' FNM is still blank here, so this reload runs no query; the later FNM and SQL sets
            ' connect with the password.
            ctl.PWD = "secret"
            Assert.Equal(m_strNames, Texts(Load(ctl, SQL3)))
        Next
    End Sub

    <Fact>
    Public Sub BlankFileOrSql_LeavesTheListEmptyInAllThree()
        For Each ctl As Object In AllThree()
            ' " " trims to empty, so no query runs and the list stays empty.
            Assert.Empty(Texts(Load(ctl, " ")))
            Load(ctl, SQL3)
            ' Clearing FNM reloads the control and removes the items from the previous load.
            ctl.FNM = ""
            Assert.Empty(Texts(ctl))
        Next
    End Sub

    <Fact>
    Public Sub ToolboxBitmap_GivesAnImageForAllThree()
        For Each ctl In AllThree()
            ' Single requires exactly one ToolboxBitmap attribute on each type, and GetImage must
            ' find its bitmap.
            Dim attr = ctl.GetType.GetCustomAttributes(GetType(ToolboxBitmapAttribute), False).Cast(Of ToolboxBitmapAttribute).Single
            Assert.NotNull(attr.GetImage(ctl.GetType))
        Next
    End Sub
End Class

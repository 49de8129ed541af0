' Fills a user control with radio buttons built from a query's rows: column 0 of each row is a
' code and column 1 is its label. Setting FNM, PWD, SQL or ShowCode stores the value and rebuilds
' every button at once. RepeatDirection and the two intervals only store a value, so they take
' effect only when one of those four properties is set after them. Clicking a button records its
' row index, and CODE returns the code at that index.
Imports ZenvaVex.Database

<System.Drawing.ToolboxBitmap(GetType(cctRadioButtonListAccess), "cctRadioButtonList.bmp")> Public Class cctRadioButtonListAccess
    Inherits System.Windows.Forms.UserControl

    Private m_strFNM As String = ""
    Private m_strPWD As String = ""
    Private m_strSQL As String = ""
    ''' <summary>
    ''' -1 shows only the label, 0 pads each code to the widest code's byte length, and a positive
    ''' value is used as that width.
    ''' </summary>
    Private m_intShowCode As Integer = -1
    ''' <summary>
    ''' Codes in row order; each index matches the Tag of the button built from that row.
    ''' </summary>
    Private m_strCode() As String
    Private m_intChecked As Integer = 0
    ''' <summary>
    ''' Set to the row count minus one; left unchanged when the query gives no table.
    ''' </summary>
    Private m_intControlCNT As Integer = 0
    Private m_blnRepeatDirection As Boolean = False
    Private m_intVerticalInterval As Integer = 0
    Private m_intHorizontalInterval As Integer = 0

    Private m_strReturnCode As String

    ''' <summary>
    ''' Holds only the most recently built button; each button gets its own Click handler through
    ''' AddHandler.
    ''' </summary>
    Private WithEvents rdo As RadioButton

    Public Sub New()
        InitializeComponent()
        ' The yellow background lasts until SQL is set, which resets it.
        Me.BackColor = System.Drawing.Color.LightYellow
    End Sub

    ''' <summary>
    ''' Returns Nothing when the file name or SQL is blank, so a rebuild then leaves the control
    ''' empty. A blank password selects the constructor without one.
    ''' </summary>
    Private Function mfnc_objDataTable() As DataTable
        If m_strFNM.Trim = "" Then Return Nothing
        If m_strSQL.Trim = "" Then Return Nothing

        Dim objacs As conAccess
        If m_strPWD = "" Then
            objacs = New conAccess(m_strFNM, False)
        Else
            objacs = New conAccess(m_strFNM, m_strPWD, False)
        End If

        Return objacs.gfnc_getDataTable(m_strSQL)
    End Function

    Private Sub msub_setValue()
        Me.SuspendLayout()
        ' ToArray takes a snapshot first, because disposing a control removes it from Controls
        ' while the loop runs.
        For Each ctlOld As Control In Me.Controls.OfType(Of Control).ToArray
            ctlOld.Dispose()
        Next
        m_strCode = Nothing
        m_intChecked = 0
        Dim lp As Integer
        Dim intMojisu As Integer
        Dim intTop, intLeft As Integer
        Dim iobjTable As DataTable = Me.mfnc_objDataTable
        intTop = 0
        intLeft = 0
        Dim stDispSTR As String = ""
        If Not iobjTable Is Nothing Then
            If m_intShowCode = 0 Then
                For lp = 0 To iobjTable.Rows.Count - 1
                    ' Width is counted in Shift_JIS bytes, so a full-width character counts as 2.
                    ' For codes "A1" and "B123" the width is 4.
                    If intMojisu < LenB(iobjTable.Rows(lp).Item(0).ToString.Trim) Then
                        intMojisu = LenB(iobjTable.Rows(lp).Item(0).ToString.Trim)
                    End If
                Next
            Else
                intMojisu = m_intShowCode
            End If
            For lp = 0 To iobjTable.Rows.Count - 1
                ReDim Preserve m_strCode(lp)
                m_strCode(lp) = iobjTable.Rows(lp).Item(0).ToString.Trim
                rdo = New System.Windows.Forms.RadioButton
                Me.Controls.Add(rdo)
                AddHandler rdo.Click, AddressOf btn_Click
                rdo.Tag = lp
                If m_intShowCode = -1 Then
                    stDispSTR = iobjTable.Rows(lp).Item(1).ToString.Trim
                Else
                    ' With width 4, code "A1" and label "Red" give "A1  ：Red".
                    stDispSTR = m_strCode(lp) & Space(intMojisu - LenB(m_strCode(lp))) & "：" & iobjTable.Rows(lp).Item(1).ToString.Trim
                End If
                rdo.Text = stDispSTR
                rdo.AutoSize = True
                If m_blnRepeatDirection = True Then
                    rdo.Top = 0
                    rdo.Left = intLeft
                    ' Layout is suspended, so Width is still the default; PreferredSize.Width is
                    ' this button's fitted width.
                    intLeft += rdo.PreferredSize.Width + m_intHorizontalInterval
                Else
                    rdo.Left = 0
                    rdo.Top = intTop
                    ' With Height 17 and VerticalInterval 3, the buttons sit at tops 0, 20 and 40.
                    intTop += rdo.Height + m_intVerticalInterval
                End If
                ' Checking the first row matches m_intChecked being reset to 0 above.
                If lp = 0 Then
                    rdo.Checked = True
                Else
                    rdo.Checked = False
                End If
            Next
            m_intControlCNT = iobjTable.Rows.Count - 1
        End If
        Me.ResumeLayout()

    End Sub


    Private Sub btn_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim objSender As RadioButton = DirectCast(sender, RadioButton)
        ' Tag holds the row index set during the rebuild.
        m_intChecked = CInt(objSender.Tag)
    End Sub

    ''' <summary>
    ''' Returns a byte count, not a character count, for the padding in msub_setValue.
    ''' </summary>
    Public Function LenB(ByVal stTarget As String) As Integer

        ' 指定された文字列を変換し、シフトJISコードでのバイト数を返す
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)

    End Function

    Private Function mfnc_strRET() As String
        ' Throws before any load and after one that gave no rows, since m_strCode is then Nothing.
        Return m_strCode(m_intChecked)
    End Function


    ''' <summary>
    ''' Setting FNM, PWD and SQL in turn runs the query up to three times.
    ''' </summary>
    Public WriteOnly Property FNM() As String
        Set(ByVal Value As String)
            m_strFNM = Value
            Call Me.msub_setValue()
        End Set
    End Property

    Public WriteOnly Property PWD() As String
        Set(ByVal Value As String)
            m_strPWD = Value
            Call Me.msub_setValue()
        End Set
    End Property

    Public WriteOnly Property SQL() As String
        Set(ByVal Value As String)
            m_strSQL = Value
            Call Me.msub_setValue()
            ' Setting Nothing resets BackColor to its default, so the control takes on its
            ' parent's color.
            Me.BackColor = Nothing
        End Set
    End Property

    Public WriteOnly Property ShowCode() As Integer
        Set(ByVal Value As Integer)
            m_intShowCode = Value
            Call Me.msub_setValue()
        End Set
    End Property

    Public ReadOnly Property CODE() As String
        Get
            Return Me.mfnc_strRET()
        End Get
    End Property

    ''' <summary>
    ''' Horizontal places buttons in one row, and vertical stacks them at left 0.
    ''' </summary>
    Public WriteOnly Property RepeatDirection() As Boolean
        Set(ByVal Value As Boolean)
            m_blnRepeatDirection = Value
        End Set
    End Property

    Public WriteOnly Property VerticalInterval() As Integer
        Set(ByVal Value As Integer)
            m_intVerticalInterval = Value
        End Set
    End Property

    Public WriteOnly Property HorizontalInterval() As Integer
        Set(ByVal Value As Integer)
            m_intHorizontalInterval = Value
        End Set
    End Property


End Class

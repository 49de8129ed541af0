' Fills a CheckedListBox with rows from an Access query and reports the codes of the checked rows.
' Each of the FNM, PWD, SQL and ShowCode setters stores its value and reloads the whole list at
' once. A reload clears the items and adds rows back only when both a file name and SQL text are
' set. Each row's first column is kept as its code and the second is shown as its text. CODES
' joins the codes of the checked items with commas.
Imports ZenvaVex.Database

''' <summary>
'''　データベース上のデータを項目としシステムで使用したいコントロールを用意する
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(cctCheckedListBoxAccess), "cctCheckedListBox.bmp")> _
Public Class cctCheckedListBoxAccess
    Inherits CheckedListBox

    '========================
    '戻り値用
    '========================
    Dim m_strFNM As String = ""                    'ファイル名(Access)
    Dim m_strPWD As String = ""                    'パスワード(Access)
    Dim m_strSQL As String = ""                    'SQL
    ''' <summary>
    ''' A value of -1 shows only the text, 0 pads each code to the longest code's byte width, and a
    ''' positive value is used as that width.
    ''' </summary>
    Dim m_intShowCode As Integer = -1              'コード表示かどうか（0.全てコード）

    '========================
    '一時利用用
    '========================
    Dim m_strCode() As String
    ''' <summary>
    ''' Holds the last row index (Rows.Count - 1), not the number of rows.
    ''' </summary>
    Dim m_intControlCNT As Integer = 0             'コンボの項目数
    Dim m_blnChecked() As Boolean                  '選択されているかどうか

    Public Sub New()
        MyBase.New()
        ' The yellow background stays until SQL is set, which resets it to the default.
        Me.BackColor = System.Drawing.Color.LightYellow
    End Sub

    ''' <summary>
    ''' データベースに接続し、DataTableを返す
    ''' </summary>
    Private Function mfnc_objDataTable() As DataTable
        ' Returning Nothing leaves the list empty after the caller clears it, so setting FNM
        ' before SQL gives an empty list.
        If m_strFNM.Trim = "" Then
            Return Nothing
        End If

        If m_strSQL.Trim = "" Then
            Return Nothing
        End If

        Dim objacs As conAccess
        ' An empty password selects the constructor without a password.
        If m_strPWD = "" Then
            objacs = New conAccess(m_strFNM, False)
        Else
            objacs = New conAccess(m_strFNM, m_strPWD, False)
        End If

        Return objacs.gfnc_getDataTable(m_strSQL)
    End Function

    ''' <summary>
    ''' 指定データベースに接続し、戻り値リスト、画面インスタンスをセットする
    ''' </summary>
    Private Sub msub_setValue()
        Dim intCNT As Integer            'カウンタ
        Dim clsLST As clsItemList        'クラス内容
        Dim intLen As Integer            'コード長
        Dim objDT As DataTable
        Dim strCode As String = ""       '設定する項目のコード
        Dim strValue As String = ""      '設定する項目の値

        intLen = 0

        'データベースに接続し、DataTableを返す
        objDT = mfnc_objDataTable()

        '一旦リセット
        Me.Items.Clear()

        'データがある場合のみ
        If Not objDT Is Nothing Then

            'セットする件数を求める
            m_intControlCNT = objDT.Rows.Count - 1

            '戻り値返しようコードのＬＥＮ取得
            If Me.m_intShowCode = 0 Then
                ' This finds the widest code in Shift_JIS bytes; for codes "A1" (2 bytes) and "全角"
                ' (4 bytes), intLen becomes 4.
                For intCNT = 0 To m_intControlCNT
                    '追加するデータがあればそちらの方が長い場合は追加
                    If intLen < LenB(objDT.Rows.Item(intCNT).Item(0).ToString.Trim) Then
                        intLen = LenB(objDT.Rows.Item(intCNT).Item(0).ToString.Trim)
                    End If
                Next
            Else
                intLen = Me.m_intShowCode
            End If

            'データ行数分ループ
            For intCNT = 0 To m_intControlCNT

                With objDT.Rows.Item(intCNT)
                    'セットする内容をフィールドから取得
                    strCode = .Item(0).ToString.Trim

                    ' The array grows one slot per row, so m_strCode(i) matches item i, which
                    ' mfnc_strRET relies on.
                    ReDim Preserve m_strCode(intCNT)
                    ReDim Preserve m_blnChecked(intCNT)

                    '戻り値を返す用に内容を退避
                    m_strCode(intCNT) = strCode

                    'コードを表示しない場合
                    If m_intShowCode = -1 Then
                        strValue = .Item(1).ToString.Trim
                    Else    'コードも表示する場合
                        ' With intLen 4, code "A1" becomes "A1" plus 2 spaces plus "：" and the
                        ' text. A positive ShowCode must be at least each code's byte length,
                        ' because Space rejects a negative count.
                        strValue = strCode & Space(intLen - LenB(strCode)) & "："    '追加の内容を作る
                        strValue += .Item(1).ToString.Trim                           '追加の内容を作る
                    End If

                    'インスタンス作成
                    clsLST = New clsItemList(strCode, strValue, False)

                    '追加
                    Me.Items.Add(clsLST)
                End With
            Next
        End If

    End Sub

    ''' <summary>
    ''' 半角カウント
    ''' </summary>
    Public Function LenB(ByVal stTarget As String) As Integer

        ' Shift_JIS counts half-width characters as 1 byte and full-width ones as 2, which keeps
        ' the padded codes lined up in a monospaced font.
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)

    End Function

    ''' <summary>
    ''' 選択されているコードを戻り値とする
    ''' </summary>
    Private Function mfnc_strRET() As String
        Dim intCNT As Integer = 0
        Dim strRet As String = ""

        '件数分ループ
        For intCNT = 0 To Me.Items.Count - 1
            '既定チェックがあるかどうか
            If GetItemChecked(intCNT) Then
                ' The code array is read by item index, and every entry starts with a comma.
                strRet = strRet & "," & m_strCode(intCNT)
            End If
        Next
        ' Mid from position 2 drops the leading comma, so checked codes "01" and "03" give
        ' "01,03", and no checked items give "".
        Return Mid(strRet, 2)
    End Function

    '以下戻り値、及びセット取得
    Public WriteOnly Property FNM() As String
        Set(ByVal Value As String)
            m_strFNM = Value
            ' Each setter reloads at once, so the list is complete only after the last required
            ' value is set.
            msub_setValue()
        End Set
    End Property

    Public WriteOnly Property PWD() As String
        Set(ByVal Value As String)
            m_strPWD = Value
            msub_setValue()
        End Set
    End Property

    Public WriteOnly Property SQL() As String
        Set(ByVal Value As String)
            m_strSQL = Value
            msub_setValue()
            Me.BackColor = Nothing
        End Set
    End Property

    Public WriteOnly Property ShowCode() As Integer
        Set(ByVal Value As Integer)
            m_intShowCode = Value
            msub_setValue()
        End Set
    End Property

    Public ReadOnly Property CODES() As String
        Get
            Return mfnc_strRET()
        End Get
    End Property
End Class

''' <summary>
''' 次の項目名を持つオブジェクトをアイテムコントロールに格納する
''' </summary>
''' <remarks>アイテムに表示、及び戻り値として</remarks>
Public Class clsItemList
    Private m_id As String = ""
    Private m_name As String = ""
    Private m_Checked As Boolean = False
    ''' <summary>
    ''' The control always passes False for Checked, and the box's real check state is held by the
    ''' CheckedListBox.
    ''' </summary>
    Sub New(ByVal id As String, ByVal name As String, Optional ByVal Checked As Boolean = False)
        m_id = id
        m_name = name
        m_Checked = Checked
    End Sub
    ReadOnly Property Id() As String
        Get
            Return m_id
        End Get
    End Property
    ReadOnly Property Name() As String
        Get
            Return m_name
        End Get
    End Property
    Property Checked() As Boolean
        Get
            Return m_Checked
        End Get
        Set(ByVal Value As Boolean)
            m_Checked = Value
        End Set
    End Property
    ''' <summary>
    ''' The CheckedListBox shows each item through ToString, so the name is what appears.
    ''' </summary>
    Overrides Function toString() As String
        Return m_name
    End Function
End Class

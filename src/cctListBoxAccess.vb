' A ListBox that fills itself from a query against an Access database and reports the codes of the
' selected rows. Each write-only property stores its value and reloads the list at once through
' msub_setValue. That method gets a DataTable from mfnc_objDataTable, adds one item per row, and
' keeps each row's first-column code in m_strCode at the same index as the item. CODES joins the
' codes of the selected items with commas, so it depends on that shared indexing.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports ZenvaVex.Database

<ToolboxBitmap(GetType(cctListBoxAccess), "cctListBox.bmp")> Public Class cctListBoxAccess : Inherits System.Windows.Forms.ListBox
    ''' <summary>
    ''' Path of the Access database; while it is blank, loading yields no table.
    ''' </summary>
    Private m_strFNM As String = ""
    Private m_strPWD As String = ""
    Private m_strSQL As String = ""
    ''' <summary>
    ''' -1 shows only the second column; 0 pads each code to the widest code's Shift_JIS byte count;
    ''' a positive value is used as a fixed pad width.
    ''' </summary>
    Private m_intShowCode As Integer = -1      'コードの編集を行うか
    Private m_strCode() As String              '各行の「コード」を配列にて保存 
    ''' <summary>
    ''' Highest row index of the last load, i.e. row count minus one, so -1 when the query returned
    ''' no rows.
    ''' </summary>
    Private m_intControlCNT As Integer = 0
    Private m_blnChecked() As Boolean          'どの項目がチェックされているか

    '******************************************************************************
    '機能　：　デザイン時のコンストラクタ
    '戻り値：　なし
    '備考　：　ToolboxBitmap属性を付加したコントロールを使用する
    '　　　　　アセンブリと同じフォルダにBMPファイルを配置する(ビルドイベント)
    '******************************************************************************
    Public Sub New()
        '背景色
        Me.BackColor = Color.LightYellow
    End Sub

    '******************************************************************************
    '機能　：　アクセスのＤＢからデータテーブル作成
    '戻り値：　データテーブル
    '備考　：　
    '******************************************************************************
    Private Function mfnc_objDataTable() As DataTable
        ' A blank file name or SQL returns Nothing, which leaves the list cleared by
        ' msub_setValue.
        If Me.m_strFNM.Trim = "" Then Return Nothing
        If Me.m_strSQL.Trim = "" Then Return Nothing

        Dim con As conAccess
        ' The password overload is used only when a password has been set.
        If Me.m_strPWD = "" Then
            con = New conAccess(Me.m_strFNM, False)
        Else
            con = New conAccess(Me.m_strFNM, Me.m_strPWD, False)
        End If
        Return con.gfnc_getDataTable(Me.m_strSQL)
    End Function

    '******************************************************************************
    '機能　：　設定されたSQL文でリストボックスに値を設定
    '戻り値：　なし
    '備考　：　
    '******************************************************************************
    Private Sub msub_setValue()
        Dim i As Integer                  '行　（レコード番号）
        Dim strCode As String = ""
        Dim strValue As String = ""
        Dim intMaxLen As Integer = 0
        Dim objDT As DataTable
        Dim objDR As DataRow
        Dim objCI As clsItemList


        objDT = Me.mfnc_objDataTable()
        ' Clearing happens before the null check, so an incomplete setting empties the list.
        Me.Items.Clear()

        If Not objDT Is Nothing Then
            ' With zero rows this is -1, and both loops below run no times.
            Me.m_intControlCNT = objDT.Rows.Count - 1
            If Me.m_intShowCode = 0 Then
                For i = 0 To Me.m_intControlCNT
                    ' Example: codes "001" (3 bytes) and "12345" (5 bytes) give intMaxLen 5.
                    If intMaxLen < Me.LenB(objDT.Rows(i).Item(0).ToString.Trim) Then
                        intMaxLen = Me.LenB(objDT.Rows(i).Item(0).ToString.Trim)
                    End If
                Next
            Else
                intMaxLen = Me.m_intShowCode
            End If
            For i = 0 To Me.m_intControlCNT
                objDR = objDT.Rows(i)
                strCode = objDR.Item(0).ToString.Trim
                ' Both arrays grow one element per row while keeping earlier entries.
                ReDim Preserve Me.m_strCode(i)
                ReDim Preserve Me.m_blnChecked(i)
                Me.m_strCode(i) = strCode
                If Me.m_intShowCode = -1 Then
                    strValue = objDR.Item(1).ToString.Trim
                Else
                    ' Example: with intMaxLen 5, code "001" gets two spaces, then "：" and the
                    ' second column, so the separators line up in the display.
                    strValue = strCode & Space(intMaxLen - LenB(strCode)) & "：" & objDR.Item(1).ToString.Trim
                End If
                objCI = New clsItemList(strCode, strValue)
                Me.Items.Add(objCI)
                objDR = Nothing
            Next
            If Me.Items.Count > 0 Then
                ' Selecting the first item gives the list a current row after every reload.
                Me.SelectedIndex = 0
            End If
        End If
    End Sub

    '******************************************************************************
    '機能　：　文字列のバイト数を数える
    '戻り値：　文字列のバイト数
    '備考　：　
    '******************************************************************************
    Public Function LenB(ByVal stTarget As String) As Integer
        ' Full-width Japanese characters count two bytes and ASCII characters one, which is what
        ' the padding width is measured in.
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function

    '******************************************************************************
    '機能　：　選択されている項目を「カンマ」区切りで返す
    '戻り値：　カンマ区切りのコード
    '備考　：　
    '******************************************************************************
    Private Function mfnc_strRET() As String
        Dim i As Integer = 0
        Dim strRet As String = ""

        For i = 0 To Me.Items.Count - 1
            If Me.GetSelected(i) = True Then
                ' Every code is prefixed with a comma; Mid(strRet, 2) then drops the leading one,
                ' and no selection returns an empty string.
                strRet = strRet & "," & Me.m_strCode(i)
            End If
        Next
        Return Mid(strRet, 2)
    End Function

#Region "プロパティ"

    '******************************************************************************
    '機能　：　ファイル名称を指定
    '戻り値：　なし
    '備考　：　
    '******************************************************************************
    Public WriteOnly Property FNM() As String
        Set(ByVal Value As String)
            ' Each setter reloads, so properties may be set in any order; the list fills once both
            ' file name and SQL are non-blank.
            Me.m_strFNM = Value
            Me.msub_setValue()
        End Set
    End Property

    '******************************************************************************
    '機能　：　パスワード指定
    '戻り値：　なし
    '備考　：　
    '******************************************************************************
    Public WriteOnly Property PWD() As String
        Set(ByVal Value As String)
            Me.m_strPWD = Value
            Me.msub_setValue()
        End Set
    End Property


    '******************************************************************************
    '機能　：　ＳＱＬ文設定（再描画を行う）
    '戻り値：　なし
    '備考　：　
    '******************************************************************************
    Public WriteOnly Property SQL() As String
        Set(ByVal Value As String)
            Me.m_strSQL = Value
            Me.msub_setValue()
            ' Nothing here is Color.Empty, which returns the back color to its default instead of
            ' the constructor's light yellow.
            Me.BackColor = Nothing
        End Set
    End Property


    '******************************************************************************
    '機能　：　編集長さ
    '戻り値：　なし
    '備考　：　０＝データを全てチェック
    '******************************************************************************
    Public WriteOnly Property ShowCode() As Integer
        Set(ByVal Value As Integer)
            ' Changing the mode reloads so the display text is rebuilt with the new padding.
            Me.m_intShowCode = Value
            Me.msub_setValue()
        End Set
    End Property


    '******************************************************************************
    '機能　：　選択されているコードを「カンマ」区切りで返す
    '戻り値：　カンマ区切りのコード
    '備考　：　
    '******************************************************************************
    ReadOnly Property CODES() As String
        Get
            ' Read on each access, so it reflects the selection at the time it is read.
            Return Me.mfnc_strRET
        End Get
    End Property
#End Region
End Class

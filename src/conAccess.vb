Imports System.Data.Odbc

Namespace Global.ZenvaVex.Database

    ''' <summary>
    ''' Access データベース(.mdb)に ODBC の Access ドライバで接続し、SQL の結果を返す
    ''' </summary>
    Public Class conAccess
        Private m_strConnect As String = ""            '接続文字列

        Public Sub New(ByVal strFNM As String, ByVal blnExclusive As Boolean)
            Me.New(strFNM, "", blnExclusive)
        End Sub

        ''' <summary>
        ''' strFNM はファイル名、strPWD はデータベースパスワード、blnExclusive は排他で開くかどうか
        ''' </summary>
        Public Sub New(ByVal strFNM As String, ByVal strPWD As String, ByVal blnExclusive As Boolean)
            m_strConnect = "Driver={Microsoft Access Driver (*.mdb)};DBQ=" & strFNM & ";PWD=" & strPWD & _
                           ";Exclusive=" & IIf(blnExclusive, "1", "0")
        End Sub

        ''' <summary>
        ''' SQL を実行し、結果を DataTable で返す
        ''' </summary>
        Public Function gfnc_getDataTable(ByVal strSQL As String) As DataTable
            Dim objDT As New DataTable
            Using objDA As New OdbcDataAdapter(strSQL, m_strConnect)
                objDA.Fill(objDT)
            End Using
            Return objDT
        End Function
    End Class

End Namespace

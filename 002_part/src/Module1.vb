Module Module1
    ''' <summary>
    ''' Single connection shared by every screen; created here but not opened.
    ''' </summary>
    Public Cn As New SqlClient.SqlConnection

    Public DB_Cnnect As String  '　データベース接続先
    Public TAB_sw As Integer    '　TAB選択
    Public GRID_item As String  '  Grid　項目名格納領域
    Public GRID_data As String  '  Grid　項目データ格納領域

End Module

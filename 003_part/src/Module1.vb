' Holds module-wide database state that any code in the program can read or change.
Imports System.Data.SqlClient


Module Module1
    ' ==================================
    '  グローバル変数
    ' ----------------------------------
    Public DB_Cnnect As String            'DB名
    ''' <summary>
    ''' Created closed with no connection string, so callers must set one and open it before use.
    ''' </summary>
    Public Cn As New SqlConnection        'ADOコネクション
End Module

Namespace frmMASTER_GET

    ''' <summary>マスタ検索画面（接続を受け取るのみ）</summary>
    Public Class mfrmMASTER_GET
        Inherits Form

        ''' <summary>
        ''' Set by the caller; the form runs no query of its own with it.
        ''' </summary>
        Public mcnnMate As Oracle.DataAccess.Client.OracleConnection
    End Class

End Namespace

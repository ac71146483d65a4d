Imports Oracle.DataAccess.Client

Namespace clsTENPO

    ''' <summary>店舗 TENPO</summary>
    Public Class mclsTENPO
        ''' <summary>
        ''' Holds only the connection and mobjcommDB, which callers assign; no query runs here.
        ''' </summary>
        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
    End Class

End Namespace

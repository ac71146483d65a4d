Imports System.IO
Imports System.Xml.Serialization
Imports Oracle.DataAccess.Client

Namespace clsCommDB

    ''' <summary>共通: 初期設定ファイル、データベース、メッセージ、ログ</summary>
    Public Class mclsCommDB

        '初期設定ファイル INI\初期設定.xml の内容
        Public Structure 初期設定
            Dim Xml会社 As String
            Dim Xml店舗 As String
            Dim Xml名称 As String
            Dim Xml端末 As String
            Dim Xml端末名称 As String
            Dim Xml担当者 As String
            Dim Xml複数起動 As String
            Dim Xmlオラクル As String
            Dim XmlCSV_READ_PATH As String
            Dim XmlCSV_READ_PATHLast As String
            Dim XmlCSV_READ_Last As String
            Dim XmlCSV_WRITE_PATH As String
            Dim XmlCSV_WRITE_PATHLast As String
            Dim XmlCSV_WRITE_Last As String
            Dim XmlEXCEL_PATH As String
            Dim XmlPDF_PATH As String
            Dim XmlLOG_PATH As String
            Dim XmlLOG As String
            Dim Xml端末Level As String
            Dim Xml担当Level As String
            Dim XmlメンテMode As String
            Dim Xml実行チェック As String
            Dim XmlSuperPassWord As String
            Dim XmlPrintNo As String
            Dim Xml検索 As String
            Dim Xml処理店舗 As String
            Dim Xmlプリンター As String
            Dim Xml週開始曜日 As String
            Dim Xml下代表示 As String
            Dim XmlTotalPage As String
            Dim Xml画面解像度 As String
        End Structure

        ''' <summary>
        ''' pfc共通開始 fills this structure from the file, and psb共通終了 writes it back whole. Every
        ''' setting is kept as a string, and readers convert it themselves.
        ''' </summary>
        Public Xml初期設定 As 初期設定
        Public mstrPATH As String = ""                  '実行形式の格納フォルダー
        Public mcnnMate As New OracleConnection()
        Public mtrnMate As OracleTransaction
        Public mintSYSDATE As Integer                   'yyyyMMdd
        Public mintSYSDATE_Time As Integer              'HHmmss
        Public mintKakuDoUpSEQ_999 As Integer           '格下伝票番号
        Public mintPrintSEQ_999 As Integer              '文書管理連番
        Public mstrMsg_1 As String = ""
        Public mstrMsg_2 As String = ""
        Public mstrCSV_Write_File_Name As String = ""
        Public gintSYS_TYPE As Integer
        Public mstrSYSTEM_DIR As String = ""

        ''' <summary>
        ''' The leading backslash makes fncPath place this file under mstrPATH.
        ''' </summary>
        Private Const C_INI As String = "\INI\初期設定.xml"
        ''' <summary>
        ''' The settings file and the log are both read and written with this encoding.
        ''' </summary>
        Private mSJIS As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")
        ''' <summary>
        ''' The XML element names are the field names of 初期設定, so renaming a field breaks reading
        ''' existing files.
        ''' </summary>
        Private mxs As New XmlSerializer(GetType(初期設定))

        ''' <summary>sqlのコマンド。values(i)は :P{i} に渡す</summary>
        Public Shared Function FncCommand(cnn As OracleConnection, sql As String, ParamArray values() As Object) As OracleCommand
            Dim cmd As New OracleCommand(sql, cnn)
            For i As Integer = 0 To values.Length - 1
                ' ODP.NET binds by position unless BindByName is set. Each shown query places :P0,
                ' :P1 and so on in the same order as values.
                cmd.Parameters.Add("P" & i, values(i))
            Next
            Return cmd
        End Function

        ''' <summary>SQLを実行してdtへ。values(i)は :P{i} に渡す。DBエラーはFalse</summary>
        Public Shared Function FncSQL_DataTable(cnn As OracleConnection, dt As DataTable, sql As String, ParamArray values() As Object) As Boolean
            Try
                ' Using disposes the command and the adapter. Fill opens a closed connection
                ' itself and closes it again afterwards.
                Using cmd As OracleCommand = FncCommand(cnn, sql, values), da As New OracleDataAdapter(cmd)
                    da.Fill(dt)
                End Using
                Return True
            Catch ex As Exception
                ' Every exception, not only a database error, ends here as False with no log line.
                Return False
            End Try
        End Function

        '"\"で始まるパスは実行フォルダー基準
        Private Function fncPath(strPath As String) As String
            ' A path starting with a backslash is prefixed with mstrPATH. Every backslash is then
            ' turned into the platform's separator, so the same setting works on Windows and Unix.
            If strPath.StartsWith("\") Then strPath = mstrPATH & strPath
            Return strPath.Replace("\"c, Path.DirectorySeparatorChar)
        End Function

        ''' <summary>初期設定ファイル読込。無い・読めない時False</summary>
        Public Function pfc共通開始(objForm As Object) As Boolean
            Try
                Using sr As New StreamReader(fncPath(C_INI), mSJIS)
                    Xml初期設定 = CType(mxs.Deserialize(sr), 初期設定)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function pfcDBOpen() As Boolean
            Try
                ' This replaces the connection object. Other classes keep their own mcnnMate
                ' reference, so they must be given it after this call.
                mcnnMate = New OracleConnection(Xml初期設定.Xmlオラクル)
                mcnnMate.Open()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>初期設定ファイル書込</summary>
        Public Sub psb共通終了()
            Try
                ' False overwrites the whole file rather than appending.
                Using sw As New StreamWriter(fncPath(C_INI), False, mSJIS)
                    mxs.Serialize(sw, Xml初期設定)
                End Using
            Catch ex As Exception
                ' A failed write is only logged, and only when logging is on.
                psbログ出力("psb共通終了," & ex.Message)
            End Try
        End Sub

        Public Function pfcGetSysdate() As Boolean
            Dim dt As New DataTable
            ' Both values come from the database clock in one row.
            If Not FncSQL_DataTable(mcnnMate, dt, "select to_char(sysdate,'YYYYMMDD') as D, to_char(sysdate,'HH24MISS') as T from dual") Then Return False
            mintSYSDATE = CInt(dt.Rows(0)("D"))
            ' Converting to Integer drops leading zeros. For example, "093005" becomes 93005.
            mintSYSDATE_Time = CInt(dt.Rows(0)("T"))
            Return True
        End Function

        Public Function pfcGetKakuDoUpSEQ_999() As Boolean
            ' Each call takes the next sequence value, so a number fetched but not used is
            ' skipped.
            Return fncSEQ("KAKUDOUP_SEQ", mintKakuDoUpSEQ_999)
        End Function

        Public Function pfcGetPrintSEQ_999() As Boolean
            Return fncSEQ("PRINT_SEQ", mintPrintSEQ_999)
        End Function

        Private Function fncSEQ(strSEQ As String, ByRef intNo As Integer) As Boolean
            Dim dt As New DataTable
            ' The sequence name is concatenated into the SQL, and only the two fixed names above
            ' reach it.
            If Not FncSQL_DataTable(mcnnMate, dt, "select " & strSEQ & ".nextval as NO from dual") Then Return False
            intNo = CInt(dt.Rows(0)("NO"))
            Return True
        End Function

        ''' <summary>メッセージn1,n2をmstrMsg_1,2へ。n1が有ればTrue</summary>
        Public Function FncGET_MSG(intNo1 As Integer, intNo2 As Integer) As Boolean
            Dim dt As New DataTable
            Dim blnRtn As Boolean = False
            mstrMsg_1 = ""
            mstrMsg_2 = ""
            ' Both numbers are fetched in one query. The two fields are cleared first, so a number
            ' with no row leaves its field empty.
            If Not FncSQL_DataTable(mcnnMate, dt, "select NO, MSG from MSGMF where NO in (:P0, :P1)", intNo1, intNo2) Then Return False
            For Each r As DataRow In dt.Rows
                ' The result depends only on intNo1 being found. If intNo1 equals intNo2, the same
                ' row fills both fields.
                If CInt(r("NO")) = intNo1 Then mstrMsg_1 = r("MSG").ToString : blnRtn = True
                If CInt(r("NO")) = intNo2 Then mstrMsg_2 = r("MSG").ToString
            Next
            Return blnRtn
        End Function

        ''' <summary>XmlLOGが1の時、XmlLOG_PATHのyyyyMMdd.logへ1行追記</summary>
        Public Sub psbログ出力(strLog As String)
            ' Val of a blank or non-numeric XmlLOG is 0, which turns logging off. Any non-zero
            ' number turns it on, not only 1.
            If Val(Xml初期設定.XmlLOG) = 0 OrElse String.IsNullOrEmpty(Xml初期設定.XmlLOG_PATH) Then Exit Sub
            Try
                Dim strDir As String = fncPath(Xml初期設定.XmlLOG_PATH)
                Directory.CreateDirectory(strDir)
                ' One file is written per calendar day. Each line starts with the time, followed
                ' by a comma and the text.
                File.AppendAllText(Path.Combine(strDir, Format(Now, "yyyyMMdd") & ".log"),
                                   Format(Now, "yyyy/MM/dd HH:mm:ss") & "," & strLog & vbCrLf, mSJIS)
            Catch ex As Exception
                'ログ失敗で処理は止めない
            End Try
        End Sub

    End Class

End Namespace

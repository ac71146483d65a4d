Namespace cls画面

    ''' <summary>
    ''' 帳票プレビュー画面の位置・サイズ・倍率（画面解像度の設定別）
    ''' </summary>
    Public Class mcls画面
        Public Property Pint画面解像度 As Integer       '0:標準 1:1280×1024 2:1920×1080
        Public Property PintStartPosition As Integer    '0:中央 1:左上
        Public Property PintFrmWidth As Integer
        Public Property PintFrmHeight As Integer
        Public Property PintVewWidth As Integer
        Public Property PintVewHeight As Integer
        Public Property PdecZoom As Decimal

        ' 位置, Form幅, Form高さ, Viewer幅, Viewer高さ, 倍率(%)
        Private Shared ReadOnly mint表(,) As Integer = {{0, 992, 716, 992, 716, 100},
                                                         {1, 1280, 984, 1264, 945, 125},
                                                         {1, 1920, 1040, 1904, 1000, 150}}

        ''' <summary>Pint画面解像度 から他の項目を設定（不明は0）</summary>
        Public Sub sub画面Check()
            ' Any value outside 1 to 2, including negatives, falls back to row 0.
            Dim i = If(Pint画面解像度 >= 1 AndAlso Pint画面解像度 <= 2, Pint画面解像度, 0)
            PintStartPosition = mint表(i, 0)
            PintFrmWidth = mint表(i, 1)
            PintFrmHeight = mint表(i, 2)
            PintVewWidth = mint表(i, 3)
            PintVewHeight = mint表(i, 4)
            ' The table stores the zoom as an Integer percentage. Dividing by 100D gives a Decimal
            ' factor, so 125 becomes 1.25.
            PdecZoom = mint表(i, 5) / 100D
        End Sub
    End Class

End Namespace

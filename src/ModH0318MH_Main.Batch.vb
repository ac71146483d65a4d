' Lazily splits a sequence into consecutive chunks of batchSize items, where the last chunk may be
' shorter.
Partial Module ModH0318MH_Main

    '<summary>
    '指定件数ごとに分割して返す
    '</summary>
    Friend Iterator Function Batch(Of T)(source As IEnumerable(Of T), batchSize As Integer) As IEnumerable(Of IEnumerable(Of T))
        While source.Any()
            Yield source.Take(batchSize)
            ' Each yielded batch stays deferred, and the growing Skip chain re-reads the source
            ' from its start on every pass.
            source = source.Skip(batchSize)
        End While
    End Function

End Module

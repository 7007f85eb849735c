' スタブ：メーカーのシリアルNo検証の代用。
' 本物の検証はここでは手に入らないため、どのシリアルNoも拒否する。
Module SerialNoKensyoStub

    ''' ******************************************************************
    ''' 関数名  ：SerialNoKensyo
    ''' 機能    ：シリアルNoを検証する（代用のため常に拒否）
    ''' 戻り値  ：False
    ''' ******************************************************************
    Public Function SerialNoKensyo(ByVal hSerialNo As String) As Boolean
        Return False
    End Function

End Module

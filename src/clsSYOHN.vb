Imports Oracle.DataAccess.Client

Namespace clsSYOHN

    ''' <summary>商品 SYOHN</summary>
    Public Class mclsSYOHN

        ''' <summary>
        ''' Holds one product as plain fields. Because this is a Structure, assignment copies it, so
        ''' edits made to a copy taken out of an array or property do not change the stored value.
        ''' </summary>
        Public Structure Data
            Public mintKAISYA, mintTENPO As Integer
            Public mlngCD, mlngSCD As Long
            Public mstrNM, mstrKANA, mstrKIKAKU As String
            Public mintBUMON, mintMAKER, mintCLASS, mintREPOT As Integer
            Public mstrHINBAN, mstrCOLOR, mstrSSIZE As String
            Public mintURITAX, mintSIRTAX, mintITAK, mintSETKUB, mintNKUBN1, mintNKUBN2, mintPBAISU, mintMIX, mintTANABAN As Integer
            Public mlngTANTO As Long
            Public mintSYUKYU As Integer
            Public mdecDOSUU, mdecYOURYOU, mdecIRISUU As Decimal
            Public mintTANI As Integer
            Public mdecTEIKA, mdecIDKIN As Decimal
            Public mintSIIRE As Integer
            Public mdecUKINS, mdecUKIN, mdecDKINS, mdecDKIN As Decimal
            Public mintCOLONO, mintSIZENO, mintKISETU, mintGENKA, mintPRES As Integer
            Public mdecZKOSU, mdecSDKIN, mdecSDKINS, mdecBUDUMI_KIN As Decimal
        End Structure

        ''' <summary>
        ''' Both objects are public fields that the caller assigns. Nothing in this class opens,
        ''' closes or replaces them.
        ''' </summary>
        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mintSyohnTenpoLock As Integer    '商品検索時の店舗コード制限

    End Class

End Namespace

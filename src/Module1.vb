''' <summary>
''' Holds global state shared across the program. The BRADADEX block is a set of public string,
''' decimal and integer fields. mPos defaults to "01" and is the key Labels passes when reading
''' configuration. modStrCnnBDPdv is built once from modSvrSQL when the module initializes, so a
''' later change to modSvrSQL does not change it. The connection string sets a 10-second connection
''' timeout.
''' </summary>
Module Module1
    ' BRADADEX
    Public mStrTramaResp As String
    Public mStrTramaEnv As String
    Public mNumTc As String
    Public mCodAut As String
    Public mNomTc As String
    Public mNomBco As String
    Public mdecImpTc As Decimal
    Public mdecAmtTc As Decimal
    Public mdecTipTc As Decimal
    Public mNeg_Leyend1 As String
    Public mDirCom_Leyend2 As String
    Public mDirCom2_Leyend3 As String
    Public mNeg_Id As String
    Public mTer_id As String
    Public mFec_Host As String
    Public mLab_label As String
    Public mCre_aprnam As String
    Public mArqc_arqc As String
    Public mAid_aid As String
    Public mSeg As String
    Public mComNor As String
    Public mTerInt As String
    Public mTrnFe As Integer
    Public mintTerId As String
    Public mPos As String = "01"
    Public mEmp As String = "1071"


    ' Configuracion BDPdv
    Public modSvrSQL As String = "sqlserver.example\sqlexpress,1433"    ' Servidor y puerto de SQL Server para BD Local
    Public modStrCnnBDPdv As String = "Server=" & modSvrSQL & ";uid=sa;pwd=<password>;database=BDPdv;Connection Timeout=10"

    ' Config [Ambiente de Pruebas]
    Public mTestEnv As Integer = 0
End Module

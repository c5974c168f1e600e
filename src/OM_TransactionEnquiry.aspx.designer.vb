Option Strict On
Option Explicit On


Partial Public Class OM_TransactionEnquiry

    '''<summary>
    '''TTSFieldDtls control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTSFieldDtls As Global.TTSelector.TTSelector
End Class

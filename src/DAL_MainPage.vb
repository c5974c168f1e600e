Imports TTDataAccess.FRW.TTDataAccess

Public Class DAL_MainPage

    Dim DSobj As DataSet
    Dim objTxn As New DAComCon

End Class

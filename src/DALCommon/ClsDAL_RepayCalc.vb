Imports System
Imports WELNONOFRW.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports VB = Microsoft.VisualBasic


Namespace DALCommon
''' <summary>
''' Repayment schedule calculations that return their results as DataSets or as XML strings. The
''' class fields IntFrqDur, EMIAmt, IntAmt and StrLclRet are shared between calls on one instance.
''' </summary>
Public Class ClsDAL_RepayCalc
    Dim IntResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(3) As String
    Dim dsOM As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim DsDisplay As New DataSet
    Dim objXMLMsg As New clsXMLMessage
    Dim strerrmsg As String
    Dim _ScrXmlSchema As String
    Dim str As String
    Dim objSys As New StrManip
    Dim EMIAmt, IntAmt As Double
    Dim IntFrqDur As Integer
    Dim ObjIntParam As New clsintparam
    ''' <summary>
    ''' Builds the repayment schedule and wraps it for display. A result of "-1" carries the grid
    ''' XML in slot 1 and the loan inputs in slot 2, while "1" means the schedule XML came back
    ''' empty.
    ''' </summary>
    Public Function FnRepaymentList(ByVal CalType As String, ByVal dblLoanAmount As Double, ByVal IntDurYr As Integer, ByVal IntDurMonth As Integer, _
    ByVal IntDurDay As Integer, ByVal IntRate As Double, ByVal StrFreq As String, ByVal IntCurYear As Integer, ByVal IntCurMonth As Integer) As String()
        Try
            Dim dblDuration As Double
            Dim ds, DsDetail, dsItem As New DataSet
            Dim dr As DataRow
            Dim strXmlItemDetail As String
            If StrFreq = "DLY" Then
                ' For daily repayment, the duration is counted in days using 365-day years and
                ' 30-day months. Other frequencies count months, with days taken as fractions of a
                ' 30-day month.
                dblDuration = CDbl(Math.Round((IntDurYr * 365) + (IntDurMonth * 30) + IntDurDay))
            ElseIf StrFreq = "MLY" Or StrFreq = "QLY" Or StrFreq = "HLY" Or StrFreq = "YLY" Then
                ' Math.Round rounds halves to even. For example, 1 year, 6 months and 15 days
                ' gives 18.5, which becomes 18 months.
                dblDuration = Math.Round((IntDurYr * 12) + (IntDurMonth) + (IntDurDay / 30))
            End If
            ds = EmiDbmList(dblLoanAmount, dblDuration, IntRate, StrFreq, CalType, IntCurYear, IntCurMonth)
            ds.DataSetName = "NewDataSet"
            ds.Tables(0).TableName = "ITEMDET"
            strXmlItemDetail = objSys.FnXMLInAttrFrmt(ds)
            ' ***************GRID************
            If (strXmlItemDetail <> "") Then
                DsDetail.DataSetName = "DETAIL"
                DsDetail.Tables.Add("TBLCONTROL")
                dr = DsDetail.Tables("TBLCONTROL").NewRow
                DsDetail.Tables("TBLCONTROL").Rows.Add(dr)
                With DsDetail.Tables("TBLCONTROL")
                    .Columns.Add("ShowResult_GrdXml", Type.GetType("System.String"))
                    .Rows(0).Item("ShowResult_GrdXml") = strXmlItemDetail
                    .Columns.Add("ShowResult_TotXml", Type.GetType("System.String"))
                    .Rows(0).Item("ShowResult_TotXml") = ""
                    .Columns.Add("ShowResult_DelRows", Type.GetType("System.String"))
                    .Rows(0).Item("ShowResult_DelRows") = ""
                    .Columns.Add("ShowResult_GridRecCnt", Type.GetType("System.String"))
                    .Rows(0).Item("ShowResult_GridRecCnt") = 0
                    .Columns.Add("Date", Type.GetType("System.String"))
                    .Rows(0).Item("Date") = ""
                    .Columns.Add("EMI", Type.GetType("System.String"))
                    .Rows(0).Item("EMI") = ""
                    .Columns.Add("PrincipalDemand", Type.GetType("System.String"))
                    .Rows(0).Item("PrincipalDemand") = ""
                    .Columns.Add("InterestDemand", Type.GetType("System.String"))
                    .Rows(0).Item("InterestDemand") = ""
                    .Columns.Add("Balance", Type.GetType("System.String"))
                    .Rows(0).Item("Balance") = ""
                End With
                dsItem.DataSetName = "NewDataSet"
                dsItem.Tables.Add("ITEMDET")
                dr = dsItem.Tables("ITEMDET").NewRow
                dsItem.Tables("ITEMDET").Rows.Add(dr)
                With dsItem.Tables("ITEMDET")
                    .Columns.Add("LoanAmount", Type.GetType("System.String"))
                    .Rows(0).Item("LoanAmount") = dblLoanAmount
                    .Columns.Add("RateofInterest", Type.GetType("System.String"))
                    .Rows(0).Item("RateofInterest") = IntRate
                    .Columns.Add("Frequency", Type.GetType("System.String"))
                    .Rows(0).Item("Frequency") = StrFreq
                    .Columns.Add("DurMon", Type.GetType("System.String"))
                    .Rows(0).Item("DurMon") = IntDurMonth
                    .Columns.Add("DurDay", Type.GetType("System.String"))
                    .Rows(0).Item("DurDay") = IntDurDay
                    .Columns.Add("StartDate", Type.GetType("System.String"))
                    .Rows(0).Item("StartDate") = CalType
                End With

                ' StrLclRet is a class field, so every call refills and returns the same array
                ' instance. The "1" path leaves slots 1 and 2 holding the previous call's XML.
                StrLclRet(0) = "-1"
                StrLclRet(1) = objSys.FnDSToXML(DsDetail)
                StrLclRet(2) = objSys.FnDSToXML(dsItem)
                Return StrLclRet
            Else
                StrLclRet(0) = "1"
                Return StrLclRet
            End If
            ' When an exception is caught, execution falls out of the Try and the function returns
            ' Nothing, so callers must handle a Nothing result.
            Exit Function
        Catch ex As Exception
            Dim errmsg As String = Err.Description
        End Try
    End Function
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' Builds one row per instalment with EMI, interest, principal, balance and due date. EorD
    ''' chooses the method: EFI for equated reducing-balance, DBM for fixed principal plus interest,
    ''' and EFIFR for flat rate. Any other value returns the empty table.
    ''' </summary>
    Public Function EmiDbmList(ByVal dblPrincipalAmt As Double, ByVal IntDurMonth As Integer, ByVal IntRate As Double, ByVal IntFrequency As String, ByVal EorD As String, _
    ByVal IntCurYear As Integer, ByVal IntcurMonth As Integer) As DataSet
        Try
            Dim strRet(2) As String
            Dim Bal1, Bal2, Bal As Double
            Dim DTCollection As DataColumnCollection
            Dim DrowGrd As DataRow
            Dim BalDtlDet As DataSet
            BalDtlDet = New DataSet
            Bal1 = dblPrincipalAmt
            BalDtlDet.DataSetName = "DETAIL"
            BalDtlDet.Tables.Add("TBLRPYDET")
            With BalDtlDet.Tables("TBLRPYDET")
                DTCollection = BalDtlDet.Tables("TBLRPYDET").Columns
                With DTCollection
                    .Add("EMI", Type.GetType("System.String"))
                    .Add("InterestDemand", Type.GetType("System.String"))
                    .Add("PrincipalDemand", Type.GetType("System.String"))
                    .Add("Balance", Type.GetType("System.String"))
                    .Add("Date", Type.GetType("System.String"))
                End With
            End With

            Dim i, IntPerDur, curmth As Integer
            If IntFrequency = "MLY" Then
                IntDurMonth = IntDurMonth
                IntPerDur = 1
            ElseIf IntFrequency = "QLY" Then
                IntPerDur = 3
                ' IntDurMonth is an Integer, so the period count is rounded on assignment. For
                ' example, 10 months quarterly gives 3.33, which becomes 3 instalments.
                IntDurMonth = CDbl(IntDurMonth / 3)
            ElseIf IntFrequency = "HLY" Then
                IntPerDur = 6
                IntDurMonth = CDbl(IntDurMonth / 6)
            ElseIf IntFrequency = "YLY" Then
                IntPerDur = 12
                IntDurMonth = CDbl(IntDurMonth / 12)
            End If
            ' curmth is the month offset from January of IntCurYear. It advances by IntPerDur
            ' months per instalment.
            curmth = IntcurMonth - 1
            If UCase(EorD) = "EFI" Then
                EMIAmt = Math.Round(EMI(dblPrincipalAmt, IntDurMonth, IntRate, IntFrequency), 0)
                For i = 0 To IntDurMonth - 1
                    drowGrd = BalDtlDet.Tables(0).NewRow
                    BalDtlDet.Tables(0).Rows.Add(drowGrd)
                    ' Interest is taken on the running balance, which falls every row. That makes
                    ' this a reducing-balance schedule, with IntPerDur months of interest per
                    ' instalment.
                    IntAmt = Math.Round(SimpleInt(dblPrincipalAmt, IntPerDur, IntRate), 0)
                    BalDtlDet.Tables(0).Rows(i)("InterestDemand") = IntAmt
                    Bal2 = Bal2 + EMIAmt - IntAmt
                    ' The last instalment is adjusted by the gap between the original principal
                    ' (Bal1) and the principal repaid so far (Bal2), so rounded EMIs still clear
                    ' the loan. For example, if 9995 of 10000 has been repaid, the last EMI grows
                    ' by 5.
                    If i = IntDurMonth - 1 Then
                        Bal = Bal1 - Bal2
                        BalDtlDet.Tables(0).Rows(i)("EMI") = EMIAmt + Bal
                        BalDtlDet.Tables(0).Rows(i)("PrincipalDemand") = BalDtlDet.Tables(0).Rows(i)("EMI") - IntAmt
                        dblPrincipalAmt = dblPrincipalAmt - (BalDtlDet.Tables(0).Rows(i)("EMI") - IntAmt)
                        BalDtlDet.Tables(0).Rows(i)("Balance") = dblPrincipalAmt
                    Else
                        BalDtlDet.Tables(0).Rows(i)("EMI") = EMIAmt
                        BalDtlDet.Tables(0).Rows(i)("PrincipalDemand") = EMIAmt - IntAmt
                        dblPrincipalAmt = dblPrincipalAmt - (BalDtlDet.Tables(0).Rows(i)("PrincipalDemand"))
                        BalDtlDet.Tables(0).Rows(i)("Balance") = dblPrincipalAmt
                    End If
                    ' The base date is 31 January of the current year. Adding months to day 31
                    ' lands on each month's last day. curmth starts at IntcurMonth − 1, so
                    ' IntcurMonth = 3 gives 31 March as the first due date.
                    BalDtlDet.Tables(0).Rows(i)("Date") = Format(DateAdd("m", curmth, DateSerial(IntCurYear, 1, 31)), "dd/MM/yyyy")
                    curmth = curmth + IntPerDur
                Next
            ElseIf UCase(EorD) = "DBM" Then  'DBM
                Bal = (dblPrincipalAmt / IntDurMonth)
                For i = 0 To IntDurMonth - 1
                    drowGrd = BalDtlDet.Tables(0).NewRow
                    BalDtlDet.Tables(0).Rows.Add(drowGrd)
                    ' Each row charges IntPerDur months of interest on the balance before
                    ' this row's principal is taken. The principal share stays fixed at principal
                    ' / instalments.
                    IntAmt = SimpleInt(dblPrincipalAmt, IntPerDur, IntRate)
                    BalDtlDet.Tables(0).Rows(i)("EMI") = Math.Round((Bal + IntAmt), 0)
                    BalDtlDet.Tables(0).Rows(i)("InterestDemand") = Math.Round(IntAmt, 0)
                    BalDtlDet.Tables(0).Rows(i)("PrincipalDemand") = Math.Round(Bal, 0)
                    ' The balance is carried unrounded; only the displayed values are rounded to
                    ' whole units.
                    dblPrincipalAmt -= Bal
                    BalDtlDet.Tables(0).Rows(i)("Balance") = Math.Round(dblPrincipalAmt, 0)
                    BalDtlDet.Tables(0).Rows(i)("Date") = Format(DateAdd("m", curmth, DateSerial(IntCurYear, 1, 31)), "dd/MM/yyyy")
                    curmth = curmth + IntPerDur
                Next
            ElseIf UCase(EorD) = "EFIFR" Then  'EMI Fixed Rate
                Dim dsEMIFR As New DataSet
                Dim strRetArr() As String
                strRetArr = FnCalcEMIFR(dblPrincipalAmt, IntDurMonth, IntRate, IntFrequency)
                ' -1 is the success code that FnCalcEMIFR sets. Row 0 takes the Ist amounts, and
                ' every later row repeats the Rest amounts, with the balance chained through Bal1.
                If strRetArr(0) = -1 Then
                    dsEMIFR = objSys.FnXMLToDS(strRetArr(1), "")

                    For i = 0 To IntDurMonth - 1
                        drowGrd = BalDtlDet.Tables(0).NewRow
                        BalDtlDet.Tables(0).Rows.Add(drowGrd)
                        If i = 0 Then
                            BalDtlDet.Tables(0).Rows(0)("EMI") = dsEMIFR.Tables(0).Rows(0)("IstRpyMntAmt")
                            BalDtlDet.Tables(0).Rows(0)("PrincipalDemand") = dsEMIFR.Tables(0).Rows(0)("IstRpyMntPrin")
                            BalDtlDet.Tables(0).Rows(0)("InterestDemand") = dsEMIFR.Tables(0).Rows(0)("IstRpyMntInt")
                            BalDtlDet.Tables(0).Rows(0)("Balance") = dblPrincipalAmt - BalDtlDet.Tables(0).Rows(0)("PrincipalDemand")
                            Bal1 = BalDtlDet.Tables(0).Rows(0)("Balance")
                        Else
                            BalDtlDet.Tables(0).Rows(i)("EMI") = dsEMIFR.Tables(0).Rows(0)("RestRpyMntAmt")
                            BalDtlDet.Tables(0).Rows(i)("PrincipalDemand") = dsEMIFR.Tables(0).Rows(0)("RestRpyMntPrin")
                            BalDtlDet.Tables(0).Rows(i)("InterestDemand") = dsEMIFR.Tables(0).Rows(0)("RestRpyMntInt")
                            BalDtlDet.Tables(0).Rows(i)("Balance") = Bal1 - BalDtlDet.Tables(0).Rows(i)("PrincipalDemand")
                            Bal1 = BalDtlDet.Tables(0).Rows(i)("Balance")
                        End If
                        BalDtlDet.Tables(0).Rows(i)("Date") = Format(DateAdd("m", curmth, DateSerial(IntCurYear, 1, 31)), "dd/MM/yyyy")
                        curmth = curmth + IntPerDur
                    Next
                End If
            End If
            Return BalDtlDet
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function EMI(ByVal principal As Double, ByVal duration As Double, ByVal ROI As Double, ByVal IntFrequency As String) As Double
        Dim EMI1, EMI2, EMI3 As Double
        If IntFrequency = "MLY" Then
            ' IntFrqDur is a class field. A frequency not listed here keeps the value from an
            ' earlier call, or 0 on the first call.
            IntFrqDur = 12

        ElseIf IntFrequency = "QLY" Then
            IntFrqDur = 4
        ElseIf IntFrequency = "HLY" Then
            IntFrqDur = 2
        ElseIf IntFrequency = "YLY" Then
            IntFrqDur = 1
        ElseIf IntFrequency = "DLY" Then
            IntFrqDur = 365
        End If
        Try
            ROI = ROI / 100
            ' This is the standard annuity formula P·r·(1+r)^n / ((1+r)^n − 1), where r is the
            ' periodic rate. For example, 10000 at 12% monthly over 12 periods gives r = 0.01 and
            ' an EMI of about 888.49.
            EMI1 = Math.Pow((1 + (ROI / IntFrqDur)), duration)
            EMI3 = EMI1 * principal * (ROI / IntFrqDur)
            ' A zero rate makes this divisor zero, so the principal is then split evenly across
            ' the periods.
            EMI2 = EMI1 - 1
            If EMI2 = 0 Then
                EMI = principal / duration
            Else
                EMI = EMI3 / EMI2
            End If
            Return EMI
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Information, "EMI DBM Calculations")
        End Try
    End Function
    ''' <summary>
    ''' Simple interest for DurMonth months on an annual percentage rate. For example, 10000 for 3
    ''' months at 12% gives 10000 × 0.25 × 0.12 = 300.
    ''' </summary>
    Public Function SimpleInt(ByVal principal As Double, ByVal DurMonth As Double, ByVal ROI As Double) As Double
        Try
            ROI = ROI / 100
            DurMonth = DurMonth / 12
            SimpleInt = principal * DurMonth * ROI
            Return SimpleInt
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Information, "EMI DBM Calculations")
        End Try
    End Function
    ''' <summary>
    ''' Computes only the rounded equated instalment. The duration arrives in months and is
    ''' converted here to a count of periods.
    ''' </summary>
    Public Function FnEMI(ByVal dblprincipal As Double, ByVal dblduration As Double, ByVal dblROI As Double, ByVal strIntFrequency As String) As String()
        Dim EMI2, EMI3, EMI As Double
        Dim strRetemi(2) As String
        Dim dsEMIDet As New DataSet
        Dim dr As DataRow
        Dim DTCollection As DataColumnCollection
        If strIntFrequency = "MLY" Then
            IntFrqDur = 12
        ElseIf strIntFrequency = "QLY" Then
            IntFrqDur = 4
        ElseIf strIntFrequency = "HLY" Then
            IntFrqDur = 2
        ElseIf strIntFrequency = "YLY" Then
            IntFrqDur = 1
        ElseIf strIntFrequency = "DLY" Then
            IntFrqDur = 365
        End If
        dblduration = FnPeriodCount(dblduration, strIntFrequency)
        Try
            dsEMIDet.DataSetName = "DETAIL"
            dsEMIDet.Tables.Add("TBLRPYDET")
            dr = dsEMIDet.Tables("TBLRPYDET").NewRow
            dsEMIDet.Tables("TBLRPYDET").Rows.Add(dr)
            DTCollection = dsEMIDet.Tables("TBLRPYDET").Columns
            With DTCollection
                .Add("IstRpyMntAmt", Type.GetType("System.Double"))
                .Add("IstRpyMntPrin", Type.GetType("System.Double"))
                .Add("IstRpyMntInt", Type.GetType("System.Double"))
                .Add("RestRpyMntAmt", Type.GetType("System.Double"))
                .Add("RestRpyMntPrin", Type.GetType("System.Double"))
                .Add("RestRpyMntInt", Type.GetType("System.Double"))
            End With
            dblROI = dblROI / 100
            Dim Tmp As Double
            ' Same annuity formula as EMI. Only IstRpyMntAmt is filled, and the other columns stay
            ' null.
            Tmp = Math.Pow((1 + (dblROI / IntFrqDur)), dblduration)
            EMI3 = Tmp * dblprincipal * (dblROI / IntFrqDur)
            EMI2 = Tmp - 1
            EMI = EMI3 / EMI2
            dsEMIDet.Tables("TBLRPYDET").Rows(0)("IstRpyMntAmt") = Math.Round(EMI, 0)
            strRetemi(0) = -1
            strRetemi(1) = objSys.FnDSToXML(dsEMIDet)
            Return strRetemi
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnDBM(ByVal dblprincipal As Double, ByVal dblduration As Double, ByVal dblROI As Double, ByVal strIntFrequency As String) As String()
        Dim EMI1 As Double
        Dim strRet(2) As String
        Dim dsDBMDet As New DataSet
        Dim dr As DataRow
        Dim DTCollection As DataColumnCollection
        Try
            dsDBMDet.DataSetName = "DETAIL"
            dsDBMDet.Tables.Add("TBLRPYDET")
            dr = dsDBMDet.Tables("TBLRPYDET").NewRow
            dsDBMDet.Tables("TBLRPYDET").Rows.Add(dr)
            DTCollection = dsDBMDet.Tables("TBLRPYDET").Columns
            With DTCollection
                .Add("IstRpyMntAmt", Type.GetType("System.Double"))
                .Add("IstRpyMntPrin", Type.GetType("System.Double"))
                .Add("IstRpyMntInt", Type.GetType("System.Double"))
                .Add("RestRpyMntAmt", Type.GetType("System.Double"))
                .Add("RestRpyMntPrin", Type.GetType("System.Double"))
                .Add("RestRpyMntInt", Type.GetType("System.Double"))
            End With

            ' The first instalment here is the principal share alone, and the rate is not used.
            EMI1 = (dblprincipal / dblduration)
            dsDBMDet.Tables("TBLRPYDET").Rows(0)("IstRpyMntAmt") = Math.Round(EMI1, 0)
            strRet(0) = -1  '' sets err no.
            strRet(1) = objSys.FnDSToXML(dsDBMDet)
            Return strRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Computes flat-rate instalments from a duration given as a number of periods. Rounding is on
    ''' by default, and then each later instalment is cut down to a multiple of ten.
    ''' </summary>
    Public Function FnCalcEMIFR(ByVal dblPrincipal As Double, ByVal dblDuration As Double, ByVal dblROI As Double, _
    ByVal strIntFreq As String, Optional ByVal IsFnRoundReq As Boolean = True) As String()
        Dim Totinterest As Double

        Dim strRet(2) As String
        Dim dsEMIFR As New DataSet
        Dim dr As DataRow
        Dim DTCollection As DataColumnCollection
        Dim IntCnt As Integer
        Try
            dsEMIFR.DataSetName = "DETAIL"
            dsEMIFR.Tables.Add("TBLRPYDET")
            dr = dsEMIFR.Tables("TBLRPYDET").NewRow
            dsEMIFR.Tables("TBLRPYDET").Rows.Add(dr)
            DTCollection = dsEMIFR.Tables("TBLRPYDET").Columns
            With DTCollection
                .Add("IstRpyMntAmt", Type.GetType("System.Double"))
                .Add("IstRpyMntPrin", Type.GetType("System.Double"))
                .Add("IstRpyMntInt", Type.GetType("System.Double"))
                .Add("RestRpyMntAmt", Type.GetType("System.Double"))
                .Add("RestRpyMntPrin", Type.GetType("System.Double"))
                .Add("RestRpyMntInt", Type.GetType("System.Double"))
            End With
            '************
            If strIntFreq = "DLY" Then
                IntCnt = 365
            ElseIf strIntFreq = "MLY" Then
                IntCnt = 12
            ElseIf strIntFreq = "QLY" Then
                IntCnt = 4
            ElseIf strIntFreq = "HLY" Then
                IntCnt = 2
            ElseIf strIntFreq = "YLY" Then
                IntCnt = 1
            End If
            '************
            dblROI = dblROI / 100   'Divided to change Percentgae to Rate
            ' This is flat interest on the original principal for every period. For example, 10000
            ' × 12 × 0.12 / 12 = 1200 for twelve monthly periods.
            Totinterest = CDbl(dblPrincipal * dblDuration * dblROI) / (IntCnt)
            If IsFnRoundReq = True Then
                dsEMIFR.Tables("TBLRPYDET").Rows(0)("RestRpyMntAmt") = FnRound((dblPrincipal + Totinterest) / dblDuration, -1)
                dsEMIFR.Tables("TBLRPYDET").Rows(0)("RestRpyMntInt") = FnRound((Totinterest) / dblDuration, -1)
                dsEMIFR.Tables("TBLRPYDET").Rows(0)("RestRpyMntPrin") = FnRound(dsEMIFR.Tables("TBLRPYDET").Rows(0)("RestRpyMntAmt") - dsEMIFR.Tables("TBLRPYDET").Rows(0)("RestRpyMntInt"), -1)

                ' The first instalment takes whatever the rounded-down later instalments leave
                ' over, so all instalments together still equal principal plus total interest. For
                ' example, 10000 at 12% over 12 months gives 11200 − 930 × 11 = 970.
                dsEMIFR.Tables("TBLRPYDET").Rows(0)("IstRpyMntAmt") = (dblPrincipal + Totinterest) - (dsEMIFR.Tables("TBLRPYDET").Rows(0)("RestRpyMntAmt") * (dblDuration - 1))
                ' The same remainder rule applies to interest: 1200 − 100 × 11 = 100. The
                ' principal share of the first instalment is then 970 − 100 = 870, and 870 + 830 ×
                ' 11 = 10000.
                dsEMIFR.Tables("TBLRPYDET").Rows(0)("IstRpyMntInt") = Totinterest - (dsEMIFR.Tables("TBLRPYDET").Rows(0)("RestRpyMntInt") * (dblDuration - 1))
                dsEMIFR.Tables("TBLRPYDET").Rows(0)("IstRpyMntPrin") = dsEMIFR.Tables("TBLRPYDET").Rows(0)("IstRpyMntAmt") - dsEMIFR.Tables("TBLRPYDET").Rows(0)("IstRpyMntInt")

            Else
                ' Without rounding, only the Ist columns are filled and the Rest columns stay
                ' null. EmiDbmList always uses the rounded form.
                dsEMIFR.Tables("TBLRPYDET").Rows(0)("IstRpyMntAmt") = ((dblPrincipal + Totinterest) / dblDuration)
                dsEMIFR.Tables("TBLRPYDET").Rows(0)("IstRpyMntPrin") = ((dblPrincipal) / dblDuration)
                dsEMIFR.Tables("TBLRPYDET").Rows(0)("IstRpyMntInt") = (Totinterest) / dblDuration
            End If

            strRet(0) = -1  '' sets err no.
            strRet(1) = objSys.FnDSToXML(dsEMIFR)
            Return strRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    Private Function FnRound(ByVal dblRoundval As Double, Optional ByVal dblDigit As Integer = 0) _
                                As Object
        Try
            Dim TmpNo As Double
            If dblDigit < 0 Then
                ' A negative dblDigit rounds to a whole number and then drops the remainder modulo
                ' 10 × |dblDigit|, so -1 always moves down to a multiple of ten. For example,
                ' 933.33 becomes 933, and 933 − 3 gives 930.
                TmpNo = CDbl(Math.Round(dblRoundval, 0) - (Math.Round(dblRoundval, 0) Mod (10 * (Math.Abs(dblDigit)))))
            Else
                TmpNo = Math.Round(dblRoundval, dblDigit)
            End If
            Return TmpNo    'Modified For Accepting unit of Rounding
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Converts the term and dispatches by method. Any RepaymentMethod other than EFI or EFIFR is
    ''' sent to FnDBM.
    ''' </summary>
    Public Function FnCalcRepayments(ByVal RepaymentMethod As String, ByVal dblPrincipal As Double, ByVal dblDurationYr As Double, _
    ByVal dblDurationMnth As Double, ByVal dblDurationDay As Double, _
    ByVal dblROI As Double, ByVal strIntFrequency As String) As String()
        Dim strRet(2) As String
        Try
            Dim dblDuration As Double

            If strIntFrequency = "DLY" Then
                dblDuration = Math.Round((dblDurationYr * 365) + (dblDurationMnth * 30) + (dblDurationDay))
            ElseIf strIntFrequency = "MLY" Or strIntFrequency = "QLY" Or strIntFrequency = "HLY" Or strIntFrequency = "YLY" Then
                dblDuration = Math.Round((dblDurationYr * 12) + (dblDurationMnth) + (dblDurationDay / 30))
            End If

            If RepaymentMethod = "EFI" Then
                strRet = FnEMI(dblPrincipal, dblDuration, dblROI, strIntFrequency)
            ElseIf RepaymentMethod = "EFIFR" Then
                strRet = FnCalcEMIFR(dblPrincipal, FnPeriodCount(dblDuration, strIntFrequency), dblROI, strIntFrequency)
            Else
                strRet = FnDBM(dblPrincipal, FnPeriodCount(dblDuration, strIntFrequency), dblROI, strIntFrequency)
            End If
            Return strRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' A duration in months as a number of quarterly, half-yearly or yearly periods; for any other
    ''' frequency it stays as it is.
    ''' </summary>
    Private Function FnPeriodCount(ByVal dblDuration As Double, ByVal strIntFrequency As String) As Double
        If strIntFrequency = "QLY" Then
            Return dblDuration / 3
        ElseIf strIntFrequency = "HLY" Then
            Return dblDuration / 6
        ElseIf strIntFrequency = "YLY" Then
            Return dblDuration / 12
        End If
        Return dblDuration
    End Function

End Class
End Namespace

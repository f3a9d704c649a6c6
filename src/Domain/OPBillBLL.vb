Namespace Cylaza.Mediware.CAS.Domain
    Public Class OPBillBLL
        Public Function GetDoctor(ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetCustomer(ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRPDoctor(ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRPCustomer(ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRPSalutation(ByVal condition As String, ByVal orderBy As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRPPattype(ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRPDiscountAuthority(ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRPDiscountCategory(ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>A bill's lines: procedure, gross (rate times quantity), discount, refund and net.</summary>
        Public Function GetConsoleBillDetail(ByVal opcSlno As String) As DataTable
            Return DataAccess.GetDataTable("SELECT PROCEDUREMAST.PCC_DESC, OPBILLDETL.OPDN_RATE * OPBILLDETL.OPDN_QTY AS gross, OPBILLDETL.OPDN_DISCOUNT, OPBILLDETL.OPDN_REFUND, " &
                "OPBILLDETL.OPDN_RATE * OPBILLDETL.OPDN_QTY - OPBILLDETL.OPDN_DISCOUNT - OPBILLDETL.OPDN_REFUND AS net " &
                "FROM OPBILLDETL JOIN PROCEDUREMAST ON PROCEDUREMAST.PC_CODE = OPBILLDETL.PC_CODE " &
                "WHERE OPBILLDETL.OPC_SLNO = @opcSlno ORDER BY OPBILLDETL.OPDN_SLNO", "@opcSlno", opcSlno)
        End Function

        ''' <summary>The hospital's receipts dated from fromDate to the whole of toDate; SA_CODE carries the salutation's alias.</summary>
        Public Function Get_BillList(ByVal mhCode As String, ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return DataAccess.GetDataTable("SELECT OPRECEIPT.PT_NO, OPRECEIPT.RPC_SLNO, OPRECEIPT.RP_NO, OPRECEIPT.RPD_DATE, OPRECEIPT.RPC_CACR, PATIENT.PTC_PATIENTIMAGENAME, " &
                "SALUTATION.SAC_ALIAS AS SA_CODE, PATIENT.PTC_PTNAME, OPRECEIPT.RPN_NETAMT AS TotAmount, USERS.USC_NAME, OPRECEIPT.RPC_CANCEL " &
                "FROM OPRECEIPT JOIN PATIENT ON PATIENT.PT_NO = OPRECEIPT.PT_NO LEFT JOIN SALUTATION ON SALUTATION.SA_CODE = PATIENT.SA_CODE " &
                "LEFT JOIN USERS ON USERS.US_CODE = OPRECEIPT.US_CODE " &
                "WHERE OPRECEIPT.MH_CODE = @mhCode AND TRUNC(OPRECEIPT.RPD_DATE) BETWEEN @fromDate AND @toDate ORDER BY OPRECEIPT.RPD_DATE, OPRECEIPT.RP_NO",
                "@mhCode", mhCode, "@fromDate", fromDate.Date, "@toDate", toDate.Date)
        End Function

        ''' <summary>The refunds on the hospital's receipts dated from fromDate to the whole of toDate.</summary>
        Public Function Get_BillRefundList(ByVal mhCode As String, ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return DataAccess.GetDataTable("SELECT OPRECEIPTREFUND.RFC_SLNO, OPRECEIPTREFUND.RPC_SLNO, OPRECEIPTREFUND.RF_NO, OPRECEIPTREFUND.RFD_DATE, OPRECEIPTREFUND.RFC_CACR, " &
                "OPRECEIPT.PT_NO, PATIENT.PTC_PATIENTIMAGENAME, SALUTATION.SAC_ALIAS AS SA_CODE, PATIENT.PTC_PTNAME AS PTC_NAME, OPRECEIPTREFUND.RFN_NETAMT, OPRECEIPTREFUND.RFN_TOTTAX, " &
                "USERS.USC_NAME, OPRECEIPTREFUND.RFC_CANCEL " &
                "FROM OPRECEIPTREFUND JOIN OPRECEIPT ON OPRECEIPT.RPC_SLNO = OPRECEIPTREFUND.RPC_SLNO JOIN PATIENT ON PATIENT.PT_NO = OPRECEIPT.PT_NO " &
                "LEFT JOIN SALUTATION ON SALUTATION.SA_CODE = PATIENT.SA_CODE LEFT JOIN USERS ON USERS.US_CODE = OPRECEIPTREFUND.US_CODE " &
                "WHERE OPRECEIPT.MH_CODE = @mhCode AND TRUNC(OPRECEIPTREFUND.RFD_DATE) BETWEEN @fromDate AND @toDate ORDER BY OPRECEIPTREFUND.RFD_DATE, OPRECEIPTREFUND.RF_NO",
                "@mhCode", mhCode, "@fromDate", fromDate.Date, "@toDate", toDate.Date)
        End Function

        ''' <summary>The out-patient bills, with patient and doctor, that satisfy the page's whole condition.</summary>
        Public Function GetOPBill(ByVal condition As String) As DataTable
            Return DataAccess.GetDataTable("SELECT OPBILLMAST.OPD_DATE, OPBILLMAST.OP_VISTNO, OPBILLMAST.OP_NO, OPBILLMAST.OPC_SLNO, OPBILLMAST.OPC_CACR, OPBILLMAST.PT_NO, " &
                "SALUTATION.SAC_ALIAS, PATIENT.PTC_PTNAME, DOCTOR.DOC_NAME AS Doc_Name, OPBILLMAST.DO_CODE, OPBILLMAST.OPN_PTPAYABLE AS PTPAYABLE, OPBILLMAST.OPN_CREDIT, " &
                "OPBILLMAST.OPN_CRRECVD, OPBILLMAST.OPN_NETAMT, OPBILLMAST.OPN_CANCEL, OPBILLMAST.OPC_SPLIT AS Split, PATIENT.PTC_PATIENTIMAGENAME AS PATIENTPHOTO " &
                "FROM OPBILLMAST JOIN PATIENT ON PATIENT.PT_NO = OPBILLMAST.PT_NO LEFT JOIN SALUTATION ON SALUTATION.SA_CODE = PATIENT.SA_CODE " &
                "LEFT JOIN DOCTOR ON DOCTOR.DO_CODE = OPBILLMAST.DO_CODE " &
                "WHERE " & condition & " ORDER BY OPBILLMAST.OPD_DATE, OPBILLMAST.OP_NO")
        End Function

        ''' <summary>The due collections made on a bill.</summary>
        Public Function GetDueCollectionDetailsForPrint(ByVal opcSlno As String) As DataTable
            Return DataAccess.GetDataTable("SELECT DC_SLNO, DCD_DATE, DCN_AMOUNT FROM OPDUECOLLECTION WHERE OPC_SLNO = @opcSlno ORDER BY DCD_DATE", "@opcSlno", opcSlno)
        End Function

        ''' <summary>Employees with designation, department and company; the page's condition starts with "And".</summary>
        Public Function GetEmployeeWiseDetails(ByVal condition As String) As DataTable
            Return DataAccess.GetDataTable("SELECT Employmast.EMC_ALIAS AS Emc_Alias, Employmast.EMC_NAME AS Emc_Name, Employmast.EMD_DOJ AS Emd_Doj, DESIGNATION.DSC_DESC AS Dsc_Desc, " &
                "Employmast.EMN_AGEYRS AS Emn_Ageyrs, DEPARTMENT.DPC_DESC AS Dpc_Desc, COMPANY.COC_NAME AS Coc_Name " &
                "FROM EMPLOYMAST Employmast LEFT JOIN DESIGNATION ON DESIGNATION.DS_CODE = Employmast.DS_CODE " &
                "LEFT JOIN DEPARTMENT ON DEPARTMENT.DP_CODE = Employmast.DP_CODE LEFT JOIN COMPANY ON COMPANY.CO_CODE = Employmast.CO_CODE " &
                "WHERE 1 = 1 " & condition & " ORDER BY Employmast.EMC_NAME")
        End Function

        Public Function GetAppointmentDetails(ByVal hoCode As String, ByVal doCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal ptNo As String, ByVal ptName As String) As DataTable
            ' The bookings of the hospital from fromDate to the end of toDate; doctor code empty or "0" means every doctor.
            Return DataAccess.GetDataTable("SELECT A.APBK_SLNO, A.APBK_APPHOSPITALCODE, A.APBK_DOCTORCODE, A.APBK_APPDATE, A.APBK_APPFROM, A.APBK_APPTOKEN, A.APBK_PTNO, A.APBK_PTNAME, A.APBK_PTMOBILE," &
                " A.APBK_APPCONFIRM, A.APBK_APPARRIVALMARK, A.APBK_APPCANCEL, A.APBK_APPSTANDBY, A.APBK_APPREMARKS, NVL(P.PTN_YEARAGE, A.APBK_YEARAGE) AS YEARAGE, P.PTN_MONTHAGE AS MONTHAGE," &
                " P.PTN_DAYAGE AS DAYAGE, NVL(P.PTC_SEX, A.APBK_SEX) AS SEX, N.NCC_NATION AS Nationality, D.DOC_NAME, P.PTC_PATIENTIMAGENAME AS PATIENTPHOTO, P.PTC_LOPHONE" &
                " FROM APPBOOKING A LEFT JOIN PATIENT P ON P.PT_NO = A.APBK_PTNO LEFT JOIN NATIONALITY N ON N.NC_CODE = P.NC_CODE LEFT JOIN DOCTOR D ON D.DO_CODE = A.APBK_DOCTORCODE" &
                " WHERE A.APBK_APPHOSPITALCODE = @hoCode AND A.APBK_APPDATE >= @fromDate AND A.APBK_APPDATE < @toDate" &
                " AND (@doCode IS NULL OR @doCode = '' OR @doCode = '0' OR A.APBK_DOCTORCODE = @doCode)" &
                " AND (@ptNo IS NULL OR @ptNo = '' OR A.APBK_PTNO = @ptNo)" &
                " AND (@ptName IS NULL OR @ptName = '' OR UPPER(A.APBK_PTNAME) LIKE '%' || UPPER(@ptName) || '%')",
                "@hoCode", hoCode, "@fromDate", fromDate.Date, "@toDate", toDate.Date.AddDays(1), "@doCode", doCode, "@ptNo", ptNo, "@ptName", ptName)
        End Function

        Public Function GetOutPatientList(ByVal doCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal status As String) As DataTable
            ' The visits from fromDate to the end of toDate; doctor code empty or "0" means every doctor, an empty status every status.
            Return DataAccess.GetDataTable("SELECT V.VSC_SLNO, V.VSC_SLNO AS VSC_SLNOUNIQ, V.PT_NO, V.DO_CODE, V.VSC_STATUS, V.VSC_REOPENSTATUS, V.VSC_FIRST, V.VSC_ENT, V.VSN_TOKEN, V.VSN_SERIALNO," &
                " V.VSD_DATE, V.VSD_APPDATETIME, V.VSD_CONSULTSTART AS ConsultStartTime, V.VSC_INSSLNO AS INS_SLNO, V.SC_CODE AS SchemeCode, V.VSC_EMERGENCY AS EMERGENCY," &
                " V.VSC_EMERGENCYVISIT AS EMERGENCY_VISIT, V.APBK_SLNO AS Bk_Slno, V.VSC_FOLLOWUP AS Vsc_Followup, P.PT_CODE AS pttype, P.PTC_INFECTSTATUS AS InfectStatus," &
                " P.PTC_MOBILE, P.PTN_YEARAGE, P.PTN_MONTHAGE AS MONTHAGE, P.PTN_DAYAGE AS DAYAGE, P.PTC_SEX, P.PTC_PTNAME AS PATIENTNAME, P.PTC_PATIENTIMAGENAME AS PATIENTPHOTO," &
                " S.SAC_ALIAS, N.NCC_NATION AS Nationality, D.DOC_NAME" &
                " FROM VISITDETL V JOIN PATIENT P ON P.PT_NO = V.PT_NO LEFT JOIN SALUTATION S ON S.SA_CODE = P.SA_CODE LEFT JOIN NATIONALITY N ON N.NC_CODE = P.NC_CODE" &
                " LEFT JOIN DOCTOR D ON D.DO_CODE = V.DO_CODE" &
                " WHERE V.VSD_DATE >= @fromDate AND V.VSD_DATE < @toDate" &
                " AND (@doCode IS NULL OR @doCode = '' OR @doCode = '0' OR V.DO_CODE = @doCode)" &
                " AND (@status IS NULL OR @status = '' OR V.VSC_STATUS = @status)",
                "@fromDate", fromDate.Date, "@toDate", toDate.Date.AddDays(1), "@doCode", doCode, "@status", status)
        End Function

        Public Function GetClinicWiseNewOld(ByVal hoCode As String) As String
            Dim dt As DataTable = DataAccess.GetDataTable("SELECT MHC_CLINICWISENEWOLD FROM HOSPITAL WHERE MH_CODE = @hoCode", "@hoCode", hoCode)
            If dt.Rows.Count = 0 Then Return ""
            Return Convert.ToString(dt.Rows(0)("MHC_CLINICWISENEWOLD"))
        End Function

        Public Function GetPatientAppointmentNotes(ByVal bookingSlno As String) As DataTable
            Return DataAccess.GetDataTable("SELECT APBK_PTNO AS PT_NO, APBK_APPREMARKS AS PTC_REMARKS FROM APPBOOKING WHERE APBK_SLNO = @bookingSlno", "@bookingSlno", bookingSlno)
        End Function
    End Class
End Namespace

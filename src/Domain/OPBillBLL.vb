Namespace Cylaza.Mediware.CAS.Domain
    Public Class OPBillBLL
        ''' <summary>The active doctors meeting the page's condition (it begins with "and"), by name.</summary>
        Public Function GetDoctor(ByVal condition As String) As DataTable
            Return DataAccess.GetDataTable("SELECT DOCTOR.DOC_NAME, DOCTOR.DO_CODE FROM DOCTOR WHERE DOCTOR.DOC_STATUS = 'Y' " & condition & " ORDER BY DOCTOR.DOC_NAME")
        End Function

        ''' <summary>The customers meeting the page's condition (it begins with "and"), by name.</summary>
        Public Function GetCustomer(ByVal condition As String) As DataTable
            Return DataAccess.GetDataTable("SELECT CUSTOMER.CUC_NAME, CUSTOMER.CU_CODE, CUSTOMER.CUC_BLACKLISTED FROM CUSTOMER WHERE 1 = 1 " & condition & " ORDER BY CUSTOMER.CUC_NAME")
        End Function

        ''' <summary>The active doctors, one row a hospital they work in (DOCTOR_MULTI), meeting the page's condition (it begins with "and"), with their tax.</summary>
        Public Function GetRPDoctor(ByVal condition As String) As DataTable
            Return DataAccess.GetDataTable("SELECT DOCTOR.DOC_NAME, DOCTOR.DO_CODE, DOCTOR.DOC_TAXCODE, TAXMASTER.TXC_DESC, TAXMASTER.TXN_SALPER, DOCTOR.DON_TAXSPLITPER" & _
                " FROM DOCTOR JOIN DOCTOR_MULTI ON DOCTOR_MULTI.DO_CODE = DOCTOR.DO_CODE" & _
                " LEFT JOIN TAXMASTER ON TAXMASTER.TX_CODE = DOCTOR.DOC_TAXCODE" & _
                " WHERE DOCTOR.DOC_STATUS = 'Y' " & condition & " ORDER BY DOCTOR.DOC_NAME")
        End Function

        ''' <summary>The customers, one row a hospital they are served in (CUSTOMER_MULTI), meeting the page's condition (it begins with "and").</summary>
        Public Function GetRPCustomer(ByVal condition As String) As DataTable
            Return DataAccess.GetDataTable("SELECT CUSTOMER.CUC_NAME, CUSTOMER.CU_CODE, CUSTOMER.CUC_BLACKLISTED FROM CUSTOMER" & _
                " JOIN CUSTOMER_MULTI ON CUSTOMER_MULTI.CU_CODE = CUSTOMER.CU_CODE WHERE 1 = 1 " & condition & " ORDER BY CUSTOMER.CUC_NAME")
        End Function

        ''' <summary>The salutations meeting the page's condition (it begins with "and"), by alias.</summary>
        Public Function GetRPSalutation(ByVal condition As String, ByVal orderBy As String) As DataTable
            Return DataAccess.GetDataTable("SELECT SALUTATION.SAC_ALIAS, SALUTATION.SA_CODE FROM SALUTATION WHERE 1 = 1 " & condition & " ORDER BY SALUTATION.SAC_ALIAS")
        End Function

        ''' <summary>The patient types meeting the page's condition (it begins with "and"), by name.</summary>
        Public Function GetRPPattype(ByVal condition As String) As DataTable
            Return DataAccess.GetDataTable("SELECT PATTYPE.PTC_DESC, PATTYPE.PT_CODE FROM PATTYPE WHERE 1 = 1 " & condition & " ORDER BY PATTYPE.PTC_DESC")
        End Function

        ''' <summary>The discount authorities meeting the page's condition (it begins with "and"), by name.</summary>
        Public Function GetRPDiscountAuthority(ByVal condition As String) As DataTable
            Return DataAccess.GetDataTable("SELECT DISCOUNTAUTHORITY.DAC_DESC, DISCOUNTAUTHORITY.DA_CODE FROM DISCOUNTAUTHORITY WHERE 1 = 1 " & condition & " ORDER BY DISCOUNTAUTHORITY.DAC_DESC")
        End Function

        ''' <summary>The discount categories meeting the page's condition (it begins with "and"), by name.</summary>
        Public Function GetRPDiscountCategory(ByVal condition As String) As DataTable
            Return DataAccess.GetDataTable("SELECT DISCOUNTCATEGORY.DCC_DESC, DISCOUNTCATEGORY.DC_CODE FROM DISCOUNTCATEGORY WHERE 1 = 1 " & condition & " ORDER BY DISCOUNTCATEGORY.DCC_DESC")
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

        ''' <summary>The bookings of the hospital from fromDate to the end of toDate; doctor code empty or "0" means every doctor.</summary>
        Public Function GetAppointmentDetails(ByVal hoCode As String, ByVal doCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal ptNo As String, ByVal ptName As String) As DataTable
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

        ''' <summary>The visits from fromDate to the end of toDate; doctor code empty or "0" means every doctor.</summary>
        Public Function GetOutPatientList(ByVal doCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal status As String) As DataTable
            Return DataAccess.GetDataTable("SELECT V.VSC_SLNO, V.VSC_SLNO AS VSC_SLNOUNIQ, V.PT_NO, V.DO_CODE, V.VSC_STATUS, V.VSC_REOPENSTATUS, V.VSC_FIRST, V.VSC_ENT, V.VSN_TOKEN, V.VSN_SERIALNO," &
                " V.VSD_DATE, V.VSD_APPDATETIME, V.VSD_CONSULTSTART AS ConsultStartTime, V.VSC_INSSLNO AS INS_SLNO, V.SC_CODE AS SchemeCode, V.VSC_EMERGENCY AS EMERGENCY," &
                " V.VSC_EMERGENCYVISIT AS EMERGENCY_VISIT, V.APBK_SLNO AS Bk_Slno, V.VSC_FOLLOWUP AS Vsc_Followup, P.PT_CODE AS pttype, P.PTC_INFECTSTATUS AS InfectStatus," &
                " P.PTC_MOBILE, P.PTN_YEARAGE, P.PTN_MONTHAGE AS MONTHAGE, P.PTN_DAYAGE AS DAYAGE, P.PTC_SEX, P.PTC_PTNAME AS PATIENTNAME, P.PTC_PATIENTIMAGENAME AS PATIENTPHOTO," &
                " S.SAC_ALIAS, N.NCC_NATION AS Nationality, D.DOC_NAME" &
                " FROM VISITDETL V JOIN PATIENT P ON P.PT_NO = V.PT_NO LEFT JOIN SALUTATION S ON S.SA_CODE = P.SA_CODE LEFT JOIN NATIONALITY N ON N.NC_CODE = P.NC_CODE" &
                " LEFT JOIN DOCTOR D ON D.DO_CODE = V.DO_CODE" &
                " WHERE V.VSD_DATE >= @fromDate AND V.VSD_DATE < @toDate" &
                " AND (@doCode IS NULL OR @doCode = '' OR @doCode = '0' OR V.DO_CODE = @doCode)",
                "@fromDate", fromDate.Date, "@toDate", toDate.Date.AddDays(1), "@doCode", doCode)
        End Function

        ''' <summary>The hospital's MHC_CLINICWISENEWOLD flag; empty for an unknown hospital.</summary>
        Public Function GetClinicWiseNewOld(ByVal hoCode As String) As String
            Dim dt As DataTable = DataAccess.GetDataTable("SELECT MHC_CLINICWISENEWOLD FROM HOSPITAL WHERE MH_CODE = @hoCode", "@hoCode", hoCode)
            If dt.Rows.Count = 0 Then Return ""
            Return Convert.ToString(dt.Rows(0)("MHC_CLINICWISENEWOLD"))
        End Function

        ''' <summary>The booking's patient and its remarks.</summary>
        Public Function GetPatientAppointmentNotes(ByVal bookingSlno As String) As DataTable
            Return DataAccess.GetDataTable("SELECT APBK_PTNO AS PT_NO, APBK_APPREMARKS AS PTC_REMARKS FROM APPBOOKING WHERE APBK_SLNO = @bookingSlno", "@bookingSlno", bookingSlno)
        End Function

        ''' <summary>
        ''' The hospital's procedures whose name holds the word, of the outlet when one is given, leaving out those
        ''' blocked for billing in the hospital when billableOnly; each at the insurer's rate for it, else the
        ''' scheme's, else the general rate (PCN_RATE).
        ''' </summary>
        Public Function GetRPProcedure(ByVal mhCode As String, ByVal ouCode As String, ByVal sWord As String, ByVal scCode As String, ByVal inCode As String, ByVal billableOnly As Boolean) As DataTable
            Dim sql As String = "SELECT P.PCC_DESC, P.PC_CODE, COALESCE(I.IRN_RATE, S.SRN_RATE, P.PCN_RATE) AS PCN_RATE FROM PROCEDUREMAST P" & _
                " JOIN PROCEDURE_MULTI M ON M.PC_CODE = P.PC_CODE AND M.MH_CODE = @mhCode" & _
                " LEFT JOIN SCHEMERATE S ON S.PC_CODE = P.PC_CODE AND S.SC_CODE = @scCode" & _
                " LEFT JOIN INSURANCERATE I ON I.PC_CODE = P.PC_CODE AND I.IN_CODE = @inCode" & _
                " WHERE UPPER(P.PCC_DESC) LIKE '%' || UPPER(@word) || '%'"
            If Not String.IsNullOrEmpty(ouCode) Then sql &= " AND EXISTS (SELECT 1 FROM PROCEDURE_OUTLET O WHERE O.PC_CODE = P.PC_CODE AND O.OU_CODE = @ouCode)"
            If billableOnly Then sql &= " AND M.PMC_BLOCKBILL = 'N'"
            Return DataAccess.GetDataTable(sql & " ORDER BY P.PCC_DESC", "@mhCode", mhCode, "@scCode", scCode, "@inCode", inCode, "@word", sWord, "@ouCode", ouCode)
        End Function
    End Class
End Namespace

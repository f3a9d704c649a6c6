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
            Throw New NotImplementedException()
        End Function

        Public Function GetOutPatientList(ByVal doCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal status As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetClinicWiseNewOld(ByVal hoCode As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function GetPatientAppointmentNotes(ByVal bookingSlno As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace

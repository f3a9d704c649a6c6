Namespace Cylaza.Mediware.CAS.Domain
    Public Class PatientFeedBackBLL
        ''' <summary>
        ''' The feedbacks of one type (I or O) as rows of alias A, for the user's rights. The range is
        ''' on consultOrDischDate (the visit date of an O feedback, the discharge date of an I one) and
        ''' applies only when flag is empty: "NoFilter" and a patient flag take every date. status ""
        ''' or "All" takes every row, "PendingAll" those not closed, "ActionPending" those neither
        ''' cancelled nor closed, and any other status starting with "P" (as "PAll") the pending ones.
        ''' The condition, when given, is added with AND.
        ''' </summary>
        Public Function GetFeedBackList(ByVal userCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal type As String, ByVal status As String, ByVal patientId As String, ByVal flag As String, Optional ByVal condition As String = "") As DataTable
            Dim sql As String = "SELECT A.* FROM (SELECT PFBMAST.PFB_SLNO, PFBMAST.PT_NO fb_PtNo, PATIENT.PTC_PTNAME fb_PtName, SALUTATION.SAC_ALIAS fb_AliasName," &
                " PFBMAST.PFB_TYPE fb_Type, PFBMAST.IP_NO fb_IpNo, PATIENT.PTC_MOBILE fb_PtMob, PFBMAST.PFB_DATE fb_editDate," &
                " IPADMISS.IPD_DATE fb_AdmnDate, IPADMISS.IPD_DISC fb_DiscDate, IPADMISS.IPD_DISC DISC_DATE," &
                " CASE WHEN PFBMAST.PFB_TYPE = 'O' THEN VISITDETL.VSD_DATE ELSE IPADMISS.IPD_DISC END consultOrDischDate," &
                " PFBMAST.PFB_SLNO fb_pfbSlNo, PFBMAST.PFF_SLNO fb_formSlNo, PFFORM.FBC_FORMNAME," &
                " PFBMAST.PFB_PEND_STATUS fb_PendStatus, PFBMAST.PFB_ACTION_STATUS fb_ActionStatus, PFBMAST.PFB_CANC_STATUS fb_CancStatus, PFBMAST.PFB_CLOSED_STATUS fb_ClosedStatus," &
                " PATIENT.PTN_YEARAGE YearAge, PATIENT.PTN_MONTHAGE MonthAge, PATIENT.PTN_DAYAGE DayAge, PATIENT.PTC_SEX Sex, PATIENT.PTC_PATIENTIMAGENAME PATIENTPHOTO," &
                " CASE WHEN (PFBMAST.PFB_TYPE = 'O' AND PATIENT.PT_CODE IN (SELECT PTC_CODE FROM OPDMASTER WHERE OPDC_CODE IN (SELECT OPDC_CODE FROM PFOPDTYPERIGHTS WHERE EM_CODE IN (SELECT EM_CODE FROM USEREMPLINK WHERE US_CODE = @userCode))))" &
                " OR (PFBMAST.PFB_TYPE <> 'O' AND IPADMISS.BD_CODE IN (SELECT BD_CODE FROM PFROOMRIGHTS WHERE EM_CODE IN (SELECT EM_CODE FROM USEREMPLINK WHERE US_CODE = @userCode)))" &
                " THEN 'true' ELSE 'false' END rights" &
                " FROM PFBMAST INNER JOIN PATIENT ON PATIENT.PT_NO = PFBMAST.PT_NO" &
                " LEFT JOIN SALUTATION ON SALUTATION.SA_CODE = PATIENT.SA_CODE" &
                " LEFT JOIN IPADMISS ON IPADMISS.IP_NO = PFBMAST.IP_NO" &
                " LEFT JOIN VISITDETL ON VISITDETL.VSC_SLNO = PFBMAST.VSC_SLNO" &
                " LEFT JOIN PFFORM ON PFFORM.PFF_SLNO = PFBMAST.PFF_SLNO) A" &
                " WHERE A.fb_Type = @type"
            If flag = "" Then
                sql &= " AND TRUNC(A.consultOrDischDate) BETWEEN @fromDate AND @toDate"
            End If
            If patientId <> "" Then
                sql &= " AND A.fb_PtNo = @patientId"
            End If
            Select Case status
                Case "", "All"
                Case "PendingAll"
                    sql &= " AND A.fb_ClosedStatus = 'N'"
                Case "ActionPending"
                    sql &= " AND A.fb_CancStatus = 'N' AND A.fb_ClosedStatus = 'N'"
                Case Else
                    If status.StartsWith("P") Then
                        sql &= " AND A.fb_PendStatus = 'Y'"
                    End If
            End Select
            If condition <> "" Then
                sql &= " AND " & condition
            End If
            sql &= " ORDER BY A.consultOrDischDate, A.PFB_SLNO"
            Return DataAccess.GetDataTable(sql, "@userCode", userCode, "@type", type, "@fromDate", fromDate.Date, "@toDate", toDate.Date, "@patientId", patientId)
        End Function

        ''' <summary>
        ''' The visits the condition (starting with AND, naming PATIENT, DOCTOR and visitdetl) selects;
        ''' VSD_DATE comes back as dd-MM-yyyy text, VISIT as the arrival time, count as the visit's
        ''' feedbacks, by visit date.
        ''' </summary>
        Public Function GetOutPatientList(ByVal condition As String, ByVal orderBy As String) As DataTable
            Dim sql As String = "SELECT VISITDETL.PT_NO, PATIENT.PTC_PATIENTIMAGENAME PATIENTPHOTO, SALUTATION.SAC_ALIAS sac_alias, PATIENT.PTC_PTNAME PATIENTNAME," &
                " PATIENT.PTN_YEARAGE, PATIENT.PTN_MONTHAGE MONTHAGE, PATIENT.PTN_DAYAGE DAYAGE, PATIENT.PTC_SEX, VISITDETL.VSC_FIRST," &
                " NATIONALITY.NCC_NATION Nationality, VISITDETL.VSN_TOKEN vsn_token, TO_CHAR(VISITDETL.VSD_DATE, 'HH24:MI') VISIT," &
                " VISITDETL.VSC_STATUS, VISITDETL.VSC_SLNO vsc_slno, VISITDETL.DO_CODE do_Code, DOCTOR.DOC_NAME DoctorName, DEPARTMENT.DPC_DESC Department," &
                " TO_CHAR(VISITDETL.VSD_DATE, 'DD-MM-YYYY') VSD_DATE," &
                " (SELECT COUNT(*) FROM PFBMAST WHERE PFBMAST.VSC_SLNO = VISITDETL.VSC_SLNO) count" &
                " FROM VISITDETL INNER JOIN PATIENT ON PATIENT.PT_NO = VISITDETL.PT_NO" &
                " LEFT JOIN SALUTATION ON SALUTATION.SA_CODE = PATIENT.SA_CODE" &
                " LEFT JOIN NATIONALITY ON NATIONALITY.NC_CODE = PATIENT.NC_CODE" &
                " LEFT JOIN DOCTOR ON DOCTOR.DO_CODE = VISITDETL.DO_CODE" &
                " LEFT JOIN SPECIALITY ON SPECIALITY.SP_CODE = DOCTOR.SP_CODE" &
                " LEFT JOIN DEPARTMENT ON DEPARTMENT.DP_CODE = SPECIALITY.DP_CODE" &
                " WHERE 1 = 1 " & condition &
                " ORDER BY VISITDETL.VSD_DATE, VISITDETL.VSC_SLNO"
            Return DataAccess.GetDataTable(sql)
        End Function

        ''' <summary>The visits the condition selects; the condition carries the date.</summary>
        Public Function GetOutPatientList(ByVal visitDate As Date, ByVal condition As String) As DataTable
            Return GetOutPatientList(condition, "")
        End Function

        ''' <summary>
        ''' The admissions the condition (starting with AND, naming IPADMISS and BED) selects, with
        ''' count as the admission's feedbacks. The condition carries the date, so fromDate (a Date or
        ''' the page's text, maybe empty) is not read.
        ''' </summary>
        Public Function GetInPatientListFrontDesk(ByVal fromDate As Object, ByVal condition As String) As DataTable
            Dim sql As String = "SELECT IPADMISS.PT_NO pt_no, PATIENT.PTC_PATIENTIMAGENAME PatientPhoto, PATIENT.PTC_PTNAME PatientName," &
                " PATIENT.PTN_YEARAGE, PATIENT.PTN_MONTHAGE, PATIENT.PTN_DAYAGE, PATIENT.PTC_SEX, PATIENT.PTC_MOBILE, IPADMISS.IP_NO," &
                " BED.BDC_DESC BedNo, BED.BDC_ROOMTYPE RoomType, IPADMISS.IPD_DATE AdmitDate, IPADMISS.IPD_DISC DiscDate, DOCTOR.DOC_NAME DoctorName," &
                " (SELECT COUNT(*) FROM PFBMAST WHERE PFBMAST.IP_NO = IPADMISS.IP_NO) count" &
                " FROM IPADMISS INNER JOIN PATIENT ON PATIENT.PT_NO = IPADMISS.PT_NO" &
                " LEFT JOIN BED ON BED.BD_CODE = IPADMISS.BD_CODE" &
                " LEFT JOIN DOCTOR ON DOCTOR.DO_CODE = IPADMISS.DO_CODE" &
                " WHERE 1 = 1 " & condition &
                " ORDER BY IPADMISS.IPD_DATE, IPADMISS.IP_NO"
            Return DataAccess.GetDataTable(sql)
        End Function

        ''' <summary>The options the condition (on PFC_OPTION) selects, in option order.</summary>
        Public Function GetOptions(ByVal condition As String) As DataTable
            Return DataAccess.GetDataTable("SELECT PFC_OPTION, PFOP_SLNO FROM PFOPTION WHERE " & condition & " ORDER BY PFC_OPTION")
        End Function
    End Class
End Namespace

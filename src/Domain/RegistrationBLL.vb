Namespace Cylaza.Mediware.CAS.Domain
    Public Class RegistrationBLL
        ''' <summary>The hospital's active consulting doctors whose name holds the word, of the department when one is given.</summary>
        Public Function GetDoctorsForConsulting(ByVal mhCode As String, ByVal sWord As String, ByVal dpCode As String, ByVal from As String) As DataTable
            Dim sql As String = "SELECT D.DOC_NAME, D.DO_CODE, D.DON_REGFEE AS docregfee, P.DPC_DESC AS dpc_desc, D.DP_CODE, P.DPC_PTNOSTARTCHAR" & _
                " FROM DOCTOR D JOIN DOCTOR_MULTI M ON M.DO_CODE = D.DO_CODE AND M.MH_CODE = @mhCode" & _
                " LEFT JOIN DEPARTMENT P ON P.DP_CODE = D.DP_CODE" & _
                " WHERE D.DOC_STATUS = 'Y' AND D.DOC_CONSULTING = 'Y' AND UPPER(D.DOC_NAME) LIKE '%' || UPPER(@word) || '%'"
            If Not String.IsNullOrEmpty(dpCode) Then sql &= " AND D.DP_CODE = @dpCode"
            Return DataAccess.GetDataTable(sql & " ORDER BY D.DOC_NAME", "@mhCode", mhCode, "@word", sWord, "@dpCode", dpCode)
        End Function

        ''' <summary>The sessions the doctor consults in the hospital whose name holds the word.</summary>
        Public Function GetDoctorsession(ByVal sWord As String, ByVal mhCode As String, ByVal doCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT S.CSC_DESC, S.CS_CODE FROM CONSULTSESSION S" & _
                " JOIN DOCTORSESSION DS ON DS.CS_CODE = S.CS_CODE AND DS.DO_CODE = @doCode AND DS.MH_CODE = @mhCode" & _
                " WHERE UPPER(S.CSC_DESC) LIKE '%' || UPPER(@word) || '%' ORDER BY S.CSC_DESC", "@doCode", doCode, "@mhCode", mhCode, "@word", sWord)
        End Function

        ''' <summary>The rooms of the hospital's OPD whose name holds the word that the doctor sits in on the date's weekday.</summary>
        Public Function GetDoctorsConsultingRoom(ByVal consultDate As Date, ByVal mhCode As String, ByVal opdcCode As String, ByVal sWord As String, ByVal doCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT R.CRC_DESC, R.CRC_CODE AS crc_code FROM CONSROOM R" & _
                " WHERE R.MH_CODE = @mhCode AND R.OPDC_CODE = @opdcCode AND UPPER(R.CRC_DESC) LIKE '%' || UPPER(@word) || '%'" & _
                " AND EXISTS (SELECT 1 FROM DOCTORROOM DR WHERE DR.CRC_CODE = R.CRC_CODE AND DR.DO_CODE = @doCode AND DR.DRN_WEEKDAY = @weekday)" & _
                " ORDER BY R.CRC_DESC", "@mhCode", mhCode, "@opdcCode", opdcCode, "@word", sWord, "@doCode", doCode, "@weekday", CInt(consultDate.DayOfWeek))
        End Function

        ''' <summary>The departments whose name holds the word that have an active doctor in the hospital.</summary>
        Public Function GetDoctorDepartments(ByVal mhCode As String, ByVal sWord As String) As DataTable
            Return GetDepartments(mhCode, sWord, "")
        End Function

        ''' <summary>The departments whose name holds the word that have an active consulting doctor in the hospital.</summary>
        Public Function GetConsultDepartments(ByVal mhCode As String, ByVal sWord As String) As DataTable
            Return GetDepartments(mhCode, sWord, " AND D.DOC_CONSULTING = 'Y'")
        End Function

        Private Function GetDepartments(ByVal mhCode As String, ByVal sWord As String, ByVal doctorCondition As String) As DataTable
            Return DataAccess.GetDataTable("SELECT P.DPC_DESC, P.DP_CODE, P.DPC_PTNOSTARTCHAR FROM DEPARTMENT P" & _
                " WHERE UPPER(P.DPC_DESC) LIKE '%' || UPPER(@word) || '%'" & _
                " AND EXISTS (SELECT 1 FROM DOCTOR D JOIN DOCTOR_MULTI M ON M.DO_CODE = D.DO_CODE AND M.MH_CODE = @mhCode" & _
                " WHERE D.DP_CODE = P.DP_CODE AND D.DOC_STATUS = 'Y'" & doctorCondition & ") ORDER BY P.DPC_DESC", "@word", sWord, "@mhCode", mhCode)
        End Function

        ''' <summary>The insurers whose name holds the word, served in the hospital when one is given.</summary>
        Public Function GetInsurance(ByVal sWord As String, ByVal mhCode As String) As DataTable
            Return GetTPAbasedInsurance("", sWord, mhCode)
        End Function

        ''' <summary>The insurers whose name holds the word, of the TPA and served in the hospital when these are given.</summary>
        Public Function GetTPAbasedInsurance(ByVal tpaCode As String, ByVal sWord As String, ByVal mhCode As String) As DataTable
            Dim sql As String = "SELECT I.IN_CODE AS in_CODE, I.INC_DESC AS inC_DESC, I.INC_ONLVALIDTN AS ONLVALIDTN, I.INC_COPAYDED_SPLIT, I.INC_MEMIDFORMAT, C.CUC_NAME, I.CU_CODE" & _
                " FROM INSURANCE I LEFT JOIN CUSTOMER C ON C.CU_CODE = I.CU_CODE" & _
                " WHERE UPPER(I.INC_DESC) LIKE '%' || UPPER(@word) || '%'"
            If Not String.IsNullOrEmpty(tpaCode) Then sql &= " AND EXISTS (SELECT 1 FROM TPAINSURANCE T WHERE T.IN_CODE = I.IN_CODE AND T.TP_CODE = @tpaCode)"
            If Not String.IsNullOrEmpty(mhCode) Then sql &= " AND EXISTS (SELECT 1 FROM CUSTOMER_MULTI CM WHERE CM.CU_CODE = I.CU_CODE AND CM.MH_CODE = @mhCode)"
            Return DataAccess.GetDataTable(sql & " ORDER BY I.INC_DESC", "@word", sWord, "@tpaCode", tpaCode, "@mhCode", mhCode)
        End Function

        ''' <summary>The schemes whose name holds the word, at most maxRows of them (0: all).</summary>
        Public Function GetAllScheme(ByVal sWord As String, ByVal maxRows As Integer) As DataTable
            Dim sql As String = "SELECT SC_CODE, SCC_DESC FROM SCHEME WHERE UPPER(SCC_DESC) LIKE '%' || UPPER(@word) || '%' ORDER BY SCC_DESC"
            If maxRows > 0 Then sql &= " LIMIT @maxRows"
            Return DataAccess.GetDataTable(sql, "@word", sWord, "@maxRows", maxRows)
        End Function

        ''' <summary>The insured organisations whose name holds the word.</summary>
        Public Function GetInsuranceOrganisation(ByVal sWord As String) As DataTable
            Return DataAccess.GetDataTable("SELECT IO_CODE AS ORGANISATIONCODE, IOC_DESC AS ORGANISATION FROM INSORGANISATION" & _
                " WHERE UPPER(IOC_DESC) LIKE '%' || UPPER(@word) || '%' ORDER BY IOC_DESC", "@word", sWord)
        End Function

        ''' <summary>The insurer's policies whose name holds the word; with tpaFlag "Y" only those through the TPA.</summary>
        Public Function GetPolicy(ByVal insCode As String, ByVal tpaCode As String, ByVal sWord As String, ByVal poCode As String, ByVal tpaFlag As String) As DataTable
            Dim sql As String = "SELECT PO_CODE, POC_NAME, PO_COPAYFORALL FROM POLICY WHERE IN_CODE = @insCode AND UPPER(POC_NAME) LIKE '%' || UPPER(@word) || '%'"
            If tpaFlag = "Y" Then sql &= " AND TP_CODE = @tpaCode"
            Return DataAccess.GetDataTable(sql & " ORDER BY POC_NAME", "@insCode", insCode, "@word", sWord, "@tpaCode", tpaCode)
        End Function

        ''' <summary>The TPAs whose name holds the word, with their scheme.</summary>
        Public Function GetTPANameOP(ByVal sWord As String) As DataTable
            Return New SettingsBLL().GetTPA(sWord)
        End Function

        ''' <summary>The referral hospitals whose name holds the word.</summary>
        Public Function Getrefhospital(ByVal sWord As String) As DataTable
            Return DataAccess.GetDataTable("SELECT RHC_DESC, RH_CODE FROM REFHOSPITAL WHERE UPPER(RHC_DESC) LIKE '%' || UPPER(@word) || '%' ORDER BY RHC_DESC", "@word", sWord)
        End Function

        ''' <summary>The referral hospital's referring doctors whose name holds the word.</summary>
        Public Function GetrefDoctor(ByVal rhCode As String, ByVal sWord As String, ByVal defaultDoctor As String) As DataTable
            Return DataAccess.GetDataTable("SELECT RDC_NAME AS DOC_NAME, RD_CODE AS DO_CODE FROM REFDOCTOR" & _
                " WHERE RH_CODE = @rhCode AND UPPER(RDC_NAME) LIKE '%' || UPPER(@word) || '%' ORDER BY RDC_NAME", "@rhCode", rhCode, "@word", sWord)
        End Function

        ''' <summary>The taluks whose name holds the word, with their district and state, at most maxRows of them (0: all).</summary>
        Public Function GetTaluk(ByVal sWord As String, ByVal maxRows As Integer) As DataTable
            Dim sql As String = "SELECT TALUK.TK_CODE AS Tk_Code, TALUK.TKC_DESC AS Tkc_Desc, DISTRICT.DT_CODE AS Dt_Code, DISTRICT.DTC_DESC AS Dt_Desc, STATE.ST_CODE AS St_Code, STATE.STC_DESC AS St_Desc" &
                " FROM TALUK JOIN DISTRICT ON DISTRICT.DT_CODE = TALUK.DT_CODE JOIN STATE ON STATE.ST_CODE = DISTRICT.ST_CODE" &
                " WHERE UPPER(TALUK.TKC_DESC) LIKE '%' || UPPER(@word) || '%' ORDER BY TALUK.TKC_DESC"
            If maxRows > 0 Then sql &= " LIMIT @maxRows"
            Return DataAccess.GetDataTable(sql, "@word", sWord, "@maxRows", maxRows)
        End Function

        ''' <summary>The districts whose name holds the word, with their state and nationality, at most maxRows of them (0: all).</summary>
        Public Function GetDistrict(ByVal sWord As String, ByVal maxRows As Integer) As DataTable
            Dim sql As String = "SELECT DISTRICT.DT_CODE AS Dt_Code, DISTRICT.DTC_DESC AS Dt_Desc, STATE.ST_CODE AS St_Code, STATE.STC_DESC AS St_Desc, NATIONALITY.NC_CODE, NATIONALITY.NCC_NATION" &
                " FROM DISTRICT JOIN STATE ON STATE.ST_CODE = DISTRICT.ST_CODE LEFT JOIN NATIONALITY ON NATIONALITY.NC_CODE = STATE.NC_CODE" &
                " WHERE UPPER(DISTRICT.DTC_DESC) LIKE '%' || UPPER(@word) || '%' ORDER BY DISTRICT.DTC_DESC"
            If maxRows > 0 Then sql &= " LIMIT @maxRows"
            Return DataAccess.GetDataTable(sql, "@word", sWord, "@maxRows", maxRows)
        End Function

        ''' <summary>The regions whose pin code (column "P") or else name holds the word, with taluk, district and state, at most maxRows of them (0: all).</summary>
        Public Function GetRegionDetails(ByVal sWord As String, ByVal column As String, ByVal maxRows As Integer) As DataTable
            Dim searched As String = If(column = "P", "REGION.RGC_PIN", "REGION.RGC_DESC")
            Dim sql As String = "SELECT REGION.RG_CODE AS Rg_Code, REGION.RGC_DESC AS Rgc_Desc, REGION.RGC_PIN AS Rgc_Pin, TALUK.TK_CODE AS Tk_Code, TALUK.TKC_DESC AS Tkc_Desc, DISTRICT.DT_CODE AS Dt_Code, DISTRICT.DTC_DESC AS Dt_Desc, STATE.ST_CODE AS St_Code, STATE.STC_DESC AS St_Desc" &
                " FROM REGION JOIN TALUK ON TALUK.TK_CODE = REGION.TK_CODE JOIN DISTRICT ON DISTRICT.DT_CODE = TALUK.DT_CODE JOIN STATE ON STATE.ST_CODE = DISTRICT.ST_CODE" &
                " WHERE UPPER(" & searched & ") LIKE '%' || UPPER(@word) || '%' ORDER BY " & searched
            If maxRows > 0 Then sql &= " LIMIT @maxRows"
            Return DataAccess.GetDataTable(sql, "@word", sWord, "@maxRows", maxRows)
        End Function

        ''' <summary>The medico-legal case types whose name holds the word.</summary>
        Public Function GetMlcType(ByVal sWord As String) As DataTable
            Return DataAccess.GetDataTable("SELECT MLC_DESC, ML_CODE FROM MLCTYPE WHERE UPPER(MLC_DESC) LIKE '%' || UPPER(@word) || '%' ORDER BY MLC_DESC", "@word", sWord)
        End Function

        ''' <summary>The relations whose name holds the word that fit the salutation: either has no sex or both have the same; with no salutation every relation fits.</summary>
        Public Function GetRelations(ByVal sWord As String, ByVal saCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT RELATION.REC_DESC AS Rec_Desc, RELATION.RE_CODE AS Re_Code FROM RELATION" &
                " LEFT JOIN SALUTATION ON SALUTATION.SA_CODE = @saCode" &
                " WHERE UPPER(RELATION.REC_DESC) LIKE '%' || UPPER(@word) || '%'" &
                " AND (RELATION.REC_SEX IS NULL OR SALUTATION.SAC_SEX IS NULL OR RELATION.REC_SEX = SALUTATION.SAC_SEX)" &
                " ORDER BY RELATION.REC_DESC", "@word", sWord, "@saCode", saCode)
        End Function

        ''' <summary>The occupations whose name holds the word.</summary>
        Public Function GetOccupation(ByVal sWord As String) As DataTable
            Return DataAccess.GetDataTable("SELECT OCC_DESC AS Occ_Desc, OC_CODE AS Oc_Code FROM OCCUPATION WHERE UPPER(OCC_DESC) LIKE '%' || UPPER(@word) || '%' ORDER BY OCC_DESC", "@word", sWord)
        End Function

        ''' <summary>The blood groups whose name holds the word.</summary>
        Public Function GetBloodGroup(ByVal sWord As String) As DataTable
            Return DataAccess.GetDataTable("SELECT BGC_NAME AS BGRPNAME, BG_CODE AS BLOODGROUPCODE, BGC_RHTYPE FROM BLOODGROUP WHERE UPPER(BGC_NAME) LIKE '%' || UPPER(@word) || '%' ORDER BY BGC_NAME", "@word", sWord)
        End Function

        ''' <summary>The agents whose name holds the word.</summary>
        Public Function GetAgent(ByVal sWord As String) As DataTable
            Return DataAccess.GetDataTable("SELECT AGC_NAME AS Agc_Name, AG_CODE AS Ag_Code FROM AGENT WHERE UPPER(AGC_NAME) LIKE '%' || UPPER(@word) || '%' ORDER BY AGC_NAME", "@word", sWord)
        End Function

        ''' <summary>The complimentary types the user may give whose name holds the word.</summary>
        Public Function GetComplementType(ByVal usCode As String, ByVal sWord As String) As DataTable
            Return DataAccess.GetDataTable("SELECT T.CMT_DESC, T.CMT_CODE FROM COMPLEMENTTYPE T" & _
                " JOIN COMPLEMENTTYPE_USER U ON U.CMT_CODE = T.CMT_CODE AND U.US_CODE = @usCode" & _
                " WHERE UPPER(T.CMT_DESC) LIKE '%' || UPPER(@word) || '%' ORDER BY T.CMT_DESC", "@usCode", usCode, "@word", sWord)
        End Function
    End Class
End Namespace

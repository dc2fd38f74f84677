''' <summary>
''' Translates between export-table column names and the property names used for the same data, in
''' both directions, for a fixed set of tables. One shared instance, created on the first read of
''' instance, builds a PropertyFieldMap for each table. Each map holds a forward dictionary keyed by
''' uppercased field names and a reverse dictionary built from it, keyed by uppercased property
''' names. PropertyName and FieldName pick the map whose table name matches case-insensitively and
''' pass the lookup to it, returning an empty string when the table or the name is unknown. Property
''' names come back in their stored casing, while field names come back uppercased.
''' </summary>
Public Class PropertyFieldMapManager
    ''' <summary>
    ''' Shared slot for the single instance. It stays Nothing until instance is first read, and it
    ''' also stays Nothing if construction throws, so a later read tries the build again.
    ''' </summary>
    Private Shared mInstance As PropertyFieldMapManager
    ''' <summary>
    ''' Holds one map per table. The constructor fills it once and the shown code never changes it
    ''' afterwards; PropertyName and FieldName search it in order.
    ''' </summary>
    Private maps As List(Of PropertyFieldMap)
    ''' <summary>
    ''' Private, so the shared instance property is the only way to get a manager. If any builder or
    ''' PropertyFieldMap constructor throws, for example on a duplicate key or a blank name, the
    ''' whole build is abandoned.
    ''' </summary>
    Private Sub New()
        maps = New List(Of PropertyFieldMap)
        ' Each builder uses a different table name, so the order of these Adds does not change
        ' which map a lookup finds. A new table needs only a builder and one Add here.
        maps.Add(buildAnnualMap())
        maps.Add(buildAppointmentMap())
        maps.Add(buildClientMap())
        maps.Add(buildDiagnosisMap())
        maps.Add(buildImmunizationMap())
        maps.Add(buildMedicationMap())
        maps.Add(buildPregnancyMap())
        maps.Add(buildServiceMap())
        maps.Add(buildTestMap())
        maps.Add(buildVitalSignMap())
        maps.Add(buildDrugPaymentMap())
        maps.Add(buildAdapEnrollmentMap())
        maps.Add(buildPovertyLevelAssessmentMap())
        maps.Add(buildInsuranceAssessmentMap())
        maps.Add(buildReferralMap())
        maps.Add(buildCustomSubformMap())
        maps.Add(BuildEligibilityMap())
        maps.Add(BuildCaseNotesMap())
    End Sub
    ''' <summary>
    ''' Every caller gets the same manager and therefore the same maps.
    ''' </summary>
    Public Shared ReadOnly Property instance As PropertyFieldMapManager
        Get
            If IsNothing(mInstance) Then mInstance = New PropertyFieldMapManager
            Return mInstance
        End Get
    End Property
    ''' <summary>
    ''' Converts a table column name to its property name, comparing both arguments
    ''' case-insensitively by uppercasing them. For example, PropertyName("EXP_APPOINTMENT",
    ''' "App_Date") matches the exp_appointment map, looks up APP_DATE and returns "AppointmentDate"
    ''' in its stored casing.
    ''' </summary>
    Public Function PropertyName(ByVal tableName As String, ByVal fieldName As String) As String
        For Each map As PropertyFieldMap In maps
            ' Returns on the first table match even when the field is unknown there, so an unknown
            ' field in a known table gives the same empty string as an unknown table.
            If map.tableName.ToUpper() = tableName.ToUpper() Then Return map.getPropertyName(fieldName.ToUpper())
        Next
        ' Reached only when no map has the given table name.
        Return ""
    End Function
    ''' <summary>
    ''' Reverse of PropertyName: maps a property name back to its column name. The result is
    ''' uppercase because the reverse dictionary stores the forward keys. For example,
    ''' FieldName("exp_test", "testdate") looks up TESTDATE and returns "TST_DATE".
    ''' </summary>
    Public Function FieldName(ByVal tableName As String, ByVal propertyName As String) As String
        For Each map As PropertyFieldMap In maps
            ' The property name is uppercased here because getFieldName does not uppercase its
            ' argument and the reverse keys are uppercase. Without this step, mixed-case property
            ' names would never match.
            If map.tableName.ToUpper() = tableName.ToUpper() Then Return map.getFieldName(propertyName.ToUpper())
        Next
        ' Empty result when no table matches, the same as in PropertyName.
        Return ""
    End Function
    ''' <summary>
    ''' All the builders follow one pattern. Field names are uppercased as they are added so they
    ''' match the uppercased lookups, while property names keep their casing so PropertyName can
    ''' return them. Dictionary.Add throws on a repeated field name, and the PropertyFieldMap
    ''' constructor throws on a repeated property name, so each name must be unique within its
    ''' table.
    ''' </summary>
    Private Function buildAnnualMap() As PropertyFieldMap
        Dim map As New Dictionary(Of String, String)
        map.Add("ann_rv_pk".ToUpper(), "PK")
        map.Add("ann_rv_cln_fk".ToUpper(), "ClientFK")
        map.Add("ann_rv_year".ToUpper(), "Year")
        map.Add("ann_rv_household_size".ToUpper(), "HouseholdSize")
        map.Add("ann_rv_household_income".ToUpper(), "HouseholdIncome")
        map.Add("ann_rv_housing_arrangement".ToUpper(), "HousingArrangement")
        map.Add("ann_rv_insurance_type".ToUpper(), "InsuranceType")
        map.Add("ann_rv_medical_care".ToUpper(), "MedicalCare")
        ' Each of the four numbered groups maps one column per slot, q1 to q4, to a property
        ' ending in Q1 to Q4.
        map.Add("ann_rv_q1_substance_abuse_history".ToUpper(), "SubstanceHistoryQ1")
        map.Add("ann_rv_q2_substance_abuse_history".ToUpper(), "SubstanceHistoryQ2")
        map.Add("ann_rv_q3_substance_abuse_history".ToUpper(), "SubstanceHistoryQ3")
        map.Add("ann_rv_q4_substance_abuse_history".ToUpper(), "SubstanceHistoryQ4")
        map.Add("ann_rv_q1_substance_abuse_treatment".ToUpper(), "SubstanceTreatmentQ1")
        map.Add("ann_rv_q2_substance_abuse_treatment".ToUpper(), "SubstanceTreatmentQ2")
        map.Add("ann_rv_q3_substance_abuse_treatment".ToUpper(), "SubstanceTreatmentQ3")
        map.Add("ann_rv_q4_substance_abuse_treatment".ToUpper(), "SubstanceTreatmentQ4")
        map.Add("ann_rv_q1_mental_health_history".ToUpper(), "MentalHistoryQ1")
        map.Add("ann_rv_q2_mental_health_history".ToUpper(), "MentalHistoryQ2")
        map.Add("ann_rv_q3_mental_health_history".ToUpper(), "MentalHistoryQ3")
        map.Add("ann_rv_q4_mental_health_history".ToUpper(), "MentalHistoryQ4")
        map.Add("ann_rv_q1_mental_health_treatment".ToUpper(), "MentalTreatmentQ1")
        map.Add("ann_rv_q2_mental_health_treatment".ToUpper(), "MentalTreatmentQ2")
        map.Add("ann_rv_q3_mental_health_treatment".ToUpper(), "MentalTreatmentQ3")
        map.Add("ann_rv_q4_mental_health_treatment".ToUpper(), "MentalTreatmentQ4")
        map.Add("ann_rv_ins_tp_private".ToUpper(), "PrivateInsurance")
        map.Add("ann_rv_ins_tp_medicare".ToUpper(), "MedicareInsurance")
        map.Add("ann_rv_ins_tp_medicaid".ToUpper(), "MedicaidInsurance")
        map.Add("ann_rv_ins_tp_other_public".ToUpper(), "OtherPublicInsurance")
        map.Add("ann_rv_ins_tp_no_insurance".ToUpper(), "NoInsurance")
        map.Add("ann_rv_ins_tp_other".ToUpper(), "OtherInsurance")
        map.Add("ann_rv_ins_tp_unknown".ToUpper(), "UnknownInsurance")
        ' OtherInsuranceSpecify must stay distinct from OtherInsurance above, because two fields
        ' sharing one property name would make the reverse map throw.
        map.Add("ann_rv_other_insurance".ToUpper(), "OtherInsuranceSpecify")
        map.Add("ann_rv_mental_health_yes_nmi_rfk".ToUpper(), "MentalHealthScreening")
        map.Add("ann_rv_sub_abuse_yes_nmi_rfk".ToUpper(), "SubstanceAbuseScreening")
        map.Add("ann_rv_hiv_counseled".ToUpper(), "HIVCounseled")
        map.Add("ann_rv_counseled_by".ToUpper(), "CounseledBy")
        ' The table name is lowercase here, but the PropertyFieldMap constructor uppercases it, so
        ' callers may pass it in any casing.
        Return New PropertyFieldMap("exp_annual_review", map)
    End Function
    ''' <summary>
    ''' Label columns map to their own Label properties, separate from the code and key properties.
    ''' This keeps every property name unique within the table.
    ''' </summary>
    Private Function buildAppointmentMap() As PropertyFieldMap
        Dim map As New Dictionary(Of String, String)
        map.Add("app_pk".ToUpper(), "PK")
        map.Add("app_delete".ToUpper(), "isDelete")
        map.Add("app_cln_fk".ToUpper(), "ClientFK")
        map.Add("app_date".ToUpper(), "AppointmentDate")
        map.Add("app_amount".ToUpper(), "Amount")
        map.Add("app_employee".ToUpper(), "EmployeeKey")
        map.Add("app_comment".ToUpper(), "Comment")
        map.Add("app_sent_to_employee".ToUpper(), "SentToEmployeeKey")
        map.Add("app_subservice".ToUpper(), "ServiceCode")
        map.Add("app_employee_label".ToUpper(), "EmployeeLabel")
        map.Add("app_sent_to_employee_label".ToUpper(), "SentToEmployeeLabel")
        map.Add("app_subservice_label".ToUpper(), "ServiceLabel")
        Return New PropertyFieldMap("exp_appointment", map)
    End Function
    ''' <summary>
    ''' Unlike the other maps, this one has no ClientFK entry. Its key column cln_pk maps to PK, as
    ''' the key column does in every table here.
    ''' </summary>
    Private Function buildClientMap() As PropertyFieldMap
        Dim map As New Dictionary(Of String, String)
        map.Add("cln_pk".ToUpper(), "PK")
        map.Add("cln_client_id".ToUpper(), "ClientID")
        map.Add("cln_last_name".ToUpper(), "LastName")
        map.Add("cln_first_name".ToUpper(), "FirstName")
        map.Add("cln_middle_name".ToUpper(), "MiddleName")
        map.Add("cln_street".ToUpper(), "Street")
        map.Add("cln_city".ToUpper(), "City")
        map.Add("cln_state".ToUpper(), "State")
        map.Add("cln_county".ToUpper(), "County")
        map.Add("cln_zip".ToUpper(), "ZipCode")
        map.Add("cln_phone".ToUpper(), "Phone")
        map.Add("cln_dob".ToUpper(), "DOB")
        map.Add("cln_gender".ToUpper(), "Gender")
        map.Add("cln_race_white".ToUpper(), "RaceWhite")
        map.Add("cln_race_black".ToUpper(), "RaceBlack")
        map.Add("cln_race_asian".ToUpper(), "RaceAsian")
        map.Add("cln_race_pacific".ToUpper(), "RacePacific")
        map.Add("cln_race_indian".ToUpper(), "RaceIndian")
        map.Add("cln_race_other".ToUpper(), "RaceOther")
        map.Add("cln_race_unknown".ToUpper(), "RaceUnknown")
        map.Add("cln_hispanic".ToUpper(), "HispanicEthnicity")
        map.Add("cln_risk_msm".ToUpper(), "RiskMSM")
        map.Add("cln_risk_idu".ToUpper(), "RiskIDU")
        map.Add("cln_risk_hetero".ToUpper(), "RiskHetero")
        map.Add("cln_risk_hemo".ToUpper(), "RiskHemo")
        map.Add("cln_risk_perinatal".ToUpper(), "RiskPerinatal")
        map.Add("cln_risk_transfusion".ToUpper(), "RiskTransfusion")
        map.Add("cln_risk_other".ToUpper(), "RiskOther")
        map.Add("cln_risk_other_description".ToUpper(), "RiskOtherDescription")
        map.Add("cln_risk_unknown".ToUpper(), "RiskUnknown")
        map.Add("cln_vital_status".ToUpper(), "VitalStatus")
        map.Add("cln_date_of_death".ToUpper(), "DateOfDeath")
        map.Add("cln_enrollment_status".ToUpper(), "EnrollmentStatus")
        map.Add("cln_enrollment_date".ToUpper(), "EnrollmentDate")
        map.Add("cln_date_case_closed".ToUpper(), "DateCaseClosed")
        map.Add("cln_hiv_status".ToUpper(), "HIVStatus")
        map.Add("cln_hiv_date".ToUpper(), "HIVDate")
        map.Add("cln_hiv_date_est".ToUpper(), "HIVDateEstimated")
        map.Add("cln_aids_date".ToUpper(), "AIDSDate")
        map.Add("cln_aids_date_est".ToUpper(), "AIDSDateEstimated")
        map.Add("cln_date_art_first_prescribed".ToUpper(), "FirstARTDate")
        map.Add("cln_pre_art_reason".ToUpper(), "PreARTReason")
        map.Add("cln_med_allergies".ToUpper(), "MedAllergies")
        map.Add("cln_notes".ToUpper(), "Notes")
        map.Add("cln_eurn".ToUpper(), "EURN")
        map.Add("cln_urn_suffix".ToUpper(), "URNSuffix")
        ' Mixed-case literals such as cln_URN_base are stored as CLN_URN_BASE, so they match
        ' lookups in any casing.
        map.Add("cln_URN_base".ToUpper(), "URNBase")
        map.Add("cln_encrypted_UCI".ToUpper(), "EncryptedUCI")
        map.Add("cln_adap_application_date".ToUpper(), "ADAPAppDate")
        ' The uppercase table literal behaves the same as the lowercase ones elsewhere, since the
        ' name is uppercased when stored.
        Return New PropertyFieldMap("EXP_CLIENT", map)
    End Function
    ''' <summary>
    ''' The definition code and definition name columns become DiagnosisCode and DiagnosisLabel, one
    ''' code and label pair.
    ''' </summary>
    Private Function buildDiagnosisMap() As PropertyFieldMap
        Dim map As New Dictionary(Of String, String)
        map.Add("dgn_pk".ToUpper(), "PK")
        map.Add("dgn_cln_fk".ToUpper(), "ClientFK")
        map.Add("dgn_delete".ToUpper(), "isDelete")
        map.Add("dgn_definition_code".ToUpper(), "DiagnosisCode")
        map.Add("dgn_assessment".ToUpper(), "Assessment")
        map.Add("dgn_date".ToUpper(), "DiagnosisDate")
        map.Add("dgn_comment".ToUpper(), "Comment")
        map.Add("dgn_definition_name".ToUpper(), "DiagnosisLabel")
        Return New PropertyFieldMap("exp_diagnosis", map)
    End Function
    Private Function buildImmunizationMap() As PropertyFieldMap
        Dim map As New Dictionary(Of String, String)
        map.Add("imm_pk".ToUpper(), "PK")
        map.Add("imm_delete".ToUpper(), "isDelete")
        map.Add("imm_cln_fk".ToUpper(), "ClientFK")
        map.Add("imm_definition_code".ToUpper(), "ImmunizationCode")
        map.Add("imm_received_code".ToUpper(), "Received")
        map.Add("imm_date".ToUpper(), "ImmunizationDate")
        map.Add("imm_immunity_code".ToUpper(), "Immunity")
        map.Add("imm_label".ToUpper(), "ImmunizationLabel")
        Return New PropertyFieldMap("exp_immunization", map)
    End Function
    ''' <summary>
    ''' For example, FieldName("exp_medication", "ARVCount") returns "MDC_ARV_COUNT".
    ''' </summary>
    Private Function buildMedicationMap() As PropertyFieldMap
        Dim map As New Dictionary(Of String, String)
        map.Add("mdc_pk".ToUpper(), "PK")
        map.Add("mdc_delete".ToUpper(), "isDelete")
        map.Add("mdc_cln_fk".ToUpper(), "ClientFK")
        map.Add("mdc_medication_code".ToUpper(), "MedicationCode")
        map.Add("mdc_units".ToUpper(), "Units")
        map.Add("mdc_strength".ToUpper(), "Strength")
        map.Add("mdc_frequency".ToUpper(), "Frequency")
        map.Add("mdc_start_date".ToUpper(), "StartDate")
        map.Add("mdc_end_date".ToUpper(), "EndDate")
        map.Add("mdc_indication".ToUpper(), "Indication")
        map.Add("mdc_prophylaxis".ToUpper(), "Prophylaxis")
        map.Add("mdc_discontinue_reason".ToUpper(), "DiscontinueReason")
        map.Add("mdc_comment".ToUpper(), "Comment")
        map.Add("mdc_medication_label".ToUpper(), "MedicationLabel")
        map.Add("mdc_arv_count".ToUpper(), "ARVCount")
        Return New PropertyFieldMap("exp_medication", map)
    End Function
    Private Function buildPregnancyMap() As PropertyFieldMap
        Dim map As New Dictionary(Of String, String)
        map.Add("prg_pk".ToUpper(), "PK")
        map.Add("prg_delete".ToUpper(), "isDelete")
        map.Add("prg_cln_fk".ToUpper(), "ClientFK")
        map.Add("prg_est_conception_date".ToUpper(), "EstimatedConceptionDate")
        map.Add("prg_pn_care_date".ToUpper(), "CareDate")
        map.Add("prg_pn_visits".ToUpper(), "Visits")
        map.Add("prg_pn_art_counsel".ToUpper(), "ArtCounseled")
        map.Add("prg_pn_art_offered".ToUpper(), "ArtOffered")
        map.Add("prg_pn_art_taken".ToUpper(), "ArtTaken")
        map.Add("prg_pn_art_date".ToUpper(), "ArtDate")
        map.Add("prg_outcome".ToUpper(), "Outcome")
        map.Add("prg_delivery_date".ToUpper(), "DeliveryDate")
        map.Add("prg_newborn_status".ToUpper(), "NewbornStatus")
        Return New PropertyFieldMap("exp_pregnancy", map)
    End Function
    ''' <summary>
    ''' srv_price maps to Cost, so FieldName with "Cost" returns SRV_PRICE; the property name cannot
    ''' be derived from the column name.
    ''' </summary>
    Private Function buildServiceMap() As PropertyFieldMap
        Dim map As New Dictionary(Of String, String)
        map.Add("srv_pk".ToUpper(), "PK")
        map.Add("srv_cln_fk".ToUpper(), "ClientFK")
        map.Add("srv_delete".ToUpper(), "isDelete")
        map.Add("srv_subservice".ToUpper(), "SubserviceCode")
        map.Add("srv_date".ToUpper(), "ServiceDate")
        map.Add("srv_quantity".ToUpper(), "Quantity")
        map.Add("srv_price".ToUpper(), "Cost")
        map.Add("srv_subservice_label".ToUpper(), "SubserviceLabel")
        map.Add("srv_contract_name".ToUpper(), "ContractName")
        map.Add("srv_category".ToUpper(), "CategoryName")
        Return New PropertyFieldMap("exp_service", map)
    End Function
    Private Function buildTestMap() As PropertyFieldMap
        Dim map As New Dictionary(Of String, String)
        map.Add("tst_pk".ToUpper(), "PK")
        map.Add("tst_cln_fk".ToUpper(), "ClientFK")
        map.Add("tst_test_definition_code".ToUpper(), "TestDefinition")
        map.Add("tst_delete".ToUpper(), "isDelete")
        map.Add("tst_date".ToUpper(), "TestDate")
        map.Add("tst_comment".ToUpper(), "Comment")
        map.Add("tst_result".ToUpper(), "Result")
        map.Add("tst_titer".ToUpper(), "Titer")
        map.Add("tst_test_definition_label".ToUpper(), "TestLabel")
        map.Add("tst_action_code".ToUpper(), "TestAction")
        map.Add("tst_action_label".ToUpper(), "TestActionLabel")
        Return New PropertyFieldMap("exp_test", map)
    End Function
    ''' <summary>
    ''' Name and value are separate columns, each mapped to its own property.
    ''' </summary>
    Private Function buildVitalSignMap() As PropertyFieldMap
        Dim map As New Dictionary(Of String, String)
        map.Add("vtl_sg_pk".ToUpper(), "PK")
        map.Add("vtl_sg_cln_fk".ToUpper(), "ClientFK")
        map.Add("vtl_sg_delete".ToUpper(), "isDelete")
        map.Add("vtl_sg_date".ToUpper(), "VitalDate")
        map.Add("vtl_sg_vital_name".ToUpper(), "VitalName")
        map.Add("vtl_sg_value".ToUpper(), "Value")
        map.Add("vtl_sg_notes".ToUpper(), "Notes")
        Return New PropertyFieldMap("exp_vital_sign", map)
    End Function
    ''' <summary>
    ''' HouseholdIncome and HouseholdSize repeat property names from the annual map. This is allowed
    ''' because uniqueness is only checked within each table's own dictionaries.
    ''' </summary>
    Private Function buildPovertyLevelAssessmentMap() As PropertyFieldMap
        Dim map As New Dictionary(Of String, String)
        map.Add("pvr_lv_pk".ToUpper(), "PK")
        map.Add("pvr_lv_cln_fk".ToUpper(), "ClientFK")
        map.Add("pvr_lv_delete".ToUpper(), "isDelete")
        map.Add("pvr_lv_household_income".ToUpper(), "HouseholdIncome")
        map.Add("pvr_lv_household_size".ToUpper(), "HouseholdSize")
        map.Add("pvr_lv_date".ToUpper(), "PovAssessmentDate")
        Return New PropertyFieldMap("exp_poverty_level_assessment", map)
    End Function
    Private Function buildInsuranceAssessmentMap() As PropertyFieldMap
        Dim map As New Dictionary(Of String, String)
        map.Add("ins_as_pk".ToUpper(), "PK")
        map.Add("ins_as_cln_fk".ToUpper(), "ClientFK")
        map.Add("ins_as_delete".ToUpper(), "isDelete")
        map.Add("ins_as_date".ToUpper(), "InsAssessmentDate")
        map.Add("ins_as_primary_insurance_code".ToUpper(), "PrimaryInsuranceCode")
        ' This label column uses the ins_tp_ prefix rather than ins_as_, so a field-name lookup
        ' must use exactly that name. FieldName("exp_insurance_assessment",
        ' "PrimaryInsuranceLabel") returns "INS_TP_PRIMARY_INSURANCE_LABEL".
        map.Add("ins_tp_primary_insurance_label".ToUpper(), "PrimaryInsuranceLabel")
        map.Add("ins_as_ins_tp_private".ToUpper(), "InsuranceTypePrivate")
        map.Add("ins_as_ins_tp_medicare".ToUpper(), "InsuranceTypeMedicare")
        map.Add("ins_as_ins_tp_medicaid".ToUpper(), "InsuranceTypeMedicaid")
        map.Add("ins_as_ins_tp_other_public".ToUpper(), "InsuranceTypeOtherPublic")
        map.Add("ins_as_ins_tp_no_insurance".ToUpper(), "InsuranceTypeNoInsurance")
        map.Add("ins_as_ins_tp_other".ToUpper(), "InsuranceTypeOther")
        map.Add("ins_as_ins_tp_unknown".ToUpper(), "InsuranceTypeUnknown")
        map.Add("ins_as_ins_tp_medicare_ab".ToUpper(), "InsuranceTypeMedicareAB")
        map.Add("ins_as_ins_tp_medicare_d".ToUpper(), "InsuranceTypeMedicareD")
        map.Add("ins_as_full_lis".ToUpper(), "FullLIS")
        map.Add("ins_as_high_risk_pool".ToUpper(), "HighRiskPool")
        map.Add("ins_as_ins_tp_private_ind".ToUpper(), "InsuranceTypePrivateIndividual")
        map.Add("ins_as_ins_tp_private_emp".ToUpper(), "InsuranceTypePrivateEmployee")
        Return New PropertyFieldMap("exp_insurance_assessment", map)
    End Function
    Private Function buildReferralMap() As PropertyFieldMap
        Dim map As New Dictionary(Of String, String)
        map.Add("rfr_pk".ToUpper(), "PK")
        map.Add("rfr_cln_fk".ToUpper(), "ClientFK")
        map.Add("rfr_delete".ToUpper(), "isDelete")
        map.Add("rfr_referred_to".ToUpper(), "ReferredToCode")
        map.Add("rfr_service_category".ToUpper(), "ServiceCategoryCode")
        map.Add("rfr_date_referred".ToUpper(), "DateReferred")
        map.Add("rfr_status".ToUpper(), "Status")
        map.Add("rfr_date_received".ToUpper(), "DateReceived")
        map.Add("rfr_class".ToUpper(), "ReferralClassCode")
        map.Add("rfr_comment".ToUpper(), "Comment")
        map.Add("rfr_referred_to_label".ToUpper(), "ReferredToLabel")
        map.Add("rfr_class_label".ToUpper(), "ReferralClassLabel")
        ' ServiceCategorylabel has a lowercase l. PropertyName returns it with that casing, while
        ' FieldName accepts it in any casing.
        map.Add("rfr_service_category_label".ToUpper(), "ServiceCategorylabel")
        map.Add("rfr_status_label".ToUpper(), "StatusLabel")
        Return New PropertyFieldMap("exp_referral", map)
    End Function
    ''' <summary>
    ''' Like the annual, ADAP enrollment and custom subform maps, this one has no isDelete entry.
    ''' PropertyName for a delete column in this table therefore returns an empty string.
    ''' </summary>
    Private Function buildDrugPaymentMap() As PropertyFieldMap
        Dim map As New Dictionary(Of String, String)
        map.Add("drg_py_pk".ToUpper(), "PK")
        map.Add("drg_py_cln_fk".ToUpper(), "ClientFK")
        map.Add("drg_py_ndc".ToUpper(), "NDC")
        map.Add("drg_py_date".ToUpper(), "DrugPaymentDate")
        map.Add("drg_py_quantity".ToUpper(), "Quantity")
        map.Add("drg_py_total".ToUpper(), "Total")
        map.Add("drg_py_dispenser_code".ToUpper(), "DispenserCode")
        map.Add("drg_py_dispenser_label".ToUpper(), "DispenserLabel")
        map.Add("drg_py_insurance_code".ToUpper(), "InsuranceCode")
        map.Add("drg_py_insurance_label".ToUpper(), "InsuranceLabel")
        map.Add("drg_py_funding_code".ToUpper(), "FundingCode")
        map.Add("drg_py_funding_label".ToUpper(), "FundingLabel")
        map.Add("drg_py_comments".ToUpper(), "Comments")
        map.Add("drg_py_dispense_fee".ToUpper(), "DispenseFee")
        map.Add("drg_py_duration".ToUpper(), "Duration")
        Return New PropertyFieldMap("exp_drug_payment", map)
    End Function
    Private Function buildAdapEnrollmentMap() As PropertyFieldMap
        Dim map As New Dictionary(Of String, String)
        map.Add("adp_en_hs_pk".ToUpper(), "PK")
        map.Add("adp_en_hs_cln_fk".ToUpper(), "ClientFK")
        map.Add("adp_en_hs_date".ToUpper(), "EnrollmentDate")
        map.Add("adp_en_hs_status_code".ToUpper(), "StatusCode")
        map.Add("adp_en_hs_status_label".ToUpper(), "StatusLabel")
        map.Add("adp_en_hs_disenroll_code".ToUpper(), "DisenrollCode")
        map.Add("adp_en_hs_disenroll_label".ToUpper(), "DisenrollLabel")
        map.Add("adp_en_hs_other_disenroll_code".ToUpper(), "OtherDisenrollCode")
        map.Add("adp_en_hs_other_disenroll_label".ToUpper(), "OtherDisenrollLabel")
        Return New PropertyFieldMap("exp_adap_enrollment_history", map)
    End Function
    Private Function buildCustomSubformMap() As PropertyFieldMap
        Dim map As New Dictionary(Of String, String)
        map.Add("cst_sb_pk".ToUpper(), "PK")
        map.Add("cst_sb_date".ToUpper(), "CustomSubformDate")
        map.Add("cst_sb_cst_sb_tb_fk".ToUpper(), "CustomSubformTab")
        map.Add("cst_sb_cln_fk".ToUpper(), "ClientFK")
        Return New PropertyFieldMap("exp_custom_subform", map)
    End Function
    ''' <summary>
    ''' Funding source, yes/no answer and custom eligibility value each come as a code and label
    ''' pair, with each column mapped to its own property.
    ''' </summary>
    Private Function BuildEligibilityMap() As PropertyFieldMap
        Dim map As New Dictionary(Of String, String)
        map.Add("elg_pk".ToUpper(), "PK")
        map.Add("elg_delete".ToUpper(), "isDelete")
        map.Add("elg_cln_fk".ToUpper(), "ClientFK")
        map.Add("elg_date".ToUpper(), "EligibilityDate")
        map.Add("elg_fnd_sr_code".ToUpper(), "FundingSourceCode")
        map.Add("elg_fnd_sr_label".ToUpper(), "FundingSourceLabel")
        map.Add("elg_yes_no_code".ToUpper(), "YesNoCode")
        map.Add("elg_yes_no_label".ToUpper(), "YesNoLabel")
        map.Add("elg_elg_cs_code".ToUpper(), "EligibilityCustomCode")
        map.Add("elg_elg_cs_label".ToUpper(), "EligibilityCustomLabel")
        map.Add("elg_comment".ToUpper(), "Comment")
        Return New PropertyFieldMap("exp_eligibility", map)
    End Function
    Private Function BuildCaseNotesMap() As PropertyFieldMap
        Dim map As New Dictionary(Of String, String)
        map.Add("cas_nt_pk".ToUpper(), "PK")
        map.Add("cas_nt_delete".ToUpper(), "isDelete")
        map.Add("cas_nt_cln_fk".ToUpper(), "ClientFK")
        ' Here the property names equal the field names. PropertyName returns the lowercase text
        ' and FieldName returns the same text uppercased, so cas_nt_date comes back from FieldName
        ' as CAS_NT_DATE.
        map.Add("cas_nt_date".ToUpper(), "cas_nt_date")
        map.Add("cas_nt_note".ToUpper(), "cas_nt_note")
        map.Add("cas_nt_employee".ToUpper(), "Employee")
        Return New PropertyFieldMap("exp_case_note", map)
    End Function
    ''' <summary>
    ''' Holds the two-way lookup for a single table. The forward dictionary's keys must already be
    ''' uppercase for getPropertyName to match them; the builders above ensure this.
    ''' </summary>
    Public Class PropertyFieldMap

        ''' <summary>
        ''' The caller's dictionary itself, stored without copying. Its keys are uppercased field
        ''' names and its values are property names in stored casing.
        ''' </summary>
        Private mFieldToPropertyMap As Dictionary(Of String, String)
        ''' <summary>
        ''' Built from the forward dictionary. Its keys are uppercased property names and its values
        ''' are the uppercased field names.
        ''' </summary>
        Private mPropertyToFieldMap As Dictionary(Of String, String)
        ''' <summary>
        ''' Uppercase form of the table name, which the manager compares against its uppercased
        ''' input.
        ''' </summary>
        Private mTableName As String

        Sub New(ByVal pTableName As String, ByVal pFieldToPropertyMap As Dictionary(Of String, String))
            ' Stored uppercase, so EXP_CLIENT and exp_annual_review are handled alike.
            mTableName = pTableName.ToUpper()
            mFieldToPropertyMap = pFieldToPropertyMap
            ' The reverse map is built only here. A later change to the passed dictionary would
            ' reach getPropertyName but not getFieldName.
            mPropertyToFieldMap = reverseEngineerMap(pFieldToPropertyMap)
        End Sub

        ''' <summary>
        ''' Inverts the forward dictionary by making each uppercased property name a key and keeping
        ''' the field name as its value. For example, APP_DATE → AppointmentDate becomes
        ''' APPOINTMENTDATE → APP_DATE. A Nothing map gives an empty result.
        ''' </summary>
        Private Function reverseEngineerMap(ByVal map As Dictionary(Of String, String)) As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)

            If Not IsNothing(map) Then
                For Each key As String In map.Keys
                    ' A blank field or property name raises a plain Exception before insertion.
                    ' This aborts construction of this map and of the whole manager.
                    If key = "" OrElse map(key) = "" Then Throw New Exception("Neither field names nor properties can be blank.")
                    ' Because the keys are uppercased, Add throws ArgumentException when two
                    ' fields share a property name in any casing; Comment and comment would
                    ' collide.
                    result.Add(map(key).ToUpper(), key)
                Next

            End If
            Return result

        End Function

        ''' <summary>
        ''' Expects a property name that is already uppercase and does no case folding itself. A
        ''' direct call with "AppointmentDate" finds nothing, whereas the manager's FieldName passes
        ''' APPOINTMENTDATE.
        ''' </summary>
        Public Function getFieldName(ByVal propertyName As String) As String
            ' Checking ContainsKey first avoids the KeyNotFoundException that the indexer alone
            ' would raise for an unknown name.
            If mPropertyToFieldMap.ContainsKey(propertyName) Then
                Return mPropertyToFieldMap(propertyName)
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Unlike getFieldName, this method uppercases its argument, so a direct call works with
        ''' any casing. Input the manager has already uppercased passes through unchanged.
        ''' </summary>
        Public Function getPropertyName(ByVal fieldName As String) As String
            If mFieldToPropertyMap.ContainsKey(fieldName.ToUpper()) Then
                Return mFieldToPropertyMap(fieldName.ToUpper())
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Returns the uppercased form set in the constructor; the manager still uppercases it
        ''' again before comparing.
        ''' </summary>
        Public ReadOnly Property tableName() As String
            Get
                Return mTableName
            End Get
        End Property

    End Class


End Class

Imports LorroZo.Databases.PERPAY
Imports LorroZo.GUI.Controls

Partial Public NotInheritable Class MasterfileDataCache

#Region "Classes"

#Region "PERPAY"

	Partial Public Class PERPAY_VOL_DEDS_CACHE
		Inherits CodeDrivenMasterfileBaseClass(Of PERPAY_VOL_DEDS_CACHE, VOL_DEDS)
		''' <summary>
		''' Returns Volunteer Additional Deduction Codes from the cache that are linked to the specified district.
		''' </summary>
		''' <param name="dist">The district code</param>
		Public Shared Function GetLinkedVolDeds(dist As String, IncludeBlankLine As Boolean) As DataTable

			' The table has no columns until the cached schema is copied into it.
			Dim dt As New DataTable
			Try
				' get a reference to the cached dataset 
				Dim allKey As String = GetAllKey()
				' The full list is loaded into the cache on first use, before the district is
				' checked, so even an empty district triggers the load.
				If Not _mySingleton._internalDS.Tables.Contains(allKey) Then
					_mySingleton.GetRecordsFromDatabase()
				End If

				' An empty district gives Nothing rather than an empty table.
				If String.IsNullOrEmpty(dist) Then Return Nothing

				' copy the "All" datatable's schema
				dt = _mySingleton._internalDS.Tables(allKey).Copy()
				' Copy then Clear keeps the cached columns and drops the rows, so cached rows
				' can be imported into this table.
				dt.Clear()
				' The copy is not part of the cached dataset. Naming it after the district
				' does not store it there.
				dt.TableName = GetDistKey(dist)

				If IncludeBlankLine Then
					Dim row As DataRow
					row = dt.NewRow
					' This blank entry has an empty code. The populate methods ask for rows
					' without it and add their own, with a code of CodeLength spaces.
					row(STR_ComboCode) = ""
					row(STR_ComboName) = ""
					row(STR_DisplayCodeFirst) = ""
					row(STR_DisplayNameFirst) = ""
					dt.Rows.Add(row)
				End If

				Dim dtLinks As New DataTable
				dtLinks = PERPAY_GODFATHER_CACHE.GetAllForDistrict(dist)

				' The district is padded to two digits with zeros, so "5" matches DiNo '05'.
				' Only link rows of type 'VD' are used.
				Dim params1 As String = "DiNo= " & "'" & dist.PadLeft(2, "0"c) & "'" & "and RecID= " & "'VD'"
				Dim dvLinks As New DataView(dtLinks, params1, "RecID", DataViewRowState.CurrentRows)


				' export applicable rows
				allKey = GetAllKey()
				' Each 'VD' link row pulls every cached row whose No equals its XxNo. One link
				' can add several rows, and a code linked twice is imported twice unless the
				' import below rejects it.
				For Each drvLink As DataRowView In dvLinks
					Dim params2 As String = "No= " & "'" & drvLink("XxNo").ToString & "'"
					Dim rows() As DataRow
					rows = _mySingleton._internalDS.Tables(allKey).Select(params2)
					For Each r As DataRow In rows
						' A row that fails to import, such as a duplicate of a key the copied
						' schema enforces, is skipped and the loop goes on.
						Try
							dt.ImportRow(r)
						Catch ex As Exception
						End Try
					Next
				Next

			Catch ex As Exception
				' A failure returns Nothing, not whatever was built so far.
				Return Nothing
			End Try
			Return dt

		End Function

		''' <summary>
		''' Populates the specified combobox control with records from the cache that are linked to the specified district.
		''' </summary>
		''' <param name="dist">The district code to filter by</param>
		''' <param name="sortMode">The sort order</param>
		''' <param name="display">The display mode</param>
		''' <param name="ctl">The combobox control to populate</param>
		Public Shared Sub PopulateLinkedComboBox(dist As String, IncludeBlankLine As Boolean, sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As TELTANORComboBox)
			' defers to the real populate method
			PopulateLinkedComboBox(dist, IncludeBlankLine, False, sortMode, display, ctl)
		End Sub

		''' <summary>
		''' Populates the specified combobox control with records from the cache that are linked to the specified district.
		''' </summary>
		''' <param name="dist">The district code to filter by</param>
		''' <param name="includeZeroCode">When True will include a Code of all zeros with the description of No code in the results.</param>
		''' <param name="sortMode">The sort order</param>
		''' <param name="display">The display mode</param>
		''' <param name="ctl">The combobox control to populate</param>
		Public Shared Sub PopulateLinkedComboBox(dist As String, IncludeBlankLine As Boolean, includeZeroCode As Boolean, sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As TELTANORComboBox)
			' An empty district leaves the control exactly as it was.
			If Not String.IsNullOrEmpty(dist) Then
				Try
					Dim dt As New DataTable

					' get the records from the master cache
					dt = GetLinkedVolDeds(dist, False)

					' add a blank row for "No Selection"
					If IncludeBlankLine Then
						Dim row As DataRow
						row = dt.NewRow
						' The blank row's code is CodeLength spaces, not an empty string.
						row(STR_ComboCode) = New String(" "c, CodeLength)
						row(STR_ComboName) = ""
						row(STR_DisplayCodeFirst) = ""
						row(STR_DisplayNameFirst) = ""
						dt.Rows.Add(row)
					End If

					' add a row for "No Code" if requested
					If includeZeroCode Then
						' With a CodeLength of 4, the row has code "0000" and shows as "0000 -
						' NO CODE" or "NO CODE - (0000)".
						Dim NoCodeCode As String = New [String]("0"c, CodeLength)
						Dim filter As String = CodeSpec.CodeFieldName & " = '" & NoCodeCode & "'"
						Dim rows() As DataRow = dt.[Select](filter)
						' The no-code row is added only when no row already has the all-zero
						' code, so it never appears twice.
						If rows Is Nothing OrElse rows.Length <= 0 Then
							Dim noCodeRow As DataRow = dt.NewRow()
							noCodeRow(STR_ComboCode) = NoCodeCode
							noCodeRow(STR_ComboName) = STR_NOCODE
							noCodeRow(STR_DisplayCodeFirst) = NoCodeCode & " - NO CODE"
							noCodeRow(STR_DisplayNameFirst) = "NO CODE - (" & NoCodeCode & ")"
							dt.Rows.Add(noCodeRow)
						End If
					End If

					' sort
					Try
						Dim sort As String = ""
						If sortMode = MasterfileSortMode.ByName Then
							sort = STR_ComboName
						Else
							sort = STR_ComboCode
						End If
						' The control shows the bound table through its DefaultView, so this
						' sort sets the list order. If sorting fails, the table order is kept.
						dt.DefaultView.Sort = sort & " ASC"
					Catch ex As Exception
					End Try

					' get the current value
					Dim curValue As String = ""
					Try
						' The selection is read before rebinding because assigning DataSource
						' resets it.
						If Not IsNothing(ctl.SelectedValue) Then
							curValue = ctl.SelectedValue.ToString
						End If
					Catch ex As Exception
					End Try

					' populate it
					Try
						With ctl
							.DataSource = dt
							If display = DisplayMode.CodeFirst Then
								.DisplayMember = STR_DisplayCodeFirst
							Else
								.DisplayMember = STR_DisplayNameFirst
							End If
							.ValueMember = STR_ComboCode
							' This is set last, after ValueMember, because the value is looked
							' up in the ValueMember column.
							.SelectedValue = curValue
						End With
					Catch ex As Exception
					End Try

				Catch ex As Exception
				End Try
			End If
		End Sub


	End Class ' PERPAY_VOL_DEDS_CACHE

	''' <summary>
	''' County link rows tie codes to a district and year. RecID tells the kind of link, and
	''' rows with 'DS' are the ones used for deduction schedules.
	''' </summary>
	Public Class PERPAY_M_COUNTY_LINK_CACHE
		Inherits DistrictYearDrivenMasterfileBaseClass(Of PERPAY_M_COUNTY_LINK_CACHE, M_COUNTY_LINK)

		Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
			Get
				' The DiNo, YrNo, XxNo and RecID columns named here are the ones
				' GetLinkedDedSchedule filters the links on. Renaming them breaks that filter.
				Return New MasterfileCodeSpec(2, " "c, True, "RecId", "XxNo", "DiNo", "YrNo", "County Link")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_M_COUNTY_LINK_CACHE

#Region "Pay Tables"
	''' <summary>
	''' Deduction schedules are cached per district and year. GetLinkedDedSchedule picks the
	''' district "00" schedules linked to one district.
	''' </summary>
	Public Class PERPAY_M_DED_SCHEDULE_CACHE
		Inherits DistrictYearDrivenMasterfileBaseClass(Of PERPAY_M_DED_SCHEDULE_CACHE, M_DED_SCHEDULE)

		Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(2, " "c, True, "MdsDedSched", "MdsDedSchedDesc", "MdsDiNo", "MdsYrNo", "Deduction Schedules")
			End Get
		End Property ' CodeSpec

		''' <summary>
		''' Returns Deduction Schedule records from the cache that are linked to the specified dist/year.
		''' </summary>
		''' <param name="dist">The district code</param>
		Public Shared Function GetLinkedDedSchedule(dist As String, year As String, IncludeBlankLine As Boolean, SendAll As Boolean) As DataTable

			Dim dt As New DataTable
			Try
				' Both district and year are required. Either one empty gives Nothing.
				If String.IsNullOrEmpty(dist) Then Return Nothing
				If String.IsNullOrEmpty(year) Then Return Nothing

				' Schedules are always read from the shared district "00" rows for the year.
				' The requested district only decides which of them are kept, through its
				' county links.
				Dim dyKey As String = GetDistFYKey("00", year)
				If Not _mySingleton._internalDS.Tables.Contains(dyKey) Then
					' Loads the district "00" rows for the year on first use.
					_mySingleton.GetRecordsFromDatabaseForDistrictYear("00", year)
				End If

				' copy the "dist" datatable's schema
				dt = _mySingleton._internalDS.Tables(dyKey).Copy()
				' Clear keeps the columns of the cached table and removes its rows.
				dt.Clear()
				dt.TableName = GetDistFYKey("00", year)

				If IncludeBlankLine Then
					Dim row As DataRow
					row = dt.NewRow
					row(STR_ComboCode) = ""
					row(STR_ComboName) = ""
					row(STR_DisplayCodeFirst) = ""
					row(STR_DisplayNameFirst) = ""
					dt.Rows.Add(row)
				End If


				Dim whereClause As String
				' The year is padded to two digits here as in the link filter below.
				whereClause = "MdsYrNo='" & year.PadLeft(2, "0"c) & "' and MdsDiNo='" & "00" & "'"
				If Not SendAll Then
					' Without SendAll, only rows whose MdsSeqNo is '01' are considered.
					whereClause += " and MdsSeqNo='01'"
				End If
				Dim drvRows() As DataRow = _mySingleton._internalDS.Tables(dyKey).Select(whereClause)

				'Get Links
				Dim dtLinks As New DataTable
				' The links are fetched once for the district and year and reused for every
				' schedule row.
				dtLinks = PERPAY_M_COUNTY_LINK_CACHE.GetAllForDistrictYear(dist, year)

				' export applicable rows
				For Each rDrv As DataRow In drvRows
					Try
						' The district and year are padded left to two digits and the schedule
						' code is padded right to 8 characters. District "5", year "3" and
						' schedule "AB" filter on DiNo '05', YrNo '03' and XxNo 'AB' followed
						' by six spaces.
						Dim filter As String = "DiNo= " & "'" & dist.PadLeft(2, "0"c) & "' and YrNo= " & "'" & year.PadLeft(2, "0"c) & "' and XxNo= " & "'" & rDrv("MdsDedSched").ToString.PadRight(8, " "c) & "' and RecID= 'DS'"
						Dim dvYearLinks As New DataView(dtLinks, filter, "RecID", DataViewRowState.CurrentRows)
						' A schedule is kept only when the district has at least one 'DS' link
						' for it in that year.
						If dvYearLinks.Count > 0 Then
							dt.ImportRow(rDrv)
						End If
					Catch ex As Exception
					End Try
				Next

			Catch ex As Exception
				' A failure returns Nothing, not whatever was built so far.
				Return Nothing
			End Try
			Return dt

		End Function

		''' <summary>
		''' Populates the specified combobox control with records from the cache that are linked to the specified district.
		''' </summary>
		''' <param name="dist">The district code to filter by</param>
		''' <param name="sortMode">The sort order</param>
		''' <param name="display">The display mode</param>
		''' <param name="ctl">The combobox control to populate</param>
		Public Overloads Shared Sub PopulateLinkedComboBox(dist As String, year As String, IncludeBlankLine As Boolean, sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As TELTANORComboBox)
			' defers to the real populate method
			PopulateLinkedComboBox(dist, year, IncludeBlankLine, False, sortMode, display, ctl)
		End Sub

		''' <summary>
		''' Populates the specified combobox control with records from the cache that are linked to the specified district.
		''' </summary>
		''' <param name="dist">The district code to filter by</param>
		''' <param name="includeZeroCode">When True will include a Code of all zeros with the description of No code in the results.</param>
		''' <param name="sortMode">The sort order</param>
		''' <param name="display">The display mode</param>
		''' <param name="ctl">The combobox control to populate</param>
		Public Overloads Shared Sub PopulateLinkedComboBox(dist As String, year As String, IncludeBlankLine As Boolean, includeZeroCode As Boolean, sortMode As MasterfileSortMode, ByVal display As DisplayMode, ByRef ctl As TELTANORComboBox)
			' An empty district leaves the control exactly as it was.
			If Not String.IsNullOrEmpty(dist) Then
				Try
					Dim dt As New DataTable

					' get the records from the master cache
					dt = GetLinkedDedSchedule(dist, year, False, False)

					' add a blank row for "No Selection"
					If IncludeBlankLine Then
						Dim row As DataRow
						row = dt.NewRow
						' The blank row's code is CodeLength spaces, not an empty string.
						row(STR_ComboCode) = New String(" "c, CodeLength)
						row(STR_ComboName) = ""
						row(STR_DisplayCodeFirst) = ""
						row(STR_DisplayNameFirst) = ""
						dt.Rows.Add(row)
					End If

					' add a row for "No Code" if requested
					If includeZeroCode Then
						Dim NoCodeCode As String = New [String]("0"c, CodeLength)
						Dim filter As String = CodeSpec.CodeFieldName & " = '" & NoCodeCode & "'"
						Dim rows() As DataRow = dt.[Select](filter)
						' The no-code row is added only when no row already has the all-zero
						' code.
						If rows Is Nothing OrElse rows.Length <= 0 Then
							Dim noCodeRow As DataRow = dt.NewRow()
							noCodeRow(STR_ComboCode) = NoCodeCode
							noCodeRow(STR_ComboName) = STR_NOCODE
							noCodeRow(STR_DisplayCodeFirst) = NoCodeCode & " - NO CODE"
							noCodeRow(STR_DisplayNameFirst) = "NO CODE - (" & NoCodeCode & ")"
							dt.Rows.Add(noCodeRow)
						End If
					End If

					' sort
					Try
						Dim sort As String = ""
						If sortMode = MasterfileSortMode.ByName Then
							sort = STR_ComboName
						Else
							sort = STR_ComboCode
						End If
						' This sort sets the order the control lists through the DefaultView.
						dt.DefaultView.Sort = sort & " ASC"
					Catch ex As Exception
					End Try

					' get the current value
					Dim curValue As String = ""
					Try
						' The selection is read before rebinding because assigning DataSource
						' resets it.
						If Not IsNothing(ctl.SelectedValue) Then
							curValue = ctl.SelectedValue.ToString
						End If
					Catch ex As Exception
					End Try

					' populate it
					Try
						With ctl
							.DataSource = dt
							If display = DisplayMode.CodeFirst Then
								.DisplayMember = STR_DisplayCodeFirst
							Else
								.DisplayMember = STR_DisplayNameFirst
							End If
							.ValueMember = STR_ComboCode
							' This is set after ValueMember so the value can be found in that
							' column.
							.SelectedValue = curValue
						End With
					Catch ex As Exception
					End Try

				Catch ex As Exception
				End Try
			End If
		End Sub

	End Class ' PERPAY_M_DED_SCHEDULE_CACHE
#End Region

	Public Class PERPAY_M_PAY_DED_RULE_CACHE
		Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_PAY_DED_RULE_CACHE, M_PAY_DED_RULE)

		Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(2, " "c, True, "PdrCode", "PdrName", "PdrDiNo", "", "Deduction Rule Codes")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_M_PAY_DED_RULE_CACHE

	Public Class PERPAY_M_DED_RATE_CACHE
		Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_DED_RATE_CACHE, M_DED_RATE)

		Protected Overrides ReadOnly Property CodeSpecInt() As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(4, " "c, True, "MdrCode", "MdrVdNo", "MdrDiNo", "", "Deduction Rate")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_M_DED_RATE_CACHE

	Public Class PERPAY_DISTRICT_CACHE
		Inherits CodeDrivenMasterfileBaseClass(Of PERPAY_DISTRICT_CACHE, DISTRICT)

		Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(2, "0"c, False, "No", "Name", "", "", "District Records")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_DISTRICT_CACHE

	Public Class PERPAY_M_BOARD_DATES_CACHE
		Inherits DistrictYearDrivenMasterfileBaseClass(Of PERPAY_M_BOARD_DATES_CACHE, M_BOARD_DATES)

		Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(2, "0"c, False, "MbdYrNo", "MbdYrNo", "MbdDiNo", "MbdYrNo", "Board Dates")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_M_BOARD_DATES_CACHE

	Public Class PERPAY_M_CERTIF_LEVEL_CACHE
		Inherits CodeDrivenMasterfileBaseClass(Of PERPAY_M_CERTIF_LEVEL_CACHE, M_CERTIF_LEVEL)

		Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(2, "0"c, False, "Code", "Name", "", "", "Certificate Levels")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_M_CERTIF_LEVEL_CACHE

	Public Class PERPAY_M_CERTIF_TYPE_CACHE
		Inherits CodeDrivenMasterfileBaseClass(Of PERPAY_M_CERTIF_TYPE_CACHE, M_CERTIF_TYPE)

		Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "", "", "Certificate Types")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_M_CERTIF_TYPE_CACHE

	Public Class PERPAY_M_CREDENTIAL_CACHE
		Inherits CodeDrivenMasterfileBaseClass(Of PERPAY_M_CREDENTIAL_CACHE, M_CREDENTIAL)

		Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(8, " "c, True, "Code", "Name", "", "", "Credentials")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_M_CREDENTIAL_CACHE

	Public Class PERPAY_M_CRED_MASTERS_CACHE
		Inherits CodeDrivenMasterfileBaseClass(Of PERPAY_M_CRED_MASTERS_CACHE, M_CRED_MASTERS)

		Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(8, " "c, True, "CrmCode", "CrmName", "", "", "Credentials Master")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_M_CRED_MASTERS_CACHE

	Public Class PERPAY_M_DEGREE_TYPE_CACHE
		Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_DEGREE_TYPE_CACHE, M_DEGREE_TYPE)

		Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Degree Types")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_M_DEGREE_TYPE_CACHE

	Public Class PERPAY_M_HANDICAP_CACHE
		Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_HANDICAP_CACHE, M_HANDICAP)

		Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(4, " "c, True, "Code", "Name", "Dist", "", "Handicap")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_M_HANDICAP_CACHE

	Public Class PERPAY_M_HOSPITAL_CACHE
		Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_HOSPITAL_CACHE, M_HOSPITAL)

		Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(4, " "c, True, "Code", "Name", "Dist", "", "Hospital Codes")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_M_HOSPITAL_CACHE

	Public Class PERPAY_M_COMMENT_TYPE_CACHE
		Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_COMMENT_TYPE_CACHE, M_COMMENT_TYPE)

		Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(2, " "c, True, "Code", "Name", "Dist", "", "Comment Types")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_M_COMMENT_TYPE_CACHE

	Public Class PERPAY_M_IMMUNIZATION_CACHE
		Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_IMMUNIZATION_CACHE, M_IMMUNIZATION)

		Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(4, " "c, True, "Code", "Name", "Dist", "", "Immunization")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_M_IMMUNIZATION_CACHE

	Public Class PERPAY_M_INS_ED_COMP_CACHE
		Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_INS_ED_COMP_CACHE, M_INS_ED_COMP)

		Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(8, "0"c, False, "Code", "Name", "Dist", "", "Inservice ed component")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_M_INS_ED_COMP_CACHE

	Public Class PERPAY_M_INSTITUTION_CACHE
		Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_INSTITUTION_CACHE, M_INSTITUTION)

		Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(6, "0"c, False, "Code", "Name", "Dist", "", "Institutions (Colleges)")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_M_INSTITUTION_CACHE

	Public Class PERPAY_M_INSUR_CARRIER_CACHE
		Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_INSUR_CARRIER_CACHE, M_INSUR_CARRIER)

		Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(4, " "c, True, "Code", "Name", "Dist", "", "Insurance carrier")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_M_INSUR_CARRIER_CACHE

	Public Class PERPAY_M_MEDICAL_CACHE
		Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_MEDICAL_CACHE, M_MEDICAL)

		Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(4, " "c, True, "Code", "Name", "Dist", "", "Medical Codes")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_M_MEDICAL_CACHE

	Public Class PERPAY_M_PROGRAM_GRAD_CACHE
		Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_PROGRAM_GRAD_CACHE, M_PROGRAM_GRAD)

		Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(4, "0"c, False, "Code", "Name", "Dist", "", "Program of Graduation")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_M_PROGRAM_GRAD_CACHE

	Public Class PERPAY_M_SKILL_CODE_CACHE
		Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_SKILL_CODE_CACHE, M_SKILL_CODE)

		Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(4, " "c, True, "Code", "Name", "Dist", "", "Skill Codes")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_M_SKILL_CODE_CACHE

	Public Class PERPAY_M_SUBJECT_CACHE
		Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_SUBJECT_CACHE, M_SUBJECT)

		Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(4, "0"c, False, "Code", "Name", "Dist", "", "Subject Codes")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_M_SUBJECT_CACHE

	Public Class PERPAY_BENEFIT_CTL_CACHE
		Inherits CodeDrivenMasterfileBaseClass(Of PERPAY_BENEFIT_CTL_CACHE, BENEFIT_CTL)

		Protected Overrides ReadOnly Property CodeSpecInt As MasterfileCodeSpec
			Get
				Return New MasterfileCodeSpec(2, " "c, True, "Key", "", "", "", "Benefit Control")
			End Get
		End Property ' CodeSpec

	End Class ' PERPAY_BENEFIT_CTL_CACHE

	Partial Public Class PERPAY_M_ABS_REASON_CACHE
		Inherits DistrictDrivenMasterfileBaseClass(Of PERPAY_M_ABS_REASON_CACHE, M_ABS_REASON)

	End Class ' PERPAY_M_ABS_REASON_CACHE

#End Region

#End Region

End Class

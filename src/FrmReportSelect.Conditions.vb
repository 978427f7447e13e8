Imports C1.C1Report
Imports System.Data.SqlClient
Imports C1.Win.C1TrueDBGrid

Partial Public Class FrmReportSelect
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one SQL condition "field op value" for criteria row nr, read from that row's
    ''' cbparam/cbop/cbvalue boxes, or from the w* arguments when fixparam is True. The parameter
    ''' type picks how the value is quoted or expanded. Any type not listed below, or a DATEPART
    ''' text that is not recognised, leaves the Select without a Return, so the function returns
    ''' Nothing.
    ''' </summary>
    Private Function get_where(ByVal nr As Integer, Optional ByVal fixparam As Boolean = False, Optional ByVal wdbfeld As String = "", Optional ByVal wop As String = "", Optional ByVal wvalue As String = "", Optional ByVal wparamtyp As String = "") As String
        Dim cbparam As ComboBox
        Dim cbOp As ComboBox
        Dim cbValue As ComboBox
        Dim dbfeld, Op As String
        Dim Value2 As String = ""
        Dim paramtyp As String = ""
        If Not fixparam Then

            ' CtrlList is shared by the whole form and GetControl adds to it, so it is cleared
            ' before each lookup to make CtrlList(0) the control just searched for.
            CtrlList.Clear()
            GetControl(Me, "cbparam" & Trim(Str(nr)), CtrlList, False)
            cbparam = CtrlList(0)
            CtrlList.Clear()
            GetControl(Me, "cbop" & Trim(Str(nr)), CtrlList, False)
            cbOp = CtrlList(0)
            CtrlList.Clear()
            GetControl(Me, "cbvalue" & Trim(Str(nr)), CtrlList, False)
            cbValue = CtrlList(0)
            ' dr is a form-level field that other handlers also overwrite. Findrow returns the
            ' first parameter row whose Bezeichnung equals the shown text.
            dr = Findrow(cbparam.Text)
            Op = cbOp.Text
            Dim paramtypComplete As String = dr("Paramtype").ToString
            Dim paramtypen As String() = paramtypComplete.Split(";")
            Dim dbfeldComplete As String = dr("dbfeldname").ToString
            Dim datenfelder As String() = dbfeldComplete.Split(";")
            ' A ';'-split dbfeldname lets one parameter filter on a key or on text. With
            ' dbfeldname "KeyId;Name" and Paramtype "int;varchar", picking list item 5 gives
            ' "KeyId = 5". Typing "Mü" instead gives "Name = 'Mü'". Paramtype must have as many
            ' parts as dbfeldname, or paramtypen(1) throws.
            If datenfelder.Length > 1 And cbValue.SelectedIndex > -1 Then
                Value2 = cbValue.SelectedValue
                dbfeld = datenfelder(0)
                paramtyp = paramtypen(0)
            Else
                Value2 = cbValue.Text
                If datenfelder.Length > 1 Then
                    dbfeld = datenfelder(1)
                    paramtyp = paramtypen(1)
                Else
                    dbfeld = datenfelder(0)
                    paramtyp = paramtypen(0)
                End If
            End If
        Else
            dbfeld = wdbfeld
            Op = wop
            Value2 = wvalue
            paramtyp = wparamtyp
        End If

        ' UCase makes the type match ignore case, so "Varchar" and "VARCHAR" take the same branch.
        Select Case UCase(paramtyp)
            Case "VARCHAR", "STRING", "CHAR"
                ' Each single quote is doubled so the value stays one SQL string literal, for
                ' example O'Brien becomes 'O''Brien'.
                Return dbfeld & " " & Op & " '" & Replace(Value2, "'", "''") & "'"
            Case "INTEGER", "INT"
                Dim n As Decimal
                ' Parsing and printing both use the invariant culture, so "12.5" is written as
                ' 12.5. Float style has no thousands separator, so "12,5" fails to parse and the
                ' line below quotes it as '12,5' instead.
                If Decimal.TryParse(Value2, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, n) Then Return dbfeld & " " & Op & " " & n.ToString(Globalization.CultureInfo.InvariantCulture)
                Return dbfeld & " " & Op & " '" & Replace(Value2, "'", "''") & "'"
            ' Value2 is lowercased, so the period names match in any case. In each BETWEEN, the
            ' get_dateperiode call with 1 gives the lower bound and the call with 0 gives the
            ' upper bound.
            Case "DATEPART"
                Select Case LCase(Value2)

                    Case "letzte woche"
                        Return dbfeld & " between dbo.get_dateperiode('LastWeek',1) and dbo.get_dateperiode('LastWeek',0)"
                    Case "letzter monat"
                        Return dbfeld & " between dbo.get_dateperiode('LastMonth',1) and dbo.get_dateperiode('LastMonth',0)"
                    Case "letztes quartal"
                        Return dbfeld & " between dbo.get_dateperiode('LastQuarter',1) and dbo.get_dateperiode('LastQuarter',0)"
                    Case "letztes jahr"
                        Return dbfeld & " between dbo.get_dateperiode('LastYear',1) and dbo.get_dateperiode('LastYear',0)"
                    Case "aktuelle woche"
                        Return dbfeld & " between dbo.get_dateperiode('ActWeek',1) and dbo.get_dateperiode('ActWeek',0)"
                    Case "aktueller monat"
                        Return dbfeld & " between dbo.get_dateperiode('ActMonth',1) and dbo.get_dateperiode('ActMonth',0)"
                    Case "aktuelles quartal"
                        Return dbfeld & " between dbo.get_dateperiode('ActQuarter',1) and dbo.get_dateperiode('ActQuarter',0)"
                    Case "aktuelles jahr"
                        Return dbfeld & " between dbo.get_dateperiode('ActYear',1) and dbo.get_dateperiode('ActYear',0)"
                    Case Else
                End Select

            ' Style 104 in CONVERT reads the text as dd.mm.yyyy, so Value2 must be in that form.
            ' Doubling quotes here covers every operator below.
            Case "DATUM"
                Value2 = Replace(Value2, "'", "''")
                Select Case Op
                    ' "=" is widened to the whole day from 00:00:00 to 23:59:59, so stored times
                    ' on that day still match.
                    Case "="
                        Return dbfeld & " >= convert(datetime,'" & Value2 & " 00:00:00',104) and " & dbfeld & " <= convert(datetime,'" & Value2 & " 23:59:59',104)"
                    ' "<>" is the inverse of that range and is wrapped in parentheses so it can be
                    ' joined safely with and/or.
                    Case "<>"
                        Return "(" & dbfeld & " <  convert(datetime,'" & Value2 & " 00:00:00',104) or " & dbfeld & " >  convert(datetime,'" & Value2 & " 23:59:59',104))"
                    Case ">="
                        Return dbfeld & " " & Op & " convert(datetime,'" & Value2 & " 00:00:00',104)"
                    ' ">" compares against 23:59:59, so the named day itself is excluded. ">=" and
                    ' "<" use midnight, so ">=" includes the day and "<" excludes it.
                    Case ">"
                        Return dbfeld & " " & Op & " convert(datetime,'" & Value2 & " 23:59:59',104)"
                    Case "<"
                        Return dbfeld & " " & Op & " convert(datetime,'" & Value2 & " 00:00:00',104)"
                    Case "<="
                        Return dbfeld & " " & Op & " convert(datetime,'" & Value2 & " 23:59:59',104)"
                    Case Else
                        Return dbfeld & " " & Op & " convert(datetime,'" & Value2 & " 00:00:00',104)"

                End Select

            ' Value2 is turned into a Date using the current culture, moved one day ahead, and
            ' written back as dd.MM.yyyy to suit style 104. "<= D" then becomes "<= D+1 00:00:00".
            Case "DATUM+1"
                Dim thedate As Date
                thedate = Value2
                thedate = DateAdd(DateInterval.Day, 1, thedate)
                Value2 = thedate.ToString("dd.MM.yyyy")
                Return dbfeld & " " & Op & " convert(datetime,'" & Value2 & " 00:00:00',104)"

            Case "BOOLEAN"
                ' Only "TRUE" or "JA" in any case gives 1. Every other text, empty included, gives
                ' 0.
                If UCase(Value2) = "TRUE" Or UCase(Value2) = "JA" Then
                    Return dbfeld & " " & Op & " 1"
                Else
                    Return dbfeld & " " & Op & " 0"
                End If

            Case Else

        End Select

    End Function

    ''' <summary>
    ''' Turns a fixed parameter's value into what is bound as a report parameter rather than into
    ''' SQL. Most types return the value as it is. DATEPART fills the shared paramvalue1 and
    ''' paramvalue2 fields with the start of the first day and the end of the last day, and then
    ''' returns "".
    ''' </summary>
    Private Function get_where_fix(ByVal nr As Integer, Optional ByVal fixparam As Boolean = False, Optional ByVal wdbfeld As String = "", Optional ByVal wop As String = "", Optional ByVal wvalue As String = "", Optional ByVal wparamtyp As String = "") As String
        Dim Value2 As String = wvalue
        Dim paramtyp As String = wparamtyp

        Select Case UCase(paramtyp)
            Case "VARCHAR", "STRING", "CHAR"
                Return Value2
            Case "INTEGER", "INT"
                Return Value2
            Case "DATEPART"
                Select Case LCase(Value2)

                    Case "letzte woche"

                        ' Get_Param1 returns a short date string, and the time suffix here widens
                        ' it to the full first and last day.
                        paramvalue1 = Get_Param1("@FIRSTOFLASTWEEK") & " 00:00:00"
                        paramvalue2 = Get_Param1("@LASTOFLASTWEEK") & " 23:59:59"
                        Return ""

                    Case "letzter monat"
                        paramvalue1 = Get_Param1("@FIRSTOFLASTMONTH") & " 00:00:00"
                        paramvalue2 = Get_Param1("@LASTOFLASTMONTH") & " 23:59:59"
                        Return ""


                    Case "letztes quartal"
                        paramvalue1 = Get_Param1("@FIRSTOFLASTQUARTER") & " 00:00:00"
                        paramvalue2 = Get_Param1("@LASTOFLASTQUARTER") & " 23:59:59"
                        Return ""

                    Case "letztes jahr"
                        paramvalue1 = Get_Param1("@FIRSTOFLASTYEAR") & " 00:00:00"
                        paramvalue2 = Get_Param1("@LASTOFLASTYEAR") & " 23:59:59"
                        Return ""

                    Case "aktuelle woche"

                        paramvalue1 = Get_Param1("@FIRSTOFACTWEEK") & " 00:00:00"
                        paramvalue2 = Get_Param1("@LASTOFACTWEEK") & " 23:59:59"
                        Return ""

                    Case "aktueller monat"
                        paramvalue1 = Get_Param1("@FIRSTOFACTMONTH") & " 00:00:00"
                        paramvalue2 = Get_Param1("@LASTOFACTMONTH") & " 23:59:59"
                        Return ""

                    Case "aktuelles quartal"
                        paramvalue1 = Get_Param1("@FIRSTOFACTQUARTER") & " 00:00:00"
                        paramvalue2 = Get_Param1("@LASTOFACTQUARTER") & " 23:59:59"
                        Return ""

                    Case "aktuelles jahr"
                        paramvalue1 = Get_Param1("@FIRSTOFACTYEAR") & " 00:00:00"
                        paramvalue2 = Get_Param1("@LASTOFACTYEAR") & " 23:59:59"
                        Return ""

                    ' This is the only mixed period: it runs from the start of the current year to
                    ' the end of the previous month.
                    Case "aktuelles jahr bis ende letzter monat"
                        paramvalue1 = Get_Param1("@FIRSTOFACTYEAR") & " 00:00:00"
                        paramvalue2 = Get_Param1("@LASTOFLASTMONTH") & " 23:59:59"
                        Return ""

                    Case Else
                End Select

            Case "DATUM"
                Return Value2
            Case "DATUM+1"
                Return Value2
            Case "BOOLEAN"
                If UCase(Value2) = "TRUE" Or UCase(Value2) = "JA" Then
                    ' Same mapping as in get_where: "TRUE" or "JA" gives "1", anything else gives
                    ' "0".
                    Return "1"
                Else
                    Return "0"
                End If

            Case Else
                Return Value2

        End Select

    End Function

    ''' <summary>
    ''' Opening the value list of a row may show a picker instead. For a "Datum" parameter a
    ''' calendar opens at the mouse position. For the three org-tree Feldbezug kinds a tree selector
    ''' opens.
    ''' </summary>
    Private Sub cbvalue1_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbvalue1.DropDown, cbvalue2.DropDown, cbvalue3.DropDown, cbvalue4.DropDown, cbvalue5.DropDown, cbvalue6.DropDown, cbvalue7.DropDown
        ' Findrow returns Nothing when the parameter box is empty or unknown. dr(...) then throws,
        ' and the empty catch ends the handler quietly.
        Try

            Dim nr As Integer = ParamNr(sender.name)
            Dim cbparam As ComboBox
            Dim cbValue As ComboBox
            CtrlList.Clear()
            GetControl(Me, "cbparam" & Trim(Str(nr)), CtrlList, False)
            cbparam = CtrlList(0)
            CtrlList.Clear()
            GetControl(Me, "cbvalue" & Trim(Str(nr)), CtrlList, False)
            cbValue = CtrlList(0)
            dr = Findrow(cbparam.Text)
            ' This comparison is case-sensitive, unlike the UCase match in get_where, so only the
            ' exact spelling "Datum" opens the calendar.
            If dr("Paramtype") = "Datum" Then
                Dim newdate As New frmCalendar
                newdate.StartPosition = FormStartPosition.Manual
                newdate.Location = Cursor.Position
                newdate.ShowDialog()
                If newdate.DialogResult = System.Windows.Forms.DialogResult.OK Then
                    CtrlList.Clear()
                    GetControl(Me, "cbvalue" & Trim(Str(nr)), CtrlList, False)
                    cbValue = CtrlList(0)

                    cbValue.DropDownStyle = ComboBoxStyle.Simple
                    ' Only the start date of the calendar selection is used.
                    cbValue.Text = newdate.MonthCalendar1.SelectionRange.Start.Date
                    cbValue.DropDownStyle = ComboBoxStyle.DropDown
                    cbValue.Focus()
                    cbValue.DropDownStyle = ComboBoxStyle.DropDown

                End If
                ' ShowDialog does not dispose the form, so each picker is disposed here after its
                ' result has been read.
                newdate.Dispose()
            End If
            If dr("Feldbezug") = "OESelectSingle" Or dr("Feldbezug") = "OESelectMulti" Or dr("Feldbezug") = "OEMa" Then
                Dim opentreemulti As New frmTreeselect(dr("Feldbezug"))
                opentreemulti.StartPosition = FormStartPosition.Manual
                opentreemulti.Location = Cursor.Position
                opentreemulti.ShowDialog()
                If opentreemulti.DialogResult = System.Windows.Forms.DialogResult.OK Then
                    If dr("Feldbezug") = "OESelectSingle" Then
                        GetControl(Me, "cbvalue" & Trim(Str(nr)), CtrlList, False)
                        cbValue = CtrlList(0)

                        cbValue.DropDownStyle = ComboBoxStyle.Simple
                        cbValue.Text = opentreemulti.SelectedValues
                        cbValue.DropDownStyle = ComboBoxStyle.DropDown
                    Else
                        GetControl(Me, "cbvalue" & Trim(Str(nr)), CtrlList, False)
                        cbValue = CtrlList(0)

                        cbValue.DropDownStyle = ComboBoxStyle.Simple
                        ' For multi-selection the list is replaced by a single item holding the
                        ' whole SelectedValues string, which is also shown as the text.
                        cbValue.Items.Clear()
                        cbValue.Items.Add(opentreemulti.SelectedValues)
                        cbValue.Text = opentreemulti.SelectedValues
                        cbValue.DropDownStyle = ComboBoxStyle.DropDown
                    End If
                End If
                opentreemulti.Dispose()
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Passing True also clears the chosen saved parameter set before the rows are rebuilt.
    ''' </summary>
    Private Sub BtnInitParam_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnInitParam.Click
        Init_Params(True)
    End Sub

    Private Sub cbandor1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbandor1.SelectedIndexChanged, cbandor2.SelectedIndexChanged, cbandor3.SelectedIndexChanged, cbandor4.SelectedIndexChanged, cbandor5.SelectedIndexChanged, cbandor6.SelectedIndexChanged
        ' On_Load suppresses this handler while the form fills the boxes in code.
        If On_Load Then Exit Sub
        ' A changed and/or drops any hand-edited filter and hides its marker, so the filter is
        ' built from the boxes again.
        WhereModified = False
        PictureBox1.Visible = False
        s = ParamNr(sender.name)
        ' s holds the digit from ParamNr as a string, and "+ 1" adds to it numerically. For
        ' cbandor3, s becomes 4 and row 4 is enabled. When no control matches the name, the loop
        ' does nothing.
        s = s + 1
        ' enable the next row
        CtrlList.Clear()
        GetControl(Me, "cbparam" & s, CtrlList, False)
        For Each ctrl As ComboBox In CtrlList
            ctrl.Enabled = True
        Next
        CtrlList.Clear()
        GetControl(Me, "cbop" & s, CtrlList, False)
        For Each ctrl As ComboBox In CtrlList
            ctrl.Enabled = True
        Next
        CtrlList.Clear()
        GetControl(Me, "cbvalue" & s, CtrlList, False)
        For Each ctrl As ComboBox In CtrlList
            ctrl.Enabled = True
        Next
        CtrlList.Clear()
        GetControl(Me, "cbandor" & s, CtrlList, False)
        For Each ctrl As ComboBox In CtrlList
            ctrl.Enabled = True
        Next
    End Sub
    ''' <summary>
    ''' Clears and disables the row after s, not row s itself. Init_ParamRow("2") resets row 3. The
    ''' and/or box is only emptied and keeps its enabled state.
    ''' </summary>
    Private Sub Init_ParamRow(ByVal s As String)
        s = s + 1
        CtrlList.Clear()
        GetControl(Me, "cbparam" & s, CtrlList, False)
        For Each ctrl As ComboBox In CtrlList
            Try
                ctrl.Text = ""
            Catch ex As Exception

            End Try
            ctrl.Enabled = False
        Next
        CtrlList.Clear()
        GetControl(Me, "cbop" & s, CtrlList, False)
        For Each ctrl As ComboBox In CtrlList
            ctrl.Text = ""
            ctrl.Enabled = False
        Next
        CtrlList.Clear()
        GetControl(Me, "cbvalue" & s, CtrlList, False)
        For Each ctrl As ComboBox In CtrlList
            ctrl.Text = ""
            ctrl.Enabled = False
        Next
        CtrlList.Clear()
        GetControl(Me, "cbandor" & s, CtrlList, False)
        For Each ctrl As ComboBox In CtrlList
            ctrl.Text = ""
        Next
    End Sub

    ''' <summary>
    ''' The delete button of row n clears row n+1. For BtnParamDel1, ParamNr gives "1", so row 2 is
    ''' reset.
    ''' </summary>
    Private Sub BtnParamDel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParamDel1.Click, BtnParamDel2.Click, BtnParamDel3.Click, BtnParamDel4.Click, BtnParamDel5.Click, BtnParamDel6.Click
        Init_ParamRow(ParamNr(sender.name))

    End Sub

End Class

Imports myGTOOL
Imports myGTOOL.MDBTool
Module GSTR7Imp
    ''' <summary>
    ''' LEDGERFLAG value that tags the ONLINEMAST rows written by SaveGSTR7_Summary. The delete at
    ''' the start of that function matches on this value and the month, so rows carrying other
    ''' LEDGERFLAG values for the same month are left alone.
    ''' </summary>
    Public Const GSTR7SUMMARY As Integer = 11 'GSTR7 SUMMARY ONLINEMAST
    '========================================================
    Public Function SaveGSTR7_TDS(ByVal xDataFile As String, ByVal CMonth As Integer, ByVal CYear As String, Optional ByRef xDelFlag As Boolean = True,
                                Optional ByRef xIsAmend As Boolean = False,
                                Optional ByRef xPrgBar As System.Windows.Forms.ProgressBar = Nothing, Optional ByRef xPrgLbl As System.Windows.Forms.Label = Nothing, Optional ByRef xLblCnt As System.Windows.Forms.Label = Nothing,
                                Optional PartyJsonStr As String = "", Optional ByRef xpgbar1 As System.Windows.Forms.ProgressBar = Nothing) As Integer
        '---------------------------------------------------------------------------------------------
        Dim cArr As ArrayList = Nothing
        Dim sqlstr As String = ""
        ' Counts the TDS rows whose UPDATE step finished without an exception. This count is
        ' returned and also shown in the final progress label.
        Dim SaveCtr As Integer = 0
        Dim TabId As Integer = 0
        Dim CDet As Hashtable = Nothing
        Dim CPartyDet() As String = Nothing
        Dim FDet As Hashtable = Nothing
        Dim FData As String = ""
        '---------------------------------------------------
        Try
            ' A missing file returns 0 before any progress control or table is touched. If reading
            ' the file throws, the error is only shown, and the code goes on to parse whatever
            ' FData holds at that point.
            If Not My.Computer.FileSystem.FileExists(xDataFile) Then
                MsgBox("GSTR-7 Data file not found !", MsgBoxStyle.Information)
                Return 0
            Else
                FData = My.Computer.FileSystem.ReadAllText(xDataFile)
            End If
        Catch
            MsgBox(Err.Description, MsgBoxStyle.Information)
        End Try
        '--------------------------------------------------------------------
        Try
            ' The progress controls are optional and default to Nothing. Touching a member of
            ' Nothing throws, and the empty Catch swallows it, so callers without a form can pass
            ' no controls at all.
            xPrgBar.Value = 0
            xPrgBar.Step = 1
            xPrgBar.Visible = True
            xLblCnt.Visible = True
        Catch
        End Try
        '---------------------------------------------------
        Try
            ' The whole file is parsed into nested Hashtables and ArrayLists that are indexed by
            ' JSON key. Parse errors are shown and leave FDet as Nothing, which skips all later
            ' database work.
            FDet = MyJson.parseValue(FData, 0)
        Catch
            MsgBox(Err.Description, MsgBoxStyle.Information)
        End Try
        '------------------------------------------------------------------
        Try
            If IsNothing(FDet) = False Then
                ' The records are expected under data.tds. A Hashtable returns Nothing for a
                ' missing key, so a file without "data" makes the chained index throw. The outer
                ' Catch then reports it, and nothing is deleted or inserted.
                cArr = CType(FDet("data")("tds"), ArrayList)
                If IsNothing(cArr) = False Then

                    Try
                        ' Maximum equals the record count, and Step is 1 from above. One
                        ' PerformStep per record therefore fills the bar exactly when the last
                        ' record has been handled.
                        xPrgBar.Maximum = cArr.Count
                        xPrgBar.Visible = True
                        xPrgLbl.Visible = True
                    Catch
                    End Try
                    '---------------------------------------------
                    If xDelFlag = True Then
                        ' The delete runs only after a tds array has been found, so a file with no
                        ' records keeps the month's existing rows. The filter is on CMONTH alone,
                        ' so rows of that month from any CYear are removed.
                        myGTOOL.MDBTool.DBQuery(StructM.Con, "DELETE FROM TDSMASTER WHERE CMONTH=" & CMonth, False)
                    End If
                    '---------------------------------------------
                    Try
                        xLblCnt.Text = ""
                        xLblCnt.Update()
                    Catch
                    End Try
                    For i As Integer = 0 To cArr.Count - 1
                        ' Lets the form repaint and handle input between records, because this
                        ' loop runs on the UI thread.
                        System.Windows.Forms.Application.DoEvents()
                        Try
                            xPrgBar.PerformStep()
                            xPrgBar.Update()
                        Catch
                        End Try
                        Try
                            ' Shows the 1-based position against the total. The fourth record of
                            ' ten shows "4/10".
                            xLblCnt.Text = i + 1 & "/" & cArr.Count
                            xLblCnt.Update()
                        Catch
                        End Try
                        Try
                            '----------------------------------------------------------------------
                            CDet = CType(cArr(i), Hashtable)
                            '----------------------------------------------------------------------
                            Try
                                ' Each record is stored in two steps. An INSERT with a fresh TabId
                                ' from GetNextId creates the row with its month fields and
                                ' SAVEFLAG 'Add', and the UPDATE below fills the remaining columns
                                ' by that TabId.
                                TabId = myGTOOL.MDBTool.GetNextId(StructM.Con, "TDSMASTER", "TabId")
                                sqlstr = "Insert Into TDSMASTER (TabId,CMonth,CMONTHSTR,SAVEFLAG) VALUES(" & TabId & "," & CMonth & ",'" & GetMonthName(CMonth, "", False, 0) & "','Add')"
                                DBQuery(StructM.Con, sqlstr, True)
                            Catch
                            End Try
                            '----------------------------------------------------------------------
                            Try
                                ' The party is looked up as a supplier by the deductee GSTIN and
                                ' name. The array that comes back is read by position below: 0 to
                                ' PARTYID, 1 to PGSTIN, 2 to PNAME, 3 to PSTATE, and 4 to
                                ' PSTATECODE through Val.
                                CPartyDet = GetPartyDet("SUPPLIER", CDet("gstin_ded"), CDet("deductee_name"), "", "")
                            Catch
                            End Try
                            '----------------------------------------------------------------------
                            Try
                                sqlstr = "UPDATE TDSMASTER SET "
                                ' SUPPLYTYPE is "I" whenever the IGST amount is non-zero and "S"
                                ' otherwise. For example, iamt "0.00" gives Val 0 and "S", while
                                ' iamt "180" gives "I".
                                sqlstr += "CYEAR='" & CYear & "',SUPPLYTYPE='" & IIf(Val(CDet("iamt")) = 0, "S", "I") & "',"
                                ' Single quotes in text values are doubled so that they stay
                                ' inside the SQL string literals. PARTYID is written without
                                ' quotes, as a number.
                                sqlstr += "PARTYID = " & CPartyDet(0) & ",PGSTIN = '" & Replace(CPartyDet(1), "'", "''") & "',"
                                sqlstr += "PSTATE = '" & Replace(CPartyDet(3), "'", "''") & "',PSTATECODE = " & Val(CPartyDet(4)) & ","
                                ' The deducted amount and the three tax amounts are each rounded
                                ' to 2 decimals with the Normal round type before being written.
                                ' For example, a value of 1234.567 becomes 1234.57.
                                sqlstr += "PNAME = '" & Replace(CPartyDet(2), "'", "''") & "',NETVAL=" & myGTOOL.NumTool.GetRoundedVal(Val(CDet("amt_ded")), 2, myGTOOL.NumTool.RoundType.Normal) & ","
                                sqlstr += "TIGST=" & myGTOOL.NumTool.GetRoundedVal(Val(CDet("iamt")), 2, myGTOOL.NumTool.RoundType.Normal) & ",TCGST=" & myGTOOL.NumTool.GetRoundedVal(Val(CDet("camt")), 2, myGTOOL.NumTool.RoundType.Normal) & ","
                                ' ISAMEND stores the xIsAmend flag as 1 or 0, and REMARK is
                                ' cleared. This is the last SET item, so it carries no trailing
                                ' comma before the WHERE clause.
                                sqlstr += "TSGST=" & myGTOOL.NumTool.GetRoundedVal(Val(CDet("samt")), 2, myGTOOL.NumTool.RoundType.Normal) & ", ISAMEND=" & IIf(xIsAmend = True, 1, 0) & ",REMARK=''"
                                sqlstr += " WHERE TABID=" & TabId
                                DBQuery(StructM.Con, sqlstr, True)
                                '------------------------------------------------------------------
                                SaveCtr += 1
                            Catch
                                MsgBox(Err.Description, MsgBoxStyle.Information)
                            End Try
                        Catch ex As Exception
                            MsgBox(Err.Description, MsgBoxStyle.Information)
                        End Try
                    Next
                    ' Called once on TDSMASTER after the loop ends, however many records failed
                    ' along the way.
                    myGTOOL.MDBTool.UpdtDBNullField(StructM.Con, "TDSMASTER", "")
                End If
                '--------------------------------------------------------------------
            End If
        Catch
            MsgBox(Err.Description, MsgBoxStyle.Critical)
        End Try
        '-------------------------------------------------------------------------
        Try
            xLblCnt.Text = ""
            xLblCnt.Update()
            xLblCnt.Visible = False
            '-------------------------------------------------------------------------------------
            xPrgLbl.Text = "GSTR-7 : DATA SAVING : " & GetMonthName(CMonth, "", False, 0) & " : " & SaveCtr & " Number of TDS " & IIf(xIsAmend = True, "Amendment", "") & " record saved successfully ..."
            xPrgBar.Value = 0
            xPrgBar.Update()
            '---------------------------------------------------
            xpgbar1.Value = 0
            xpgbar1.Update()
        Catch
        End Try

        '----------------------------------------------
        Return SaveCtr
    End Function
    '===========================================
    Public Sub SaveGSTR7_Status(ByVal RptLogFile As String, ByVal CurMonth As Integer, Optional xDelFlag As Boolean = True, Optional ByRef xPrgLbl As System.Windows.Forms.Label = Nothing)
        Dim CRETYPE As Integer = 0
        Dim TabId As Integer = 0
        Dim StDet As Hashtable = Nothing
        Dim StFile As String = ""
        '--------------------------------------------------------------
        Try
            Try
                '-----------------------------------------------------
                Try
                    ' A missing status file exits before any GRETURN row is looked up or created.
                    ' Read or parse errors are swallowed, which leaves StDet as Nothing.
                    If My.Computer.FileSystem.FileExists(RptLogFile) Then
                        StFile = My.Computer.FileSystem.ReadAllText(RptLogFile)
                        StDet = MyJson.GetFirstObject(StFile)
                    Else
                        MsgBox("data file not exit !")
                        Exit Sub
                    End If
                Catch
                End Try
                '-----------------------------------------------------
                CRETYPE = AssTypeFlag
                Dim RFLAG As String = MDBTool.GetValue(StructM.Con, "SELECT RETFLAG FROM ASSMASTER WHERE TABID=" & AssId, False)
                '-----------------------------------------------------------------------
                Try
                    ' If StDet is Nothing or has no "data" key, indexing throws here or below. The
                    ' error is shown and the sub exits without updating the label.
                    Dim SDATA As Object = StDet("data")
                    '------------------------------------------------------------------
                    TabId = MDBTool.GetValue(StructY.Con, "SELECT TABID FROM GRETURN WHERE ASSID=" & AssId & " AND CMONTH=" & CurMonth, True)
                    If TabId = 0 Then
                        TabId = MDBTool.GetNextId(StructY.Con, "GRETURN", "TabId")
                        myGTOOL.MDBTool.DBQuery(StructY.Con, "INSERT INTO GRETURN (TABID,ASSID,CMONTH,ASSTYPE,RETFLAG) VALUES(" & TabId & "," & AssId & "," & CurMonth & "," & CRETYPE & ",'" & RFLAG & "')", True)
                    End If
                    '---------------------------------------------------------------------------
                    Dim PTabId As Integer = MDBTool.GetValue(StructM.Con, "SELECT TABID FROM GRETURN WHERE ASSID=" & AssId & " AND CMONTH=" & CurMonth, True)
                    If PTabId = 0 Then
                        PTabId = MDBTool.GetNextId(StructM.Con, "GRETURN", "TabId")
                        myGTOOL.MDBTool.DBQuery(StructM.Con, "INSERT INTO GRETURN (TABID,ASSID,CMONTH,ASSTYPE,RETFLAG) VALUES(" & PTabId & "," & AssId & "," & CurMonth & "," & CRETYPE & ",'" & RFLAG & "')", False)
                    End If
                    '--------------------------------------------------------------
                    If SDATA("status") = "FIL" Then '="Filed"
                        Call myGTOOL.MDBTool.DBQuery(StructY.Con, "UPDATE GRETURN SET GRETSTATUS7='Filed',ARN7='" & Replace(CStr(SDATA("arn")), "'", "''") & "',D7='" & myGTOOL.DateTool.SetDateInSaveFormat(SDATA("fil_dt")) & "',D7STR='" & Replace(CStr(SDATA("fil_dt")), "'", "''") & "' WHERE TABID=" & TabId, False)
                        Call myGTOOL.MDBTool.DBQuery(StructM.Con, "UPDATE GRETURN SET GRETSTATUS7='Filed',ARN7='" & Replace(CStr(SDATA("arn")), "'", "''") & "',D7='" & myGTOOL.DateTool.SetDateInSaveFormat(SDATA("fil_dt")) & "',D7STR='" & Replace(CStr(SDATA("fil_dt")), "'", "''") & "' WHERE TABID=" & PTabId, False)
                    Else
                        Call myGTOOL.MDBTool.DBQuery(StructY.Con, "UPDATE GRETURN SET GRETSTATUS7='Pending',ARN7='' WHERE TABID=" & TabId, False)
                        Call myGTOOL.MDBTool.DBQuery(StructM.Con, "UPDATE GRETURN SET GRETSTATUS7='Pending',ARN7='' WHERE TABID=" & PTabId, False)
                    End If
                Catch
                    MsgBox(Err.Description, MsgBoxStyle.Information)
                    Exit Sub
                End Try
            Catch
            End Try
            '-------------------------------------------------------------
            Try
                xPrgLbl.Text = "GSTR-7 : " & GetMonthName(CurMonth, "", False, 0) & " : Status Updated successfully ..."
                xPrgLbl.Update()
            Catch
            End Try
        Catch
            MsgBox(Err.Description, MsgBoxStyle.Critical)
        End Try
    End Sub
    '====================================================================================
    Public Function SaveGSTR7_Summary(ByVal xDataFile As String, ByVal CMonth As Integer, ByVal CYear As String, Optional ByRef xDelFlag As Boolean = True, Optional ByRef xPrgBar As System.Windows.Forms.ProgressBar = Nothing, Optional ByRef xPrgLbl As System.Windows.Forms.Label = Nothing, Optional ByRef xLblCnt As System.Windows.Forms.Label = Nothing) As Integer
        '---------------------------------------------------------------------------------------------
        Dim cArr As ArrayList
        Dim sqlstr As String = ""
        Dim SaveCtr As Integer = 0
        Dim TabId As Integer = 0
        Dim CDet As Hashtable = Nothing
        Dim FDet As Hashtable = Nothing
        Dim CData As String = ""
        Try
            If Not My.Computer.FileSystem.FileExists(xDataFile) Then
                MsgBox("GSTR-7 Data file not found !", MsgBoxStyle.Information)
                Return 0
            Else
                CData = My.Computer.FileSystem.ReadAllText(xDataFile)
            End If
        Catch
            MsgBox(Err.Description, MsgBoxStyle.Information)
        End Try
        '---------------------------------------------------
        Try
            ' Parse failures are swallowed. A Nothing result or a top-level status of 0 leaves
            ' through Exit Function, which returns the Integer default 0, before any row is
            ' deleted.
            FDet = MyJson.parseValue(CData, 0)
        Catch
        End Try
        '---------------------------------------------
        If IsNothing(FDet) = False Then
            If FDet("status") = 0 Then Exit Function
        Else
            Exit Function
        End If
        '---------------------------------------------------
        If xDelFlag = True Then
            ' Clears only this month's rows tagged GSTR7SUMMARY. It runs after the status check,
            ' so a failed download keeps the earlier rows.
            myGTOOL.MDBTool.DBQuery(StructM.Con, "DELETE FROM ONLINEMAST WHERE LEDGERFLAG=" & GSTR7SUMMARY & " AND CMONTH=" & CMonth, False)
        End If
        '-----------------------------------------------
        Try
            If IsNothing(FDet("data")) = False Then
                '-------------------------------------------------------
                Try
                    ' One 'TDS Summary' row is created per file, using the same insert-then-update
                    ' pattern as the TDS import. If the UPDATE throws, the row stays with only its
                    ' insert fields, and SaveCtr is not increased.
                    TabId = MDBTool.GetNextId(StructM.Con, "ONLINEMAST", "TabId")
                    sqlstr = "Insert Into ONLINEMAST (TabId,ASSID,LEDGERFLAG,DESCR,CMONTH) VALUES(" & TabId & "," & AssId & "," & GSTR7SUMMARY & ",'TDS Summary'," & CMonth & ")"
                    DBQuery(StructM.Con, sqlstr, True)
                Catch
                End Try
                '-----------------------------------------------------------------------------
                Try
                    sqlstr = "UPDATE ONLINEMAST SET "
                    sqlstr += "CMONTHSTR = '" & GetMonthName(CMonth, "", False, 0) & "',"
                    CDet = FDet("data")("tds")
                    If IsNothing(CDet) = False Then
                        ' The data.tds totals go into IGST, CGST and SGST, the deducted-amount
                        ' total into CESS, and the record count into IGSTC. The data.tdsa totals
                        ' fill the matching ...A columns and TOTALA on the same row. Each block
                        ' ends with a comma because the clause below always follows.
                        sqlstr += "IGST = " & Val(CDet("ttl_igst")) & ",CGST=" & Val(CDet("ttl_cgst")) & ",SGST= " & Val(CDet("ttl_sgst")) & ",CESS=" & Val(CDet("ttl_amtDed")) & ",IGSTC=" & Val(CDet("no_rec")) & ","
                    End If
                    CDet = FDet("data")("tdsa")
                    If IsNothing(CDet) = False Then
                        sqlstr += "IGSTA = " & Val(CDet("ttl_igst")) & ",CGSTA=" & Val(CDet("ttl_cgst")) & ",SGSTA= " & Val(CDet("ttl_sgst")) & ",CESSA=" & Val(CDet("ttl_amtDed")) & ",TOTALA=" & Val(CDet("no_rec")) & ","
                    End If
                    ' This closing clause is always appended, so the SET list is valid even when
                    ' both tds and tdsa are missing. The name goes to CDTYPE, the ARN to REFNO,
                    ' and arn_dt both as raw text and through SetDateInSaveFormat.
                    sqlstr += "CDTYPE='" & Replace(CStr(FDet("data")("name")), "'", "''") & "',REFNO='" & Replace(CStr(FDet("data")("arn")), "'", "''") & "',REPORTDATESTR = '" & Replace(CStr(FDet("data")("arn_dt")), "'", "''") & "',REPORTDATE=" & myGTOOL.DateTool.SetDateInSaveFormat(FDet("data")("arn_dt")) & ""

                    sqlstr += " WHERE Tabid = " & TabId
                    DBQuery(StructM.Con, sqlstr, True)
                    SaveCtr += 1
                Catch
                End Try
            End If
        Catch
            MsgBox(Err.Description, MsgBoxStyle.Critical)
        End Try

        '--------------------------------------------------------------------
        Try
            ' Each entry of data.tax_pay becomes its own 'Tax payable' row. A missing tax_pay
            ' gives Nothing and skips the loop, and a row that throws is reported before the next
            ' entry is tried.
            cArr = FDet("data")("tax_pay")
            If IsNothing(cArr) = False Then
                For i As Integer = 0 To cArr.Count - 1
                    Try
                        CDet = CType(cArr(i), Hashtable)
                        Try
                            TabId = myGTOOL.MDBTool.GetNextId(StructM.Con, "ONLINEMAST", "TabId")
                            sqlstr = "Insert Into ONLINEMAST (TabId,ASSID,LEDGERFLAG,DESCR,CMONTH) VALUES(" & TabId & "," & AssId & "," & GSTR7SUMMARY & ",'Tax payable'," & CMonth & ")"
                            DBQuery(StructM.Con, sqlstr, True)
                        Catch
                        End Try
                        '-----------------------------------------------------------------------------
                        Try
                            sqlstr = "UPDATE ONLINEMAST SET "
                            sqlstr += "CMONTHSTR = '" & GetMonthName(CMonth, "", False, 0) & "',"

                            If IsNothing(CDet("igst")) = False Then
                                ' Each tax head (igst, cgst, sgst, cess) carries tx, intr, pen,
                                ' fee, oth and tot. Each head fills its own six-column group: igst
                                ' goes into IGST, CGST, SGST, CESS, IGSTC and TOTALCP, and cgst
                                ' into the ...BAL columns, CGSTC and LIABPAIDPRC. A missing head
                                ' leaves its group untouched.
                                sqlstr += "IGST = " & Val(CDet("igst").Item("tx")) & ",CGST=" & Val(CDet("igst").Item("intr")) & ",SGST= " & Val(CDet("igst").Item("pen")) & ",CESS=" & Val(CDet("igst").Item("fee")) & ",IGSTC=" & Val(CDet("igst").Item("oth")) & ",TOTALCP=" & Val(CDet("igst").Item("tot")) & ","
                            End If
                            If IsNothing(CDet("cgst")) = False Then
                                sqlstr += "IGSTBAL = " & Val(CDet("cgst").Item("tx")) & ",CGSTBAL=" & Val(CDet("cgst").Item("intr")) & ",SGSTBAL= " & Val(CDet("cgst").Item("pen")) & ",CESSBAL=" & Val(CDet("cgst").Item("fee")) & ",CGSTC=" & Val(CDet("cgst").Item("oth")) & ",LIABPAIDPRC=" & Val(CDet("cgst").Item("tot")) & ","
                            End If
                            If IsNothing(CDet("sgst")) = False Then
                                sqlstr += "IGSTA = " & Val(CDet("sgst").Item("tx")) & ",CGSTA=" & Val(CDet("sgst").Item("intr")) & ",SGSTA= " & Val(CDet("sgst").Item("pen")) & ",CESSA=" & Val(CDet("sgst").Item("fee")) & ",SGSTC=" & Val(CDet("sgst").Item("oth")) & ",TOTALA=" & Val(CDet("sgst").Item("tot")) & ","
                            End If
                            If IsNothing(CDet("cess")) = False Then
                                sqlstr += "IGSTB = " & Val(CDet("cess").Item("tx")) & ",CGSTB=" & Val(CDet("cess").Item("intr")) & ",SGSTB= " & Val(CDet("cess").Item("pen")) & ",CESSB=" & Val(CDet("cess").Item("fee")) & ",CESSC=" & Val(CDet("cess").Item("oth")) & ",TOTALB=" & Val(CDet("cess").Item("tot")) & ","
                            End If

                            ' The deposit date closes the SET list, stored both as raw text and
                            ' converted by SetDateInSaveFormat. It has no trailing comma, which is
                            ' why every head block before it ends with one.
                            sqlstr += "DEPOSITDATESTR = '" & Replace(CStr(CDet("trandate")), "'", "''") & "',DEPOSITDATE=" & myGTOOL.DateTool.SetDateInSaveFormat(CDet("trandate"))

                            sqlstr += " WHERE Tabid = " & TabId
                            DBQuery(StructM.Con, sqlstr, True)
                            ' SaveCtr adds up all three kinds of rows. A file with the summary,
                            ' two tax_pay entries and three pd_by_cash entries, all saved, returns
                            ' 1 + 2 + 3 = 6.
                            SaveCtr += 1
                        Catch
                        End Try
                    Catch
                        MsgBox(Err.Description, MsgBoxStyle.Information)
                    End Try
                Next
            End If
        Catch
            MsgBox(Err.Description, MsgBoxStyle.Critical)
        End Try
        '-------------------------------------------------------------------------
        Try
            '------------------------------------------------------------------
            Dim TaxPd As Object = FDet("data")("tax_paid")
            ' Only the pd_by_cash list inside data.tax_paid is read. Each entry becomes a 'Tax
            ' Paid by Cash' row.
            If IsNothing(TaxPd) = False Then
                cArr = TaxPd("pd_by_cash")
                If IsNothing(cArr) = False Then
                    For i As Integer = 0 To cArr.Count - 1
                        Try
                            CDet = CType(cArr(i), Hashtable)
                            Try
                                TabId = myGTOOL.MDBTool.GetNextId(StructM.Con, "ONLINEMAST", "TabId")
                                sqlstr = "Insert Into ONLINEMAST (TabId,ASSID,LEDGERFLAG,DESCR,CMONTH) VALUES(" & TabId & "," & AssId & "," & GSTR7SUMMARY & ",'Tax Paid by Cash'," & CMonth & ")"
                                DBQuery(StructM.Con, sqlstr, True)
                            Catch
                            End Try
                            '-----------------------------------------------------------------------------
                            Try
                                sqlstr = "UPDATE ONLINEMAST SET "
                                sqlstr += "CMONTHSTR = '" & GetMonthName(CMonth, "", False, 0) & "',"

                                ' Uses the same head-to-column grid as the 'Tax payable' rows. The
                                ' two kinds of row are told apart only by DESCR.
                                If IsNothing(CDet("igst")) = False Then
                                    sqlstr += "IGST = " & Val(CDet("igst").Item("tx")) & ",CGST=" & Val(CDet("igst").Item("intr")) & ",SGST= " & Val(CDet("igst").Item("pen")) & ",CESS=" & Val(CDet("igst").Item("fee")) & ",IGSTC=" & Val(CDet("igst").Item("oth")) & ",TOTALCP=" & Val(CDet("igst").Item("tot")) & ","
                                End If
                                If IsNothing(CDet("cgst")) = False Then
                                    sqlstr += "IGSTBAL = " & Val(CDet("cgst").Item("tx")) & ",CGSTBAL=" & Val(CDet("cgst").Item("intr")) & ",SGSTBAL= " & Val(CDet("cgst").Item("pen")) & ",CESSBAL=" & Val(CDet("cgst").Item("fee")) & ",CGSTC=" & Val(CDet("cgst").Item("oth")) & ",LIABPAIDPRC=" & Val(CDet("cgst").Item("tot")) & ","
                                End If
                                If IsNothing(CDet("sgst")) = False Then
                                    sqlstr += "IGSTA = " & Val(CDet("sgst").Item("tx")) & ",CGSTA=" & Val(CDet("sgst").Item("intr")) & ",SGSTA= " & Val(CDet("sgst").Item("pen")) & ",CESSA=" & Val(CDet("sgst").Item("fee")) & ",SGSTC=" & Val(CDet("sgst").Item("oth")) & ",TOTALA=" & Val(CDet("sgst").Item("tot")) & ","
                                End If
                                If IsNothing(CDet("cess")) = False Then
                                    sqlstr += "IGSTB = " & Val(CDet("cess").Item("tx")) & ",CGSTB=" & Val(CDet("cess").Item("intr")) & ",SGSTB= " & Val(CDet("cess").Item("pen")) & ",CESSB=" & Val(CDet("cess").Item("fee")) & ",CESSC=" & Val(CDet("cess").Item("oth")) & ",TOTALB=" & Val(CDet("cess").Item("tot")) & ","
                                End If

                                sqlstr += "DEPOSITDATESTR = '" & Replace(CStr(CDet("trandate")), "'", "''") & "',DEPOSITDATE=" & myGTOOL.DateTool.SetDateInSaveFormat(CDet("trandate"))

                                sqlstr += " WHERE Tabid = " & TabId
                                DBQuery(StructM.Con, sqlstr, True)
                                SaveCtr += 1
                            Catch
                            End Try
                        Catch
                            MsgBox(Err.Description, MsgBoxStyle.Information)
                        End Try
                    Next
                End If
            End If
        Catch
            MsgBox(Err.Description, MsgBoxStyle.Critical)
        End Try
        '---------------------------------------------------
        myGTOOL.MDBTool.UpdtDBNullField(StructM.Con, "ONLINEMAST", "")
        ' Returns the total number of ONLINEMAST rows whose UPDATE completed, after the call on
        ' ONLINEMAST above.
        Return SaveCtr
    End Function

End Module

' Imports a summary JSON and up to eight per-category JSON strings into the IMSSUM and IMSDET
' tables. ImportIMSJson first deletes the flagged summary rows and blanks the flag on every detail
' row. It then writes one IMSSUM row per category found under data.all_oth and hands that
' category's detail string, with the new row's id, to IMS_JSONStrImp. IMS_JSONStrImp updates an
' existing IMSDET row or inserts a new one for each record and sets its flag again, so only rows
' from this import carry it. Errors are shown in message boxes, not rethrown.
Imports myGTOOL
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Module IMSImport
    ''' <summary>
    ''' This flag value goes into IMSFLAG on both tables, and the summary delete removes only rows
    ''' that carry it.
    ''' </summary>
    Private ReadOnly IMS_ON_SITE = "IMS"
    Private ReadOnly IMS_AFT_CHANGE = "CHG"
    Private ReadOnly IMS_ALL = "ALL"
    ''' <summary>
    ''' Returns False when the input check below fails, or after an error, whose message is shown.
    ''' </summary>
    Public Function ImportIMSJson(SumrJsonStr As String, B2BJsonStr As String, B2BAJsonStr As String, CNJsonStr As String, CNAJsonStr As String, DNJsonStr As String, DNAJsonStr As String, ECOMJsonStr As String, ECOMAJsonStr As String) As Boolean
        Dim NewId As Integer = 0
        Try
            ' The summary must be non-blank, and so must at least one of the B2B, credit note or
            ' debit note strings. Amendment or ECOM strings alone are not enough. VB And/Or
            ' evaluate every operand, so a Nothing argument throws and the outer Catch returns
            ' False.
            If SumrJsonStr.Trim <> "" And (B2BJsonStr.Trim <> "" Or CNJsonStr.Trim <> "" Or DNJsonStr.Trim <> "") Then
                Dim UpdtNow As String = DateTool.GetDateInEntryFormat(Now.Date, True)
                ' The parts are not zero-padded, so 9:05:03 is written as "9:5:3".
                Dim UpdtNowTime As String = Now.Hour.ToString & ":" & Now.Minute.ToString & ":" & Now.Second.ToString

                Dim json As JObject = JObject.Parse(SumrJsonStr)
                ' If "data" is missing, indexing Nothing throws here, before the deletes, so the
                ' tables stay untouched and the outer Catch returns False.
                Dim IMSObj As JObject = json("data")("all_oth")

                'First delete the existing records from IMSSUM table.
                MDBTool.DBQuery(StructM.Con, "DELETE * FROM IMSSUM WHERE IMSFLAG='" & IMS_ON_SITE & "'", False)

                'As part of DELETE ACTION change IMSDET IMSFLAG 
                'to blank if it were previously set as IMS , to discard 
                'earlier IMS files imports
                MDBTool.DBQuery(StructM.Con, "UPDATE IMSDET SET IMSFLAG=''", False)

                ' If a count field is missing, the error is shown here. Categories already written
                ' stay, and the rest are skipped.
                Try
                    ' If all_oth is absent, the tables have already been cleared and the function
                    ' returns True with no new rows.
                    If Not IsNothing(IMSObj) Then
                        Dim HeadStr As String() = {"B2B - Invoices", "B2B - Invoices (Amendments)", "B2B - Debit Notes",
                        "B2B - Debit Notes (Amendments)",
                        "B2B - Credit Notes", "B2B - Credit Notes (Amendments)", "Eco [9(5)] Invoices",
                        "Eco [9(5)] Invoices (Amendments)"}
                        Dim HeadType As String() = {"b2b", "b2ba", "b2bdn", "b2bdna", "b2bcn", "b2bcna", "ecom", "ecoma"}
                        For I As Integer = 0 To HeadType.Length - 1
                            Dim jChildHead As JObject = IMSObj(HeadType(I))
                            If IsNothing(jChildHead) = False Then
                                ' Val gives 0 for text that does not start with a number, and
                                ' "12abc" gives 12.
                                Dim ValArr As Object() = {HeadType(I), HeadStr(I), Val(jChildHead("noaction").ToString),
                                            Val(jChildHead("accept").ToString), Val(jChildHead("reject").ToString),
                                            Val(jChildHead("pending").ToString)}
                                NewId = MDBTool.GetNextId(StructM.Con, "IMSSUM", "TabId")
                                ' The row is inserted with its key fields only; the following
                                ' updates fill the rest by TabId.
                                MDBTool.DBQuery(StructM.Con, "INSERT INTO IMSSUM (TabId,FLAG,HEADTYPE,IMSFLAG) VALUES (" & NewId & ",1,'" & ValArr(0) & "','" & IMS_ON_SITE & "')", False)
                                MDBTool.DBQuery(StructM.Con, "UPDATE IMSSUM SET  HEADSTR='" & ValArr(1) & "',NOACTION=" & ValArr(2) & ",ACCEPTED=" & ValArr(3) & ",REJECTED=" & ValArr(4) & ",PENDING =" & ValArr(5) & " WHERE TABID=" & NewId, False)
                                MDBTool.DBQuery(StructM.Con, "UPDATE IMSSUM SET UPDTDATE='" & UpdtNow & " " & UpdtNowTime & "' WHERE TABID=" & NewId, False)
                                ' + binds tighter than &, so the four counts are added before
                                ' concatenation: 3, 5, 1 and 2 give TOTACTION=11.
                                MDBTool.DBQuery(StructM.Con, "UPDATE IMSSUM SET TOTACTION=" & ValArr(2) + ValArr(3) + ValArr(4) + ValArr(5) & " WHERE TABID=" & NewId, False)

                                Dim JsonStr As String = ""
                                ' Each category key picks its own parameter. A blank string makes
                                ' IMS_JSONStrImp write nothing, leaving a summary row with no
                                ' details.
                                Select Case HeadType(I)
                                    Case "b2b"
                                        JsonStr = B2BJsonStr
                                    Case "b2bdn"
                                        JsonStr = DNJsonStr
                                    Case "b2bcn"
                                        JsonStr = CNJsonStr
                                    Case "ecom"
                                        JsonStr = ECOMJsonStr
                                    Case "b2ba"
                                        JsonStr = B2BAJsonStr
                                    Case "b2bdna"
                                        JsonStr = DNAJsonStr
                                    Case "b2bcna"
                                        JsonStr = CNAJsonStr
                                    Case "ecoma"
                                        JsonStr = ECOMAJsonStr
                                End Select
                                ' NewId becomes MASTID on newly inserted detail rows. UpdtNow
                                ' carries no time part.
                                IMS_JSONStrImp(JsonStr, HeadType(I), NewId, UpdtNow)
                            End If
                        Next
                    End If

                Catch ex As Exception
                    ' Summary and detail rows written for earlier categories are not rolled back.
                    MsgBox(Err.Description)
                    Return False
                End Try
            Else
                Return False
            End If

        Catch ex As Exception
            MsgBox(Err.Description)
            Return False
        End Try
        ' This is also reached when no category key was present in all_oth.
        Return True
    End Function
    ''' <summary>
    ''' UpdtNow holds the date only. Unlike IMSSUM, detail rows get no time part.
    ''' </summary>
    Private Sub IMS_JSONStrImp(JSONStr As String, HeadType As String, MTabId As Integer, UpdtNow As String)
        Try
            If JSONStr.Trim <> "" Then
                Dim json As JObject = JObject.Parse(JSONStr)
                ' The array is read from data under the category key itself, so "b2bcn" reads
                ' data.b2bcn.
                Dim IMSObj As JArray = json("data")(HeadType)

                Dim TabId As Integer = 0
                If IsNothing(IMSObj) = False Then
                    ' An exception on a record is shown, and the next record is taken.
                    For I As Integer = 0 To IMSObj.Count - 1
                        Try
                            ' Single quotes are doubled so the values fit inside SQL string
                            ' literals: A'B becomes A''B. A missing key throws on ToString and is
                            ' caught per record.
                            Dim PGSTIN As String = IMSObj(I)("stin").ToString.Replace("'", "''")
                            Dim PNAME As String = IMSObj(I)("tradenm").ToString.Replace("'", "''")
                            Dim ACTBLOCK As String = IMSObj(I)("ispendactblocked").ToString.Replace("'", "''")
                            Dim RPERIOD As String = IMSObj(I)("rtnprd").ToString.Replace("'", "''")
                            Dim SRCFORM As String = IMSObj(I)("srcform").ToString.Replace("'", "''")
                            Dim INUM As String
                            Dim IDATE As String
                            ' The four note categories read nt_num/nt_dt, while invoices read
                            ' inum/idt, and both land in INUM/IDATE.
                            If HeadType = "b2bdn" Or HeadType = "b2bcn" Or HeadType = "b2bdna" Or HeadType = "b2bcna" Then
                                INUM = IMSObj(I)("nt_num").ToString.Replace("'", "''")
                                IDATE = IMSObj(I)("nt_dt").ToString.Replace("'", "''")
                            Else
                                INUM = IMSObj(I)("inum").ToString.Replace("'", "''")
                                IDATE = IMSObj(I)("idt").ToString.Replace("'", "''")
                            End If

                            Dim INVTYPE As String = IMSObj(I)("inv_typ").ToString.Replace("'", "''")
                            Dim POSCD As String = IMSObj(I)("pos").ToString.Replace("'", "''")
                            Dim FILESTATUS As String = IMSObj(I)("srcfilstatus").ToString.Replace("'", "''")
                            Dim IVAL As Double = Val(IMSObj(I)("val").ToString)
                            Dim TXVAL As Double = Val(IMSObj(I)("txval").ToString)
                            Dim IAMT As Double = Val(IMSObj(I)("iamt").ToString)
                            Dim CAMT As Double = Val(IMSObj(I)("camt").ToString)
                            Dim SAMT As Double = Val(IMSObj(I)("samt").ToString)
                            Dim CSAMT As Double = Val(IMSObj(I)("cess").ToString)
                            Dim IACTION As String = IMSObj(I)("action").ToString.Replace("'", "''")
                            Dim HASH As String = IMSObj(I)("hash").ToString.Replace("'", "''")

                            Dim OINUM As String = Nothing
                            Dim OIDATE As String = Nothing
                            ' Only b2bdna, b2bcna, b2ba and ecoma set the original number and
                            ' date. Elsewhere they stay Nothing, which concatenates as empty text
                            ' at the final update.
                            If HeadType = "b2bdna" Or HeadType = "b2bcna" Then
                                OINUM = IMSObj(I)("ont_num").ToString.Replace("'", "''")
                                OIDATE = IMSObj(I)("ont_dt").ToString.Replace("'", "''")
                            Else
                                If HeadType = "b2ba" Or HeadType = "ecoma" Then 'amendments
                                    OINUM = IMSObj(I)("oinum").ToString.Replace("'", "''")
                                    OIDATE = IMSObj(I)("oidt").ToString.Replace("'", "''")
                                End If
                            End If

                            ' A row is matched on category, party and number, so a re-import
                            ' updates it instead of duplicating it. A result of 0 is treated as no
                            ' match.
                            TabId = MDBTool.GetValue(StructM.Con, "SELECT TABID FROM IMSDET WHERE HEADTYPE='" & HeadType & "' AND PGSTIN='" & PGSTIN & "' AND INUM='" & INUM & "'", True)
                            If TabId = 0 Then
                                TabId = MDBTool.GetNextId(StructM.Con, "IMSDET", "TabId")
                                ' MASTID and T1 are set only on insert, so a reused row keeps the
                                ' summary id from its first import.
                                MDBTool.DBQuery(StructM.Con, "INSERT INTO IMSDET (TabId,MASTID,HEADTYPE,IMSFLAG,T1) VALUES(" & TabId & "," & MTabId & ",'" & HeadType & "','" & IMS_ON_SITE & "','" & IACTION & "')", True)
                            End If

                            ' The date is stored twice: raw in IDATE and converted in INVDATE.
                            Dim IDATEI As String = DateTool.SetDateInSaveFormat(IDATE)
                            ' Setting IMSFLAG again restores the flag that ImportIMSJson blanked
                            ' on every detail row.
                            MDBTool.DBQuery(StructM.Con, "UPDATE IMSDET SET UPDTDATE='" & UpdtNow & "',IHASH='" & HASH & "',INVDATE='" & IDATEI & "',IMSFLAG='" & IMS_ON_SITE & "' WHERE TABID=" & TabId, False)
                            MDBTool.DBQuery(StructM.Con, "UPDATE IMSDET SET PGSTIN='" & PGSTIN & "',PNAME='" & PNAME & "',ACTBLOCK='" & ACTBLOCK & "'," &
                                     "RPERIOD='" & RPERIOD & "',SRCFORM='" & SRCFORM & "',INUM='" & INUM & "',IDATE='" & IDATE &
                                     "',INVTYPE='" & INVTYPE &
                                     "',POSCD='" & POSCD & "',POS='" & GetStateName(POSCD) & "',FILESTATUS='" & FILESTATUS & "',IVAL=" & IVAL & ",TXVAL=" & TXVAL & "," &
                                     "IAMT=" & IAMT & ",CAMT=" & CAMT & ",SAMT=" & SAMT & ",CSAMT=" & CSAMT & ",IACTION='" & IACTION & "'" &
                                     " WHERE TABID=" & TabId, False)
                            ' T1 is filled only when empty, so it keeps the first action seen
                            ' while IACTION follows the latest import.
                            MDBTool.DBQuery(StructM.Con, "UPDATE IMSDET SET T1='" & IACTION & "' WHERE (isnull(T1) OR T1='') AND TABID=" & TabId, False)

                            MDBTool.DBQuery(StructM.Con, "UPDATE IMSDET SET OINUM='" & OINUM & "',OIDATE='" & OIDATE & "' WHERE TABID=" & TabId, False)
                        Catch ex As Exception
                            ' The failed record is skipped and the loop moves on to the next one.
                            MsgBox(Err.Description)
                        End Try
                    Next
                End If
            End If
        Catch ex As Exception
            ' A parse failure is only shown, so the caller carries on with its next category.
            MsgBox(Err.Description)
        End Try
    End Sub
End Module

''' <summary>
''' Each button passes the path box, the month, the year box and the check boxes to one GSTR-7 or
''' IMS import routine. The summary and IMS handlers also report the outcome in xPrgLbl. The path
''' names one JSON file for the GSTR-7 jobs and a folder for IMS.
''' </summary>
Public Class MainForm
    Private Sub BtnTDS_Click(sender As Object, e As EventArgs) Handles BtnTDS.Click
        SaveGSTR7_TDS(TxtPath.Text, NumMonth.Value, TxtYear.Text, xDelFlag.Checked, xIsAmend.Checked, xPrgBar, xPrgLbl, xLblCnt, "", xpgbar1)
    End Sub

    Private Sub BtnSummary_Click(sender As Object, e As EventArgs) Handles BtnSummary.Click
        Dim SaveCtr As Integer = SaveGSTR7_Summary(TxtPath.Text, NumMonth.Value, TxtYear.Text, xDelFlag.Checked, xPrgBar, xPrgLbl, xLblCnt)
        ' With month 1 and 3 saved rows, the label reads "GSTR-7 : SUMMARY : January : 3 Number of
        ' Summary record saved successfully ...", because GetMonthName gives the invariant English
        ' month name.
        xPrgLbl.Text = "GSTR-7 : SUMMARY : " & GetMonthName(NumMonth.Value, "", False, 0) & " : " & SaveCtr & " Number of Summary record saved successfully ..."
    End Sub

    Private Sub BtnStatus_Click(sender As Object, e As EventArgs) Handles BtnStatus.Click
        SaveGSTR7_Status(TxtPath.Text, NumMonth.Value, xDelFlag.Checked, xPrgLbl)
    End Sub

    ''' <summary>The path is a folder of the IMS files; a file that isn't there passes "".</summary>
    Private Sub BtnIMS_Click(sender As Object, e As EventArgs) Handles BtnIMS.Click
        ' The order must match ImportIMSJson's parameters, summary first, because each Texts(I) is
        ' passed by position.
        Dim Files As String() = {"summary", "b2b", "b2ba", "b2bcn", "b2bcna", "b2bdn", "b2bdna", "ecom", "ecoma"}
        Dim Texts(Files.Length - 1) As String
        For I As Integer = 0 To Files.Length - 1
            Dim FileName As String = IO.Path.Combine(TxtPath.Text, Files(I) & ".json")
            Texts(I) = If(IO.File.Exists(FileName), IO.File.ReadAllText(FileName), "")
        Next
        If ImportIMSJson(Texts(0), Texts(1), Texts(2), Texts(3), Texts(4), Texts(5), Texts(6), Texts(7), Texts(8)) Then
            xPrgLbl.Text = "IMS : Data imported successfully ..."
        Else
            MsgBox("IMS import not completed ! It needs summary.json and at least one of b2b.json, b2bcn.json and b2bdn.json.", MsgBoxStyle.Information)
        End If
    End Sub
End Class

' Stand-in for the maker's myGTOOL tools library, which no registry serves: only the members
' that WindowsApplication1 calls. The maker's MDBTool worked on Access (.mdb) databases; this one
' runs the same SQL on MariaDB through MySqlConnector.
Imports MySqlConnector

Public Module MDBTool
    ''' <summary>Runs Sql. A failure goes to the caller when RaiseErr is True, else it is ignored.</summary>
    Public Sub DBQuery(ByVal Con As MySqlConnection, ByVal Sql As String, ByVal RaiseErr As Boolean)
        ' Access's "DELETE * FROM" is "DELETE FROM" here.
        If Sql.StartsWith("DELETE * FROM", StringComparison.OrdinalIgnoreCase) Then Sql = "DELETE FROM" & Sql.Substring(13)
        Try
            Using Cmd As New MySqlCommand(Sql, Con)
                Cmd.ExecuteNonQuery()
            End Using
        Catch When Not RaiseErr
        End Try
    End Sub

    ''' <summary>First column of the first row; with no row or NULL, 0 where IsNum is True, else "".</summary>
    Public Function GetValue(ByVal Con As MySqlConnection, ByVal Sql As String, ByVal IsNum As Boolean) As Object
        Using Cmd As New MySqlCommand(Sql, Con)
            Dim Value As Object = Cmd.ExecuteScalar()
            If Value Is Nothing OrElse IsDBNull(Value) Then Return IIf(IsNum, 0, "")
            Return Value
        End Using
    End Function

    ''' <summary>The field's highest value plus 1, and 1 for an empty table.</summary>
    Public Function GetNextId(ByVal Con As MySqlConnection, ByVal Table As String, ByVal Field As String) As Integer
        Return GetValue(Con, "SELECT MAX(" & Field & ") FROM " & Table, True) + 1
    End Function

    ''' <summary>Sets the table's NULL fields to '' (text) or 0 (the rest); Cond "" means all rows.</summary>
    Public Sub UpdtDBNullField(ByVal Con As MySqlConnection, ByVal Table As String, ByVal Cond As String)
        Dim Fields As New List(Of String)
        Using Cmd As New MySqlCommand("SELECT * FROM " & Table & " WHERE 1=0", Con), Rd As MySqlDataReader = Cmd.ExecuteReader()
            For I As Integer = 0 To Rd.FieldCount - 1
                Fields.Add(Rd.GetName(I) & "=COALESCE(" & Rd.GetName(I) & "," & IIf(Rd.GetFieldType(I) Is GetType(String), "''", "0") & ")")
            Next
        End Using
        DBQuery(Con, "UPDATE " & Table & " SET " & String.Join(",", Fields) & IIf(Cond = "", "", " WHERE " & Cond), False)
    End Sub
End Module

Public Module NumTool
    Public Enum RoundType
        Normal
    End Enum

    ''' <summary>Value rounded to Decimals places, halves away from zero.</summary>
    Public Function GetRoundedVal(ByVal Value As Double, ByVal Decimals As Integer, ByVal Mode As RoundType) As Double
        Return Math.Round(CDec(Value), Decimals, MidpointRounding.AwayFromZero)
    End Function
End Module

Public Module DateTool
    ''' <summary>The portal's dd-MM-yyyy date as the number yyyyMMdd; 0 for an empty, missing or other date.</summary>
    Public Function SetDateInSaveFormat(ByVal DateText As String) As Integer
        Dim D As Date
        If Date.TryParseExact(DateText, "dd-MM-yyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, D) Then Return D.Year * 10000 + D.Month * 100 + D.Day
        Return 0
    End Function

    ''' <summary>The date as the user types it, dd/MM/yyyy.</summary>
    Public Function GetDateInEntryFormat(ByVal Value As Date, ByVal Flag As Boolean) As String
        Return Value.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
    End Function
End Module

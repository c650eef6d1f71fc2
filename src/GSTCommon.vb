Imports MySqlConnector
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>JSON as Hashtable (objects), ArrayList (arrays) and plain values; Newtonsoft.Json parses it.</summary>
Module MyJson
    ''' <summary>The value that starts at Index in Text.</summary>
    Public Function parseValue(ByVal Text As String, ByVal Index As Integer) As Object
        Dim Reader As New JsonTextReader(New IO.StringReader(Text.Substring(Index))) With {.DateParseHandling = DateParseHandling.None}
        Return ToPlain(JToken.ReadFrom(Reader))
    End Function

    ''' <summary>The first object in Text.</summary>
    Public Function GetFirstObject(ByVal Text As String) As Hashtable
        Return parseValue(Text, Text.IndexOf("{"))
    End Function

    Private Function ToPlain(ByVal Token As JToken) As Object
        Select Case Token.Type
            Case JTokenType.Object
                Dim Obj As New Hashtable
                For Each P As JProperty In Token
                    Obj(P.Name) = ToPlain(P.Value)
                Next
                Return Obj
            Case JTokenType.Array
                Dim Arr As New ArrayList
                For Each Item As JToken In Token
                    Arr.Add(ToPlain(Item))
                Next
                Return Arr
            Case Else
                Return CType(Token, JValue).Value
        End Select
    End Function
End Module

Module GSTCommon
    ' GST state codes: the name of code N stands at index N.
    Private ReadOnly StateNames As String() = {"", "Jammu and Kashmir", "Himachal Pradesh", "Punjab", "Chandigarh", "Uttarakhand",
        "Haryana", "Delhi", "Rajasthan", "Uttar Pradesh", "Bihar", "Sikkim", "Arunachal Pradesh", "Nagaland", "Manipur", "Mizoram",
        "Tripura", "Meghalaya", "Assam", "West Bengal", "Jharkhand", "Odisha", "Chhattisgarh", "Madhya Pradesh", "Gujarat",
        "Daman and Diu", "Dadra and Nagar Haveli and Daman and Diu", "Maharashtra", "Andhra Pradesh (Before Division)", "Karnataka",
        "Goa", "Lakshadweep", "Kerala", "Tamil Nadu", "Puducherry", "Andaman and Nicobar Islands", "Telangana", "Andhra Pradesh", "Ladakh"}

    ''' <summary>The month's name, 1 = January. Every caller passes "", False, 0 for the other arguments.</summary>
    Public Function GetMonthName(ByVal CMonth As Integer, ByVal CYear As String, ByVal ShortName As Boolean, ByVal Style As Integer) As String
        Return Globalization.CultureInfo.InvariantCulture.DateTimeFormat.GetMonthName(CMonth)
    End Function

    ''' <summary>The state's name for a two-digit GST state code, "" for an unknown code.</summary>
    Public Function GetStateName(ByVal StateCode As String) As String
        Dim Code As Integer = Val(StateCode)
        If Code = 97 Then Return "Other Territory"
        If Code = 96 Then Return "Other Country"
        If Code > 0 And Code < StateNames.Length Then Return StateNames(Code)
        Return ""
    End Function

    ''' <summary>
    ''' {party id, GSTIN, name, state name, state code} of the party of that type and GSTIN in PARTYMASTER,
    ''' which is added when missing. An empty state is taken from the GSTIN's first two digits.
    ''' </summary>
    Public Function GetPartyDet(ByVal PType As String, ByVal GSTIN As String, ByVal PName As String, ByVal PState As String, ByVal PStateCode As String) As String()
        If PStateCode = "" Then PStateCode = Left(GSTIN, 2)
        If PState = "" Then PState = GetStateName(PStateCode)
        Dim Cmd As New MySqlCommand("SELECT TABID FROM PARTYMASTER WHERE PTYPE=@PType AND GSTIN=@GSTIN", StructM.Con)
        Cmd.Parameters.AddWithValue("@PType", PType)
        Cmd.Parameters.AddWithValue("@GSTIN", GSTIN)
        Dim PartyId As Object = Cmd.ExecuteScalar()
        If PartyId Is Nothing Then
            PartyId = myGTOOL.MDBTool.GetNextId(StructM.Con, "PARTYMASTER", "TABID")
            Cmd.CommandText = "INSERT INTO PARTYMASTER (TABID,PTYPE,GSTIN,PNAME,PSTATE,PSTATECODE) VALUES (@TabId,@PType,@GSTIN,@PName,@PState,@PStateCode)"
            Cmd.Parameters.AddWithValue("@TabId", PartyId)
            Cmd.Parameters.AddWithValue("@PName", PName)
            Cmd.Parameters.AddWithValue("@PState", PState)
            Cmd.Parameters.AddWithValue("@PStateCode", Val(PStateCode))
            Cmd.ExecuteNonQuery()
        End If
        Return New String() {PartyId, GSTIN, PName, PState, PStateCode}
    End Function
End Module

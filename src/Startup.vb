Imports System.Configuration
Imports MySqlConnector

Module Startup
    Public Structure DBStruct
        Public Con As MySqlConnection
    End Structure
    ''' <summary>The master database, and the year database that SaveGSTR7_Status writes too.</summary>
    Public StructM, StructY As DBStruct
    ''' <summary>The current assessee's ASSMASTER.TABID and ASSTYPE.</summary>
    Public AssId, AssTypeFlag As Integer

    Sub Main()
        OpenDB(ConfigurationManager.ConnectionStrings("Master").ConnectionString, ConfigurationManager.ConnectionStrings("Year").ConnectionString, ConfigurationManager.AppSettings("AssId"))
        Application.EnableVisualStyles()
        Application.Run(New MainForm)
    End Sub

    ''' <summary>Opens both databases and selects the assessee.</summary>
    Public Sub OpenDB(ByVal MasterConStr As String, ByVal YearConStr As String, ByVal SelAssId As Integer)
        StructM.Con = New MySqlConnection(MasterConStr)
        StructM.Con.Open()
        StructY.Con = New MySqlConnection(YearConStr)
        StructY.Con.Open()
        AssId = SelAssId
        Dim Cmd As New MySqlCommand("SELECT ASSTYPE FROM ASSMASTER WHERE TABID=@AssId", StructM.Con)
        Cmd.Parameters.AddWithValue("@AssId", AssId)
        AssTypeFlag = Cmd.ExecuteScalar()
    End Sub
End Module

Imports Xunit

' Runs GetDataByWs, as a caller does, against the GetAnySql stand-in that stubs/start starts, on
' the rows of GetAnySqlRows.sql.
<Collection("GetAnySql")>
Public Class GetDataByWsTest
    ''' <summary>
    ''' The built SQL embeds the year passed to BuildIturitSqlNoTheard, so expected strings and the
    ''' Lookup calls share this value.
    ''' </summary>
    Private ReadOnly Year As String = Date.Today.Year.ToString()
    Private ReadOnly m_Data As New GetDataByWs.GetDataByWs

    Public Sub New()
        ' xUnit makes a new instance for each test, so the URL and connection are set again every
        ' time. The collection fixture has already loaded the rows.
        m_Data.SetUrl(GetAnySqlDatabase.Url)
        Assert.True(m_Data.SetConnect("backend", "backend", "backend"))
    End Sub

    ''' <summary>The first column of each row that GetAdoFromAnySql returns.</summary>
    Private Function Keys(ByVal stSql As String) As String()
        ' MoveFirst runs before reading, so the loop does not depend on where the recordset is
        ' positioned when it comes back. Values are turned to text for comparison.
        Dim rs As ADODB.Recordset = m_Data.GetAdoFromAnySql(stSql)
        Dim stKeys As New List(Of String)
        rs.MoveFirst()
        While Not rs.EOF
            stKeys.Add(rs.Fields(0).Value.ToString())
            rs.MoveNext()
        End While
        Return stKeys.ToArray()
    End Function

    Private Function Lookup(ByVal stConc As String, ByVal stFormat As String, ByVal stTavlaSade As String) As String
        ' stConc goes first with "1" as the second argument. The build leaves its result in
        ' SqlCmd, which tests then run through Keys or compare as text.
        m_Data.BuildIturitSqlNoTheard(stConc, "1", Year, stFormat, stTavlaSade)
        Return m_Data.SqlCmd
    End Function

    <Fact>
    Public Sub ServiceCallsReachTheWebService()
        Assert.Equal("Hello World", m_Data.TestWsConnect())
        ' A wrong password makes SetConnect return False rather than throw.
        Assert.False(m_Data.SetConnect("backend", "backend", "wrong"))
        Assert.Equal("backend_archive", m_Data.GetSecondaryDb())
        Assert.Equal(100, m_Data.GetMaxRecToReturn())
        m_Data.SetUrl("http://127.0.0.1:1/service.asmx")
        ' Port 1 has no listener, so GetMaxRecToReturn yields 0 instead of throwing.
        Assert.Equal(0, m_Data.GetMaxRecToReturn())
    End Sub

    <Fact>
    Public Sub OtherLookupLeavesOutClosedEntitiesOfSagurTables()
        Assert.Equal("SELECT mispar, teur , eteur FROM emt01 WHERE conc = '1' and hevra = '1' AND ( trim(matzav) != Trim(ecz00_e_parm('me',conc,hevra,'" & Year & "','מצב-ישות-סגור')) OR matzav is null)",
                     Lookup("1", "LAK", "emt01.mispar"))
        ' ToCheckSagur starts true, so the matzav condition leaves out row 300. Turning it off
        ' removes that condition, and all three rows come back.
        Assert.Equal({"100", "200"}, Keys(m_Data.SqlCmd))
        m_Data.ToCheckSagur = False
        Assert.Equal({"100", "200", "300"}, Keys(Lookup("1", "LAK", "emt01.mispar")))
    End Sub

    <Fact>
    Public Sub OtherLookupOnATableWithoutConcAndEteurAddsTheWhereString()
        ' The SELECT puts a literal blank in place of eteur, and the WHERE starts with 1=1 before
        ' the format's own condition.
        Assert.Equal("SELECT kod, teur , ' ' eteur FROM ept09 WHERE 1=1 AND  teur <> 'Y'", Lookup("1", "T_PLAIN", "ept09.kod"))
        Assert.Equal({"a1", "c1"}, Keys(m_Data.SqlCmd))
        ' An unknown format leaves SqlCmd empty.
        Assert.Equal("", Lookup("1", "NO_SUCH_FORMAT", "ept09.kod"))
    End Sub

    <Fact>
    Public Sub HarshotLimitsTheKeyToTheUsersRangesUnlessTheParameterTurnsItOff()
        m_Data.ToCheckHarshot = True
        ' For stConc "1" the key must fall in '' to 'b' or 'x' to 'z', or be null. Of a1 and c1
        ' only a1 passes.
        Assert.EndsWith(" AND  (kod  BETWEEN '' AND 'b' OR kod IS NULL OR kod  BETWEEN 'x' AND 'z') ", Lookup("1", "T_PLAIN", "ept09.kod"))
        Assert.Equal({"a1"}, Keys(m_Data.SqlCmd))
        ' For "3" the check adds 1=1, which lets every row through.
        Assert.EndsWith(" AND  1=1", Lookup("3", "T_PLAIN", "ept09.kod"))
        Assert.Equal({"a1", "c1"}, Keys(m_Data.SqlCmd))
        ' Ranges that can't be read let no row through.
        m_Data.SetUrl("http://127.0.0.1:1/service.asmx")
        ' The result is the literal " 1=0", with its leading space, so it can follow AND like any
        ' other range condition.
        Assert.Equal(" 1=0", m_Data.CheckHarshot("1", "1", "ept09", "kod", ""))
    End Sub

    <Fact>
    Public Sub ReadLookupBuildsItsWhereStringFromEct571()
        ' Tagged placeholders such as <S>CONC</S> and <GS>GROUP</GS> stay in the text unreplaced.
        ' This test compares the SQL only and runs no query.
        Assert.Equal("SELECT mispar, teur , eteur FROM emt02 WHERE    conc ='<S>CONC</S>' and hevra = '1' AND sug >5 AND teur like'<U>NAME</U>' <GS>GROUP</GS>",
                     Lookup("1", "T_READ", "emt02.mispar"))
    End Sub

    <Fact>
    Public Sub SugLookupReadsTheTypeTableOfTheMostSpecificCompany()
        ' The table part of colors.sug becomes the upper-case tavla value COLORS in the ect28
        ' query, filtered by conc and hevra.
        Assert.Equal(" SELECT SUG, teur, eteur  FROM  ect28 a WHERE a.conc = '1' AND a.hevra = '1' AND a.tavla = 'COLORS'", Lookup("1", "T_SUG", "colors.sug"))
        Assert.Equal({"G", "R"}, Keys(m_Data.SqlCmd))
    End Sub

    <Fact>
    Public Sub KodLookupTakesTheAlternateCodeTableWhereItHasAnEntry()
        Assert.Equal(" SELECT KOD, teur, eteur  FROM  ect11 a WHERE a.conc = '1' AND a.hevra = '1' AND a.tavla = 'CITIES'", Lookup("1", "T_KOD", "cities.kod"))
        Assert.Equal({"TA"}, Keys(m_Data.SqlCmd))
        ' Company 2 manages alternate codes: CITIES has an entry that names TOWNS, VILLAGES has none.
        Assert.Equal(" SELECT KOD, teur, eteur  FROM  ect11 a WHERE a.conc = '0' AND a.hevra = '0' AND a.tavla = 'TOWNS'", Lookup("2", "T_KOD", "cities.kod"))
        Assert.Equal(" SELECT KOD, teur, eteur  FROM  ect11 a WHERE a.conc = '0' AND a.hevra = '0' AND a.tavla = 'VILLAGES'", Lookup("2", "T_KOD", "villages.kod"))
    End Sub

    <Fact>
    Public Sub ThreadVariantGivesTheSameSqlWithThisInstancesUserAndChecks()
        m_Data.ToCheckHarshot = True
        m_Data.BuildIturitSqlTheard("1", "1", Year, "T_PLAIN", "ept09.kod")
        ' The thread variant takes both leading arguments itself and applies this instance's
        ' ToCheckHarshot. It gives the T_PLAIN SQL followed by the same range condition as for
        ' stConc "1".
        Assert.Equal("SELECT kod, teur , ' ' eteur FROM ept09 WHERE 1=1 AND  teur <> 'Y' AND  (kod  BETWEEN '' AND 'b' OR kod IS NULL OR kod  BETWEEN 'x' AND 'z') ", m_Data.SqlCmd)
    End Sub

    <Fact>
    Public Sub GetAdoFromAnySqlReturnsTheRowsOfSqlCmdAsARecordset()
        Lookup("1", "LAK", "emt01.mispar")
        ' Without SQL it runs SqlCmd from the Lookup above with AddToWhere appended, so only
        ' mispar 200 comes back.
        Dim rs As ADODB.Recordset = m_Data.GetAdoFromAnySql(AddToWhere:="AND mispar = '200'")
        Assert.Equal(1, rs.RecordCount)
        rs.MoveFirst()
        Assert.Equal({"mispar", "teur", "eteur"}, {rs.Fields(0).Name, rs.Fields(1).Name, rs.Fields(2).Name})
        ' Column names and values come from emt01's row 200 as stored, with Unicode text intact.
        Assert.Equal({"200", "לקוח שני", "Second customer"}, {rs.Fields(0).Value, rs.Fields(1).Value, rs.Fields(2).Value})
    End Sub

    <Fact>
    Public Sub GetAdoFromAnySqlReturnsAtMostMaxRecToReturnRowsUnlessGetAllRec()
        ' The default call is capped at 100 rows, the GetMaxRecToReturn value. GetAllRec:=True
        ' returns all 120.
        Assert.Equal(100, m_Data.GetAdoFromAnySql("SELECT seq FROM seq_1_to_120").RecordCount)
        Assert.Equal(120, m_Data.GetAdoFromAnySql("SELECT seq FROM seq_1_to_120", GetAllRec:=True).RecordCount)
    End Sub

    <Fact>
    Public Sub HelpersReadFunctionsFilesAndSettings()
        ' The function is evaluated on the server and its value returned. For an unknown function
        ' the result is an empty string, not an exception.
        Assert.Equal("C", m_Data.GetSqlWhereString("ecz00_e_parm('me','1','1','" & Year & "','מצב-ישות-סגור')"))
        Assert.Equal("", m_Data.GetSqlWhereString("no_such_function()"))

        Dim stFile As String = IO.Path.GetTempFileName()
        Assert.True(m_Data.SaveTextToFile("first", stFile))
        Assert.True(m_Data.SaveTextToFile("second", stFile))
        ' SaveTextToFile appends a line on each call instead of overwriting, so both lines remain.
        Assert.Equal({"first", "second"}, IO.File.ReadAllLines(stFile))
        ' A path in a folder that does not exist makes it return False rather than throw.
        Assert.False(m_Data.SaveTextToFile("lost", "/no/such/folder/file.txt"))

        ' The new domain copies this domain's setup, so it reads this project's App.config, where
        ' ExampleKey is set.
        Dim domain As AppDomain = AppDomain.CreateDomain("App.config", Nothing, AppDomain.CurrentDomain.SetupInformation)
        ' The reader is created inside the new domain and called through a proxy, so Read runs
        ' there.
        Dim reader As ConfigReader = domain.CreateInstanceAndUnwrap(GetType(ConfigReader).Assembly.FullName, GetType(ConfigReader).FullName)
        Assert.Equal("configured", reader.Read("ExampleKey", "default"))
        Assert.Equal("default", reader.Read("NoSuchKey", "default"))
        ' Unloading the domain frees the configuration state it read.
        AppDomain.Unload(domain)
    End Sub

    ''' <summary>
    ''' Calls GetAppConfigurationKey in an AppDomain of its own with this project's App.config:
    ''' under Mono, once a test host, which has no entry assembly, has read My.Settings,
    ''' ConfigurationManager.AppSettings is empty. The object is made without its constructor,
    ''' which reads My.Settings.
    ''' </summary>
    Public Class ConfigReader
        Inherits MarshalByRefObject

        Public Function Read(ByVal stKey As String, ByVal stDefault As String) As String
            ' No constructor runs, so every field is left at its default value. The test relies on
            ' GetAppConfigurationKey needing none of them.
            Dim data As GetDataByWs.GetDataByWs = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(GetDataByWs.GetDataByWs))
            Return data.GetAppConfigurationKey(stKey, stDefault)
        End Function
    End Class
End Class

Imports System.Data.SqlClient
Imports System.Data
Imports System.Web.Services.Protocols
Imports System.Configuration
''' <summary>
''' The ComClass attribute exposes this class to COM clients, using the three constants below as its
''' class, interface and events identifiers; DataTableToRecordSet opts out of COM visibility with
''' its own attribute.
''' </summary>
<ComClass(GetDataByWs.ClassId, GetDataByWs.InterfaceId, GetDataByWs.EventsId)> _
Public Class GetDataByWs
#Region "Attributes"
    ''' <summary>
    ''' These identifiers are read by the ComClass attribute above, so changing any of them changes
    ''' the identity that COM clients register and bind against.
    ''' </summary>
    Public Const ClassId As String = "7bf88de7-f775-44f1-a166-db02c591c981"
    Public Const InterfaceId As String = "973263bf-0908-4662-9b3f-ef35cbe0adde"
    Public Const EventsId As String = "b6953556-24bd-41d4-8c73-003081542a34"
    ''' <summary>
    ''' Read only by GetIturitSql. When True, OTHER-type queries on tables named in stSagurTables
    ''' get an extra matzav condition. The constructor sets it to True.
    ''' </summary>
    Private m_ToCheckSagur As Boolean
    ''' <summary>
    ''' When True, GetIturitSql appends the fragment built by CheckHarshot for the current UserName.
    ''' The constructor sets it to False.
    ''' </summary>
    Private m_ToCheckHarshot As Boolean
    ''' <summary>
    ''' Comma-separated table names taken from the SagurTables app setting. GetIturitSql tests them
    ''' with a lowercase Contains on the whole string, so a table name that is a substring of a
    ''' listed entry also matches, e.g. "eht0" matches "eht01".
    ''' </summary>
    Private stSagurTables As String
    ''' <summary>
    ''' Every query in this class goes through this proxy. SetUrl sets its Url, the constructor sets
    ''' its Timeout and SetConnect sets its connection. BuildIturitSqlTheard hands this same
    ''' instance to its worker object.
    ''' </summary>
    Private gas As New GetAnySql.Service
    Private _WsUrl As String
    ''' <summary>
    ''' Format and Tavla_Sade select the ect57/ect23 rows in GetIturitSql, while Conc and Hevra
    ''' become filters in the generated SQL.
    ''' </summary>
    Private _Format As String
    Private _Sade As String
    Private _Tavla_Sade As String
    Private _Conc As String
    Private _Hevra As String
    Private _Shana As String
    ''' <summary>
    ''' Holds the last query built. GetIturitSql writes and returns it, and GetAdoFromAnySql runs it
    ''' when no command is passed.
    ''' </summary>
    Private _SqlCmd As String
    ''' <summary>
    ''' SetConnect fills this with the trimmed login name, and CheckHarshot matches it against
    ''' ect31.user_name.
    ''' </summary>
    Private _UserName As String
#End Region
#Region "Properties"
    Public Property ToCheckSagur() As Boolean
        Get
            Return m_ToCheckSagur
        End Get
        Set(ByVal Value As Boolean)
            m_ToCheckSagur = Value
        End Set
    End Property
    Public Property ToCheckHarshot() As Boolean
        Get
            Return m_ToCheckHarshot
        End Get
        Set(ByVal Value As Boolean)
            m_ToCheckHarshot = Value
        End Set
    End Property
    Public Property Format() As String
        Get
            Return _Format
        End Get
        Set(ByVal Value As String)
            _Format = Value
        End Set
    End Property
    Public Property Sade() As String
        Get
            Return _Sade
        End Get
        Set(ByVal Value As String)
            _Sade = Value
        End Set
    End Property
    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal Value As String)
            _UserName = Value
        End Set
    End Property
    Public Property Tavla_Sade() As String
        Get
            Return _Tavla_Sade
        End Get
        Set(ByVal Value As String)
            _Tavla_Sade = Value
        End Set
    End Property
    Public Property Conc() As String
        Get
            Return _Conc
        End Get
        Set(ByVal Value As String)
            _Conc = Value
        End Set
    End Property
    Public Property Hevra() As String
        Get
            Return _Hevra
        End Get
        Set(ByVal Value As String)
            _Hevra = Value
        End Set
    End Property
    Public Property Shana() As String
        Get
            Return _Shana
        End Get
        Set(ByVal Value As String)
            _Shana = Value
        End Set
    End Property
    Public Property WsUrl() As String
        Get
            Return _WsUrl
        End Get
        Set(ByVal Value As String)
            _WsUrl = Value
        End Set
    End Property
    ''' <summary>
    ''' StWsUrl is untyped. This method points the proxy at the new endpoint and mirrors it in
    ''' WsUrl. Setting the WsUrl property alone does not redirect the proxy.
    ''' </summary>
    Public Sub SetUrl(ByVal StWsUrl)
        gas.Url = StWsUrl
        WsUrl = StWsUrl
    End Sub
    Public Property SqlCmd() As String
        Get
            Return _SqlCmd
        End Get
        Set(ByVal Value As String)
            _SqlCmd = Value
        End Set
    End Property
    ''' <summary>
    ''' Returned by CheckIfExistConcAndETeurAtTable. GetIturitSql uses it to decide whether to
    ''' filter on conc and hevra, and whether to select eteur or a blank placeholder column.
    ''' </summary>
    Private Structure ColumnsExistsRec
        Dim Conc As Boolean
        Dim ETeur As Boolean
    End Structure
#End Region
    ''' <summary>
    ''' The timeout of 10000 ms applies to each service call. BuildIturitSqlTheard also uses it as
    ''' the wait per Join. The table list falls back to the default when the key is missing or
    ''' empty.
    ''' </summary>
    Public Sub New()
        gas.Timeout = 10000
        Me.stSagurTables = GetAppConfigurationKey("SagurTables", "eht01,emt01,ept01,emt03")
        m_ToCheckHarshot = False
        m_ToCheckSagur = True
    End Sub
    Public Function GetSecondaryDb() As String
        Return gas.GetsecondaryDb()
    End Function
    ''' <summary>
    ''' Returns 0 when the service call throws, so callers cannot tell a failure from a limit of
    ''' zero.
    ''' </summary>
    Public Function GetMaxRecToReturn() As Integer
        Dim iRec As Integer
        Try
            iRec = gas.GetMaxRecordToReturn()
        Catch ex As Exception
            iRec = 0
        End Try
        Return iRec
    End Function
    ''' <summary>
    ''' Builds the query on a separate thread using a fresh instance. That instance gets the
    ''' arguments, this proxy, the user name and both flags, but its stSagurTables comes from its
    ''' own constructor. The result is copied into this instance's SqlCmd.
    ''' </summary>
    Public Sub BuildIturitSqlTheard(ByVal LConc As String, ByVal LHevra As String, ByVal LShana As String, ByVal LFormat As String, ByVal LTavla_sade As String)
        Dim ct As Threading.Thread
        Dim obj As New GetDataByWs
        Dim i As Integer = 0
        ct = New Threading.Thread(AddressOf obj.BuildIturitSql)
        obj.Conc = LConc
        obj.Hevra = LHevra
        obj.Shana = LShana
        obj.Format = LFormat
        obj.Tavla_Sade = LTavla_sade
        obj.gas = gas
        obj.UserName = UserName
        obj.ToCheckSagur = ToCheckSagur
        obj.ToCheckHarshot = ToCheckHarshot
        ' The loop below treats an empty SqlCmd as "not finished yet", so it is cleared first.
        SqlCmd = ""
        ct.Start()
        ' Each pass waits up to gas.Timeout ms; with the default of 10000 the total wait is at
        ' most 100 × 10 s. Once the thread has ended, Join returns True at once. An empty result
        ' therefore runs the remaining passes without waiting, and SqlCmd stays "".
        While SqlCmd = "" And i < 100
            If ct.Join(gas.Timeout) Then
                SqlCmd = obj.SqlCmd
            End If
            i = i + 1
        End While
    End Sub

    ''' <summary>
    ''' Does the same work as the threaded variant, but on this instance and on the calling thread.
    ''' The result is left in SqlCmd, and this instance's own UserName and flags are used.
    ''' </summary>
    Public Sub BuildIturitSqlNoTheard(ByVal LConc As String, ByVal LHevra As String, ByVal LShana As String, ByVal LFormat As String, ByVal LTavla_sade As String)
        Conc = LConc
        Hevra = LHevra
        Shana = LShana
        Format = LFormat
        Tavla_Sade = LTavla_sade
        BuildIturitSql()
    End Sub

    ''' <summary>
    ''' Returns stDefaultValue when the key is missing or empty, or when reading the configuration
    ''' throws.
    ''' </summary>
    Public Function GetAppConfigurationKey(ByVal stKeyName As String, ByVal stDefaultValue As String) As String
        Try
            Dim stValue As String = System.Configuration.ConfigurationManager.AppSettings(stKeyName)
            If String.IsNullOrEmpty(stValue) Then
                Return stDefaultValue
            Else
                Return stValue
            End If
        Catch
            Return stDefaultValue
        End Try
    End Function

    ''' <summary>
    ''' Returns the characters in reverse order, e.g. "ect05" becomes "50tce". CheckHarshot uses it
    ''' to build a parameter name.
    ''' </summary>
    Private Function Reverse(ByVal str As String) As String
        Dim charArray As Char() = str.ToCharArray()
        Array.Reverse(charArray)
        Return New String(charArray)
    End Function

    ''' <summary>
    ''' Returns a SQL boolean fragment to be ANDed into a query. It is " 1=1" when the parameter
    ''' check turns the restriction off or when the user has no ect30/ect31 ranges. Otherwise it is
    ''' a parenthesised OR of BETWEEN ranges on stKey. Any exception yields " 1=0", which matches no
    ''' rows.
    ''' </summary>
    Public Function CheckHarshot(ByVal stConc As String, ByVal stHevra As String, ByVal stTableName As String, ByVal stKey As String, ByVal stValue As String) As String
        Dim myDt As New DataTable
        Dim stSql As String, stRes As String, stWhereString As String = " 1=1"
        Dim i As Integer
        Try
            ' The parameter name is the fixed Hebrew prefix followed by the lowercased, reversed
            ' table name, passed together with the current calendar year.
            stSql = " SELECT ecz00_e_parm('me','" & stConc.Trim() & "','" & stHevra.Trim() & "','" & Date.Today.Year.ToString() & "','תחומים-הרשאות-" & Reverse(stTableName.ToLower()) & "') from dual"
            myDt = gas.GetTableFromAnySql(stSql)
            stRes = GetValueFromDataTable(myDt, 0, 0)
            ' When the first cell equals this single character, the table is unrestricted and no
            ' range lookup is made.
            If stRes.CompareTo("ל") = 0 Then
                Return " 1=1"
            End If

            stSql = "SELECT ect30.tchum_me,ect30.tchum_ad"
            stSql += " FROM ect30,ect31"
            stSql &= " WHERE ect30.conc = '" & stConc.Trim() & "'"
            stSql &= " AND ect30.hevra = '" & stHevra.Trim() & "'"
            stSql &= " AND ect30.tavla = '" & stTableName.Trim() & "'"
            stSql &= " AND ect31.user_name = '" & UserName & "'"
            stSql &= " AND ect31.kvutza = ect30.kvutza"
            myDt = gas.GetTableFromAnySql(stSql)
            If myDt Is DBNull.Value Then
                Return " 1=1"
            End If
            If myDt.Rows.Count = 0 Then
                Return " 1=1"
            End If
            ' Each row adds "key BETWEEN 'me' AND 'ad'". For example, rows (A,C) and (M,P) with
            ' key kod give " (kod  BETWEEN 'A' AND 'C' OR kod  BETWEEN 'M' AND 'P') ". A row whose
            ' lower bound is empty also admits null keys.
            For i = 0 To myDt.Rows.Count - 1
                ' A null tchum_me ends the loop. If that happens on the first row, the string is
                ' still " 1=1" and is returned without parentheses.
                If myDt.Rows(i).IsNull(0) Then
                    Exit For
                End If
                If i = 0 Then
                    stWhereString = " ("
                Else
                    stWhereString = stWhereString & " OR "
                End If
                stWhereString = stWhereString & stKey.Trim() & "  BETWEEN '" & GetValueFromDataTable(myDt, i, 0) & "' AND '" & GetValueFromDataTable(myDt, i, 1) & "'"
                If GetValueFromDataTable(myDt, i, 0).CompareTo("") = 0 Then
                    stWhereString = stWhereString & " OR " & stKey.Trim() & " IS NULL"
                End If
            Next
            ' The closing parenthesis is added only when at least one range opened one.
            If Not stWhereString.CompareTo(" 1=1") = 0 Then
                stWhereString = stWhereString & ") "
            End If
            Return stWhereString
        Catch ex As Exception
            Return " 1=0"
        End Try
    End Function
    ''' <summary>
    ''' Appends strData and a line break to FullPath, creating the file if it is absent. Returns
    ''' True on success. On failure it returns False and puts the exception message in ErrInfo.
    ''' </summary>
    Public Function SaveTextToFile(ByVal strData As String, ByVal FullPath As String, Optional ByRef ErrInfo As String = "") As Boolean
        Dim bAns As Boolean = False
        Dim objWriter As System.IO.StreamWriter
        Try
            objWriter = New System.IO.StreamWriter(FullPath, True)
            Using objWriter
                objWriter.WriteLine(strData)
                objWriter.Close()
            End Using
            bAns = True
        Catch Ex As Exception
            ErrInfo = Ex.Message
        End Try
        Return bAns
    End Function
    ''' <summary>
    ''' Evaluates the expression with "select … from dual" and returns the first cell trimmed. It
    ''' returns "" when there is no value or when anything throws.
    ''' </summary>
    Public Function GetSqlWhereString(ByVal stFunctionToRun As String) As String
        Dim myDt As New DataTable
        Dim stSql As String, stRes As String
        Try
            stSql = "select " & stFunctionToRun & " from dual"
            myDt = gas.GetTableFromAnySql(stSql)
            stRes = GetValueFromDataTable(myDt, 0, 0)
            Return stRes
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Rewrites stSql using the ect571 rows for this format and seder. A GS row appends a
    ''' &lt;GS&gt; tag. Other rows build " AND field logical_sign value": conc and hevra rows
    ''' replace the stConc or stHevra text already inside stSql, and all others are appended.
    ''' Returns "" when nothing was added or replaced, or on any error.
    ''' </summary>
    Public Function buildReadWhereString(ByVal stSql As String, ByVal stFormat As String, ByVal stSeder As String, ByVal stConc As String, ByVal stHevra As String) As String
        Try
            Dim bConcOrHevra As Boolean = False
            Dim myDt As New DataTable
            Dim stWhereString As String, stMText As String, stStrToAdd As String, stAddText As String
            stWhereString = "SELECT ect571.*,et_name.*"
            stWhereString &= " FROM ect571 inner join et_name ON ect571.field_type = et_name.num_type"
            stWhereString &= " where format='" & Trim(stFormat) & "'"
            ' Seder is concatenated without quotes, so it must be numeric text.
            stWhereString &= " and seder=" & stSeder
            stAddText = ""
            myDt = gas.GetTableFromAnySql(stWhereString)
            ' From here on, stWhereString holds the caller's query being rewritten, not the ect571
            ' lookup.
            stWhereString = stSql
            For Each dr As DataRow In myDt.Rows
                If dr.Item("value_type").ToString().Trim().CompareTo("GS") = 0 Then
                    stStrToAdd = " <GS>" & dr.Item("field_contains_val").ToString() & "</GS>"
                Else
                    stStrToAdd = " AND " & dr.Item("field_depends").ToString().Trim() & " " & dr.Item("logical_sign").ToString().Trim()
                    ' The field_type lists decide only whether the value is wrapped in single
                    ' quotes. Types not listed skip the row. A non-numeric field_type makes CInt
                    ' throw, and the outer Catch then returns "".
                    Select Case CInt(dr.Item("field_type").ToString())
                        Case 0, 13, 141, 256, 384, 128, 269 'text with quots
                            stMText = "'"
                        Case 1, 5, 261, 257 'num
                            stMText = ""
                        Case 7, 10, 163, 266 'date
                            stMText = "'"
                        Case Else
                            Continue For
                    End Select
                    ' C and Q append the raw value. S and U wrap the value in a tag inside quotes,
                    ' while G and DF add a tag without quotes. For example, kod, "=", S,
                    ' field_type 0, value X gives " AND kod ='<S>X</S>'".
                    If dr.Item("value_type").ToString().Trim().CompareTo("C") = 0 Then 'contains value
                        stStrToAdd = stStrToAdd & dr.Item("field_contains_val").ToString()
                    ElseIf dr.Item("value_type").ToString().Trim().CompareTo("Q") = 0 Then 'contains value without quots
                        stStrToAdd = stStrToAdd & dr.Item("field_contains_val").ToString()
                    ElseIf dr.Item("value_type").ToString().Trim().CompareTo("S") = 0 Then 'contains value with quots
                        stStrToAdd = stStrToAdd & stMText
                        stStrToAdd = stStrToAdd & "<S>" & dr.Item("field_contains_val").ToString() & "</S>"
                        stStrToAdd = stStrToAdd & stMText
                    ElseIf dr.Item("value_type").ToString().Trim().CompareTo("U") = 0 Then 'contains value with quots
                        stStrToAdd = stStrToAdd & stMText
                        stStrToAdd = stStrToAdd & "<U>" & dr.Item("field_contains_val").ToString() & "</U>"
                        stStrToAdd = stStrToAdd & stMText
                    ElseIf dr.Item("value_type").ToString().Trim().CompareTo("G") = 0 Then '<g></g>
                        stStrToAdd = stStrToAdd & "<G>" & dr.Item("field_contains_val").ToString() & "</G>"
                    ElseIf dr.Item("value_type").ToString().Trim().CompareTo("DF") = 0 Then
                        stStrToAdd = stStrToAdd & "<DF>" & dr.Item("field_contains_val").ToString() & "</DF>"
                    Else
                        Continue For
                    End If
                    ' The conc text passed in has no leading "and", so every uppercase "AND" is
                    ' removed from the fragment before it takes that text's place. The hevra text
                    ' already begins with " and", so its fragment keeps its AND.
                    If dr.Item("field_depends").ToString().Trim().ToLower().CompareTo("conc") = 0 Then
                        stStrToAdd = stStrToAdd.Replace("AND", " ")
                        stWhereString = stWhereString.Replace(stConc, stStrToAdd)
                        bConcOrHevra = True
                        Continue For
                    End If
                    If dr.Item("field_depends").ToString().Trim().ToLower().CompareTo("hevra") = 0 Then
                        stWhereString = stWhereString.Replace(stHevra, stStrToAdd)
                        bConcOrHevra = True
                        Continue For
                    End If
                End If
                stAddText = stAddText & stStrToAdd
            Next
            ' Returning "" here makes GetIturitSql store an empty SqlCmd, which also skips its
            ' later Sagur and Harshot additions.
            If stAddText.Trim().CompareTo("") = 0 And Not bConcOrHevra Then
                Return ""
            End If
            stWhereString = stWhereString & stAddText
            Return stWhereString
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Private Function GetIturitSql(ByVal stFormat As String, ByVal stTavlaSade As String) As String
        Return GetIturitSql(stFormat, stTavlaSade, "", "")
    End Function
    ''' <summary>
    ''' Looks up the first ect57/ect23 row for the format, matched on tavla_sade, or on sade when
    ''' tavla_sade is blank. It then branches on sug_iturit: OTHER builds a SELECT on tavla_iturit,
    ''' SUG goes to BuildIturitKodSugSql, KOD goes to BuildIturitKodSql, and anything else gives "".
    ''' The result is stored in SqlCmd and also returned.
    ''' </summary>
    Private Function GetIturitSql(ByVal stFormat As String, ByVal stTavlaSade As String, ByVal stSade As String, ByVal stWhereStr As String) As String

        Dim myDt As New DataTable, stSql As String, stKodOrSug As String
        Dim stWhereStrConc As String, stWhereStrHevra As String, tColumns As ColumnsExistsRec

        stSql = "SELECT a.tavla_iturit,a.sug_iturit,a.where_str,a.key_1,a.key_2,a.key_3,a.seder "
        stSql &= " FROM ect57 a,ect23 b"
        stSql &= " WHERE a.format = '" & stFormat.Trim() & "'"
        stSql &= "  AND a.format = b.format"
        If stTavlaSade.Trim().CompareTo("") = 0 Then
            stSql &= " AND b.sade = '" & stSade.Trim() & "'"
        Else
            stSql &= " AND b.tavla_sade = '" & stTavlaSade.Trim() & "'"
        End If
        stSql &= " AND a.seder = b.seder "
        myDt = gas.GetTableFromAnySql(stSql)
        If Not myDt.Rows.Count = 0 Then
            stKodOrSug = myDt.Rows(0)("sug_iturit").ToString().Trim()
            ' For example, key_1 kod and table t1 with CONC but no ETEUR, with Conc 1, Hevra 2 and
            ' an empty where_str, give "SELECT kod, teur , ' ' eteur FROM t1 WHERE conc = '1' and
            ' hevra = '2'".
            If stKodOrSug = "OTHER" Then
                tColumns = CheckIfExistConcAndETeurAtTable(myDt.Rows(0)("tavla_iturit").ToString().Trim())
                ' These two exact strings are also passed to buildReadWhereString, which searches
                ' SqlCmd for them. When the table has no CONC column they are absent from SqlCmd,
                ' so those replacements change nothing.
                stWhereStrConc = "conc = '" & Conc.Trim() & "'"
                stWhereStrHevra = " and hevra = '" & Hevra.Trim() & "'"
                SqlCmd = "SELECT " & myDt.Rows(0)("key_1").ToString().Trim() + ", teur"
                If tColumns.ETeur Then
                    SqlCmd &= " , eteur"
                Else
                    SqlCmd &= " , ' ' eteur"
                End If
                SqlCmd &= " FROM " & myDt.Rows(0)("tavla_iturit").ToString().Trim()
                If tColumns.Conc Then
                    SqlCmd &= " WHERE " & stWhereStrConc & stWhereStrHevra
                Else
                    SqlCmd &= " WHERE 1=1"
                End If
                ' A non-empty stWhereStr arrives only through the alternative-code path in
                ' BuildIturitKodSql.
                If Not stWhereStr.Trim() = "" Then
                    SqlCmd &= " AND " & stWhereStr
                End If
                ' A where_str of READ means the conditions come from ect571; any other non-empty
                ' where_str is appended as literal SQL.
                If myDt.Rows(0)("where_str").ToString().Trim() = "READ" Then
                    SqlCmd = buildReadWhereString(SqlCmd, Trim(stFormat), myDt.Rows(0)("seder").ToString.Trim(), stWhereStrConc, stWhereStrHevra)
                ElseIf Not myDt.Rows(0)("where_str").ToString().Trim() = "" Then
                    SqlCmd &= " AND  " & myDt.Rows(0)("where_str").ToString().Trim()
                End If
                ' The filter applies only when the table appears in stSagurTables. It keeps rows
                ' whose trimmed matzav differs from the current year's parameter value, or whose
                ' matzav is null.
                If ToCheckSagur Then
                    If Not String.IsNullOrEmpty(SqlCmd) Then
                        If Not String.IsNullOrEmpty(stSagurTables) Then
                            If stSagurTables.ToLower().Contains(myDt.Rows(0)("tavla_iturit").ToString().ToLower.Trim()) Then
                                SqlCmd &= " AND ( trim(matzav) != Trim(ecz00_e_parm('me',conc,hevra,'" & Date.Today.Year.ToString() & "','מצב-ישות-סגור'))"
                                SqlCmd &= " OR matzav is null)"
                            End If
                        End If
                    End If
                End If
                If ToCheckHarshot Then
                    If Not String.IsNullOrEmpty(SqlCmd) Then
                        SqlCmd &= " AND " & CheckHarshot(Conc.Trim(), Hevra.Trim(), myDt.Rows(0)("tavla_iturit").ToString().Trim(), myDt.Rows(0)("key_1").ToString().Trim(), "")
                    End If
                End If
            ElseIf stKodOrSug = "SUG" Then
                ' Passing "SUG" makes BuildIturitKodSugSql read ect28.
                SqlCmd = BuildIturitKodSugSql(myDt.Rows(0)("sug_iturit").ToString().Trim(), myDt.Rows(0)("tavla_iturit").ToString().Trim())
            ElseIf stKodOrSug = "KOD" Then
                SqlCmd = BuildIturitKodSql(myDt.Rows(0)("tavla_iturit").ToString().Trim())
            Else
                SqlCmd = ""
            End If
        Else
            SqlCmd = ""
        End If
        Return SqlCmd
    End Function
    ''' <summary>
    ''' SyncLock on the type object serialises builds across all instances in the process, so
    ''' concurrent threaded builds run one at a time. The inputs are the Format and Tavla_Sade
    ''' properties.
    ''' </summary>
    Public Sub BuildIturitSql()
        SyncLock GetType(GetDataByWs)
            GetIturitSql(Format, Tavla_Sade)
        End SyncLock
    End Sub

    ''' <summary>
    ''' A KodOrSug of KOD reads ect11; any other value reads ect28. It finds rows whose KodOrSug
    ''' column equals IturitTable, for conc and hevra '0' or the current values, and takes the first
    ''' row in descending order. Returns "" if no row is found.
    ''' </summary>
    Public Function BuildIturitKodSugSql(ByVal KodOrSug As String, ByVal IturitTable As String) As String
        Dim myDt As New DataTable
        Dim stSql As String, stTableName As String
        stSql = " SELECT a.Conc,a.Hevra "
        If KodOrSug = "KOD" Then
            stTableName = " ect11 a"
        Else
            stTableName = " ect28 a"
        End If
        stSql += " FROM " & stTableName
        stSql += " WHERE a." & Trim(KodOrSug) & " = '" & IturitTable & "' "
        stSql += " AND a.conc in ('0','" & Conc.Trim() & "') "
        stSql += " AND a.hevra in ('0','" & Hevra.Trim() & "') "
        stSql += " Order by a.conc DESC, a.hevra DESC"
        myDt = gas.GetTableFromAnySql(stSql)
        If Not myDt.Rows.Count = 0 Then
            ' For example, KOD, "T", with Conc 5 and Hevra 3 where row (5,3) exists, gives "
            ' SELECT KOD, teur, eteur  FROM  ect11 a WHERE a.conc = '5' AND a.hevra = '3' AND
            ' a.tavla = 'T'".
            Return " SELECT " & Trim(KodOrSug) & ", teur, eteur " _
            & " FROM " & stTableName & " WHERE a.conc = '" & myDt.Rows(0)("conc").ToString().Trim() & "'" _
            & " AND a.hevra = '" & myDt.Rows(0)("hevra").ToString().Trim() & "'" _
            & " AND a.tavla = '" & IturitTable & "'"
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Returns the cell as trimmed text. It returns "" for an empty table, a null cell, or an
    ''' out-of-range row or column. A Nothing table throws on .Rows, which is caught, so it also
    ''' returns "".
    ''' </summary>
    Public Function GetValueFromDataTable(ByVal MyDt As DataTable, ByVal MyRow As Integer, ByVal MyCol As Integer) As String
        Try
            If MyDt Is DBNull.Value Then
                Return ""
            Else
                If MyDt.Rows.Count = 0 Then
                    Return ""
                End If
                If MyDt.Rows(MyRow).IsNull(MyCol) Then
                    Return ""
                Else
                    Return MyDt.Rows(MyRow).Item(MyCol).ToString.Trim
                End If
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' When the alternative-code parameter equals the tested character, the code reads the table
    ''' named by a second parameter. In the ect11 row for IturitTable there, teur is a type and
    ''' eteur is "format+value". Any missing piece falls back to a plain KOD lookup on IturitTable.
    ''' </summary>
    Public Function BuildIturitKodSql(ByVal IturitTable As String) As String
        Dim myDt As New DataTable
        Dim stManageAltKod As String, stKodTable As String, stTypeAndVal As String, stKodFormat As String, stKodType As String, stKodVal As String
        Dim stSql As String
        stSql = " SELECT ecz00_e_parm('me','" & Conc.Trim() & "','" & Hevra.Trim() & "','" & Date.Today.Year.ToString() & "','ניהול-קוד-אלטרנטיבי') from dual"
        myDt = gas.GetTableFromAnySql(stSql)
        stManageAltKod = GetValueFromDataTable(myDt, 0, 0)
        If stManageAltKod.CompareTo("כ") = 0 Then
            Dim sStrs As String()
            stSql = " SELECT ecz00_e_parm('me','" & Conc.Trim() & "','" & Hevra.Trim() & "','" & Date.Today.Year.ToString() & "','טבלה-קוד-אלטרנטיבי') from dual"
            myDt = gas.GetTableFromAnySql(stSql)
            stKodTable = GetValueFromDataTable(myDt, 0, 0)
            If stKodTable.CompareTo("") = 0 Then 'לא מוגדר
                Return BuildIturitKodSugSql("KOD", IturitTable)
            Else
                stSql = " SELECT teur, eteur  FROM ect11 WHERE conc = '" & Conc.Trim() & "' AND hevra = '" & Hevra.Trim() & "' AND tavla = '" & stKodTable & "' AND kod = '" & IturitTable & "'"
                myDt = gas.GetTableFromAnySql(stSql)
                stKodType = GetValueFromDataTable(myDt, 0, 0)
                stTypeAndVal = GetValueFromDataTable(myDt, 0, 1)
                If stKodType.CompareTo("") = 0 Or stTypeAndVal.CompareTo("") = 0 Then
                    Return BuildIturitKodSugSql("KOD", IturitTable)
                End If
                ' For example, eteur f1+"A" gives format "f1" and value 'A', because double quotes
                ' become single quotes. With no "+", sStrs(1) throws and the value becomes "".
                sStrs = stTypeAndVal.Split("+"c)
                If sStrs.Length = 0 Then
                    Return BuildIturitKodSugSql("KOD", IturitTable)
                End If
                stKodFormat = sStrs(0).Trim()
                Try
                    stKodVal = sStrs(1).Replace("""", "'").Trim()
                Catch ex As Exception
                    stKodVal = ""
                End Try
                ' A qualifying type together with format gch11 looks up the value as a KOD table.
                ' Otherwise GetIturitSql is called with that format, matched on sade equal to the
                ' type, and with the value as an extra condition. That call can recurse back here.
                If stKodType.CompareTo("קוד") = 0 And stKodFormat.CompareTo("gch11") = 0 Then
                    Return BuildIturitKodSugSql("KOD", stKodVal)
                Else
                    Return GetIturitSql(stKodFormat, "", stKodType, stKodVal)
                End If
            End If
        Else
            Return BuildIturitKodSugSql("KOD", IturitTable)
        End If
    End Function
    ''' <summary>
    ''' Records the trimmed user name for CheckHarshot whatever the connection result is.
    ''' </summary>
    Public Function SetConnect(ByVal stDataBaseName As String, ByVal stUser As String, ByVal stPwd As String) As Boolean
        Dim bAns As Boolean
        bAns = gas.SetConnect(stDataBaseName, stUser, stPwd)
        UserName = stUser.Trim()
        Return bAns
    End Function
    ''' <summary>
    ''' Checks the data dictionary for CONC and ETEUR columns under the fixed owner. If no rows come
    ''' back, both stay False. On any exception both become True, so GetIturitSql then filters on
    ''' conc and hevra and selects eteur.
    ''' </summary>
    Private Function CheckIfExistConcAndETeurAtTable(ByVal stTableName As String) As ColumnsExistsRec
        Dim myDt As New DataTable, stSql As String
        Dim tColumns As ColumnsExistsRec
        tColumns.Conc = False
        tColumns.ETeur = False
        Try
            stSql = "SELECT all_tab_columns.column_name"
            stSql &= " FROM all_tab_columns"
            stSql &= " WHERE all_tab_columns.owner = 'Y1'"
            stSql &= " AND all_tab_columns.table_name = '" & stTableName.ToUpper().Trim() & "'"
            stSql &= " AND all_tab_columns.column_name in ('CONC','ETEUR')"
            myDt = gas.GetTableFromAnySql(stSql)
            If myDt Is DBNull.Value Then
                Return tColumns
            End If
            If myDt.Rows.Count = 0 Then
                Return tColumns
            End If
            For Each dr As DataRow In myDt.Rows
                If dr.Item(0).ToString().Trim().ToUpper.CompareTo("CONC") = 0 Then
                    tColumns.Conc = True
                ElseIf dr.Item(0).ToString().Trim().ToUpper.CompareTo("ETEUR") = 0 Then
                    tColumns.ETeur = True
                End If
            Next
        Catch ex As Exception
            tColumns.Conc = True
            tColumns.ETeur = True
        End Try
        Return tColumns
    End Function
    ''' <summary>
    ''' An empty LSqlCmd falls back to SqlCmd. AddToWhere is appended after two spaces, so it must
    ''' carry its own connector, such as AND.
    ''' </summary>
    Public Function GetAdoFromAnySql(Optional ByVal LSqlCmd As String = "", Optional ByVal AddToWhere As String = "", Optional ByVal GetAllRec As Boolean = False) As ADODB.Recordset
        If LSqlCmd = "" Then
            LSqlCmd = SqlCmd
        End If
        LSqlCmd = LSqlCmd & "  " & AddToWhere
        If GetAllRec Then
            Return ConvertDt2Ado(gas.GetAllRecFromAnySql(LSqlCmd))
        Else
            Return ConvertDt2Ado(gas.GetTableFromAnySql(LSqlCmd))
        End If
    End Function
    Public Function ConvertDt2Ado(ByVal dt As DataTable) As ADODB.Recordset
        Return DataTableToRecordSet(dt)
    End Function
    Public Function TestWsConnect() As String
        Return gas.HelloWorld()
    End Function
    ' 
    ' Convert a DataTable object to an ADODB Recordset object. 
    ' 
    ' <param name="dt">DataTable object to convert.</param> 
    ' <returns>ADODB.Recordset converted from this DataTable.</returns> 
    ' 
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Function DataTableToRecordSet(ByVal dt As DataTable) As ADODB.Recordset
        ' Builds a recordset that is not tied to a connection, because Open is given Missing for
        ' the source and connection. The fields come from the appends in the loop. Column types
        ' not listed below map to adVariant. On any error, including a Nothing table, it shows a
        ' message box and returns Nothing.
        Dim rs As ADODB.Recordset = New ADODB.Recordset()
        Dim i As Integer
        Dim j As Integer
        Dim size As Integer
        Dim sType As ADODB.DataTypeEnum
        Try
            Dim dColumns As Integer = dt.Columns.Count
            Dim names(dColumns - 1) As String
            Dim aVals(dColumns - 1) As Object

            ' DataTable column names correspond to fields in the recordset 
            For i = 0 To dColumns - 1
                Dim dc As DataColumn = dt.Columns(i)
                size = 0
                Select Case dc.DataType.FullName
                    Case "System.String"
                        sType = ADODB.DataTypeEnum.adVarWChar
                        size = dc.MaxLength
                    Case "System.Int32"
                        sType = ADODB.DataTypeEnum.adInteger
                    Case "System.DateTime"
                        sType = ADODB.DataTypeEnum.adDate
                    Case "System.Boolean"
                        sType = ADODB.DataTypeEnum.adBoolean
                    Case "System.Single"
                        sType = ADODB.DataTypeEnum.adSingle
                    Case "System.Double"
                        sType = ADODB.DataTypeEnum.adDouble
                    Case Else
                        sType = ADODB.DataTypeEnum.adVariant
                End Select

                ' Fields must be appended before Open. Each field is nullable so that DBNull
                ' values from the table can be assigned.
                rs.Fields.Append(dc.ColumnName, sType, size, ADODB.FieldAttributeEnum.adFldIsNullable)
                names(i) = dc.ColumnName
            Next i

            rs.Open(System.Reflection.Missing.Value, System.Reflection.Missing.Value, ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified, ADODB.CommandTypeEnum.adCmdUnspecified)

            ' Add each row from the DataTable to the Recordset 
            For i = 0 To dt.Rows.Count - 1
                rs.AddNew(System.Reflection.Missing.Value, System.Reflection.Missing.Value)

                For j = 0 To dColumns - 1
                    ' Values are assigned by position, which relies on the fields having been
                    ' appended in column order.
                    rs.Fields(j).Value = dt.Rows(i)(j)
                Next j

                rs.Update(System.Reflection.Missing.Value, System.Reflection.Missing.Value)

            Next i

            Return rs
        Catch ex As Exception
            MsgBox("Error: " & ex.ToString(), MsgBoxStyle.Critical, Nothing)
            Return Nothing
        End Try
    End Function
End Class

''' <summary>
''' Computes learner enrolment totals for the institution identified by gEmisnumber and stores them
''' in public module fields that other code can read afterwards. SetTotals_2p3 runs a series of SUM
''' queries over the connection cn and parses each result into a field. The first six queries fill
''' the Short grand totals by gender and by citizenship. The remaining twenty queries fill one male
''' and one female field per LevelCD value from 1 to 10, and append each parsed value to MaleTotals
''' or FemaleTotals in that level order.
''' </summary>
Module AuditRoutines
    ''' <summary>
    ''' Shared recordset that each query replaces with a new instance; it holds only the result of
    ''' the most recent query.
    ''' </summary>
    Dim rs As ADODB.Recordset
    ''' <summary>
    ''' Filled by SetTotals_2p3 in LevelCD order 1 to 10, so an index in this list is the level
    ''' minus one whenever every level query returned a row.
    ''' </summary>
    Public MaleTotals As List(Of Int32)
    ''' <summary>
    ''' Same ordering as MaleTotals, holding the GenderCD = 2 sums instead.
    ''' </summary>
    Public FemaleTotals As List(Of Int32)
    ''' <summary>
    ''' These six totals are Short, so a sum above 32767 does not parse and the field is set to 0
    ''' rather than holding the real count.
    ''' </summary>
    Public Grand_total_males As Short = 0
    Public Grand_total_females As Short = 0
    Public Grand_total_foreign_males As Short = 0
    Public Grand_total_foreign_females As Short = 0
    Public Grand_total_local_males As Short = 0
    Public Grand_total_local_females As Short = 0

    ''' <summary>
    ''' Per-level totals, one male and one female field per LevelCD; the L, G and suffix names
    ''' follow the level order used in SetTotals_2p3 (LevelCD 1 to 4 into L1 to L4, 5 to 7 into G10
    ''' to G12, then 8, 9 and 10).
    ''' </summary>
    Public L1M As Int32 = 0
    Public L1F As Int32 = 0
    Public L2M As Int32 = 0
    Public L2F As Int32 = 0
    Public L3M As Int32 = 0
    Public L3F As Int32 = 0
    Public L4M As Int32 = 0
    Public L4F As Int32 = 0
    Public G10M As Int32 = 0
    Public G10F As Int32 = 0
    Public G11M As Int32 = 0
    Public G11F As Int32 = 0
    Public G12M As Int32 = 0
    Public G12F As Int32 = 0
    Public SSM As Int32 = 0
    Public SSF As Int32 = 0
    Public OCM As Int32 = 0
    Public OCF As Int32 = 0
    Public SDM As Int32 = 0
    Public SDF As Int32 = 0

    ''' <summary>
    ''' Recomputes every total from the database on each call; the two lists start empty each time,
    ''' while the scalar fields are overwritten by each successful read.
    ''' </summary>
    Sub SetTotals_2p3()

        ' Runs before any query so that the recordsets can open against cn.
        OpenCon()
        ' New lists on every call, so repeated calls do not accumulate entries from earlier runs.
        MaleTotals = New List(Of Int32)
        FemaleTotals = New List(Of Int32)

        rs = New ADODB.Recordset
        ' The grand totals filter only on GenderCD and NatEmis, with no CaptureCD or DataYear
        ' condition, unlike the per-level queries further down.
        rs.Open("SELECT SUM(Quantity) AS [SUM_MALES] FROM tbl_Learner_Enrolled WHERE GenderCD = 1 AND NatEmis = " & gEmisnumber & "", cn)

        If rs.EOF = False Then
            ' A SUM over no matching rows gives NULL, whose text does not parse, so TryParse sets
            ' the field to 0; for example, an institution with no male rows ends with
            ' Grand_total_males = 0.
            Short.TryParse(rs.Fields("SUM_MALES").Value.ToString, Grand_total_males)
        End If

        rs = New ADODB.Recordset
        rs.Open("SELECT SUM(Quantity) AS [SUM_FEMALES] FROM tbl_Learner_Enrolled WHERE GenderCD = 2 AND NatEmis = " & gEmisnumber & "", cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM_FEMALES").Value.ToString, Grand_total_females)
        End If

        rs = New ADODB.Recordset
        ' Local and foreign totals come from the citizenship table, with CitezenshipCD 1 feeding
        ' the local fields and 2 the foreign ones.
        rs.Open("SELECT SUM(Quantity) AS [SUM_LOCAL_MALES] FROM tbl_Learner_Enrolled_Citizenship WHERE GenderCD = 1 AND CitezenshipCD = 1 AND NatEmis = " & gEmisnumber & "", cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM_LOCAL_MALES").Value.ToString, Grand_total_local_males)
        End If

        rs = New ADODB.Recordset
        rs.Open("SELECT SUM(Quantity) AS [SUM_LOCAL_FEMALES] FROM tbl_Learner_Enrolled_Citizenship WHERE GenderCD = 2 AND CitezenshipCD = 1 AND NatEmis = " & gEmisnumber & "", cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM_LOCAL_FEMALES").Value.ToString, Grand_total_local_females)
        End If

        rs = New ADODB.Recordset
        ' Same query shape as the local totals, switching CitezenshipCD to 2.
        rs.Open("SELECT SUM(Quantity) AS [SUM_FOREIGN_MALES] FROM tbl_Learner_Enrolled_Citizenship WHERE GenderCD = 1 AND CitezenshipCD = 2 AND NatEmis = " & gEmisnumber & "", cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM_FOREIGN_MALES").Value.ToString, Grand_total_foreign_males)
        End If

        rs = New ADODB.Recordset
        rs.Open("SELECT SUM(Quantity) AS [SUM_FOREIGN_FEMALES] FROM tbl_Learner_Enrolled_Citizenship WHERE GenderCD = 2 AND CitezenshipCD = 2 AND NatEmis = " & gEmisnumber & "", cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM_FOREIGN_FEMALES").Value.ToString, Grand_total_foreign_females)
        End If

        rs = New ADODB.Recordset
        ' Each per-level query narrows the rows to one level, one gender, the current institution,
        ' capture code and data year, and aliases the result as SUM so the same field name is read
        ' every time.
        rs.Open("SELECT SUM(Quantity) AS [SUM] FROM tbl_Learner_Enrolled WHERE LevelCD = 1 AND GenderCD = 1 AND NatEMIS = " & gEmisnumber & " AND CaptureCD = " & gcaptureCD & " AND DataYear = " & gYear.ToString, cn)

        If rs.EOF = False Then
            ' The parse targets an Int32 field through Short.TryParse, so only values in the Short
            ' range parse; anything larger or NULL leaves 0 in the field.
            Short.TryParse(rs.Fields("SUM").Value.ToString, L1M)
            ' An ungrouped SUM returns one row even when nothing matches, so this adds an entry (0
            ' when no rows matched) and keeps list positions aligned with LevelCD.
            MaleTotals.Add(L1M)
        End If

        rs = New ADODB.Recordset
        rs.Open("SELECT SUM(Quantity) AS [SUM] FROM tbl_Learner_Enrolled WHERE LevelCD = 1 AND GenderCD = 2 AND NatEMIS = " & gEmisnumber & " AND CaptureCD = " & gcaptureCD & " AND DataYear = " & gYear.ToString, cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM").Value.ToString, L1F)
            FemaleTotals.Add(L1F)
        End If

        rs = New ADODB.Recordset
        rs.Open("SELECT SUM(Quantity) AS [SUM] FROM tbl_Learner_Enrolled WHERE LevelCD = 2 AND GenderCD = 1 AND NatEMIS = " & gEmisnumber & " AND CaptureCD = " & gcaptureCD & " AND DataYear = " & gYear.ToString, cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM").Value.ToString, L2M)
            MaleTotals.Add(L2M)
        End If

        rs = New ADODB.Recordset
        rs.Open("SELECT SUM(Quantity) AS [SUM] FROM tbl_Learner_Enrolled WHERE LevelCD = 2 AND GenderCD = 2 AND NatEMIS = " & gEmisnumber & " AND CaptureCD = " & gcaptureCD & " AND DataYear = " & gYear.ToString, cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM").Value.ToString, L2F)
            FemaleTotals.Add(L2F)
        End If

        rs = New ADODB.Recordset
        rs.Open("SELECT SUM(Quantity) AS [SUM] FROM tbl_Learner_Enrolled WHERE LevelCD = 3 AND GenderCD = 1 AND NatEMIS = " & gEmisnumber & " AND CaptureCD = " & gcaptureCD & " AND DataYear = " & gYear.ToString, cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM").Value.ToString, L3M)
            MaleTotals.Add(L3M)
        End If

        rs = New ADODB.Recordset
        rs.Open("SELECT SUM(Quantity) AS [SUM] FROM tbl_Learner_Enrolled WHERE LevelCD = 3 AND GenderCD = 2 AND NatEMIS = " & gEmisnumber & " AND CaptureCD = " & gcaptureCD & " AND DataYear = " & gYear.ToString, cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM").Value.ToString, L3F)
            FemaleTotals.Add(L3F)
        End If

        rs = New ADODB.Recordset
        rs.Open("SELECT SUM(Quantity) AS [SUM] FROM tbl_Learner_Enrolled WHERE LevelCD = 4 AND GenderCD = 1 AND NatEMIS = " & gEmisnumber & " AND CaptureCD = " & gcaptureCD & " AND DataYear = " & gYear.ToString, cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM").Value.ToString, L4M)
            MaleTotals.Add(L4M)
        End If

        rs = New ADODB.Recordset
        rs.Open("SELECT SUM(Quantity) AS [SUM] FROM tbl_Learner_Enrolled WHERE LevelCD = 4 AND GenderCD = 2 AND NatEMIS = " & gEmisnumber & " AND CaptureCD = " & gcaptureCD & " AND DataYear = " & gYear.ToString, cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM").Value.ToString, L4F)
            FemaleTotals.Add(L4F)
        End If

        rs = New ADODB.Recordset
        ' LevelCD 5 is the first level stored in the G fields; 6 and 7 follow into G11 and G12.
        rs.Open("SELECT SUM(Quantity) AS [SUM] FROM tbl_Learner_Enrolled WHERE LevelCD = 5 AND GenderCD = 1 AND NatEMIS = " & gEmisnumber & " AND CaptureCD = " & gcaptureCD & " AND DataYear = " & gYear.ToString, cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM").Value.ToString, G10M)
            MaleTotals.Add(G10M)
        End If

        rs = New ADODB.Recordset
        rs.Open("SELECT SUM(Quantity) AS [SUM] FROM tbl_Learner_Enrolled WHERE LevelCD = 5 AND GenderCD = 2 AND NatEMIS = " & gEmisnumber & " AND CaptureCD = " & gcaptureCD & " AND DataYear = " & gYear.ToString, cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM").Value.ToString, G10F)
            FemaleTotals.Add(G10F)
        End If

        rs = New ADODB.Recordset
        rs.Open("SELECT SUM(Quantity) AS [SUM] FROM tbl_Learner_Enrolled WHERE LevelCD = 6 AND GenderCD = 1 AND NatEMIS = " & gEmisnumber & " AND CaptureCD = " & gcaptureCD & " AND DataYear = " & gYear.ToString, cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM").Value.ToString, G11M)
            MaleTotals.Add(G11M)
        End If

        rs = New ADODB.Recordset
        rs.Open("SELECT SUM(Quantity) AS [SUM] FROM tbl_Learner_Enrolled WHERE LevelCD = 6 AND GenderCD = 2 AND NatEMIS = " & gEmisnumber & " AND CaptureCD = " & gcaptureCD & " AND DataYear = " & gYear.ToString, cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM").Value.ToString, G11F)
            FemaleTotals.Add(G11F)
        End If

        rs = New ADODB.Recordset
        rs.Open("SELECT SUM(Quantity) AS [SUM] FROM tbl_Learner_Enrolled WHERE LevelCD = 7 AND GenderCD = 1 AND NatEMIS = " & gEmisnumber & " AND CaptureCD = " & gcaptureCD & " AND DataYear = " & gYear.ToString, cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM").Value.ToString, G12M)
            MaleTotals.Add(G12M)
        End If

        rs = New ADODB.Recordset
        rs.Open("SELECT SUM(Quantity) AS [SUM] FROM tbl_Learner_Enrolled WHERE LevelCD = 7 AND GenderCD = 2 AND NatEMIS = " & gEmisnumber & " AND CaptureCD = " & gcaptureCD & " AND DataYear = " & gYear.ToString, cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM").Value.ToString, G12F)
            FemaleTotals.Add(G12F)
        End If

        rs = New ADODB.Recordset
        ' LevelCD 8, 9 and 10 continue the same pattern into the SS, OC and SD fields, appended
        ' after the G12 entries.
        rs.Open("SELECT SUM(Quantity) AS [SUM] FROM tbl_Learner_Enrolled WHERE LevelCD = 8 AND GenderCD = 1 AND NatEMIS = " & gEmisnumber & " AND CaptureCD = " & gcaptureCD & " AND DataYear = " & gYear.ToString, cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM").Value.ToString, SSM)
            MaleTotals.Add(SSM)
        End If

        rs = New ADODB.Recordset
        rs.Open("SELECT SUM(Quantity) AS [SUM] FROM tbl_Learner_Enrolled WHERE LevelCD = 8 AND GenderCD = 2 AND NatEMIS = " & gEmisnumber & " AND CaptureCD = " & gcaptureCD & " AND DataYear = " & gYear.ToString, cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM").Value.ToString, SSF)
            FemaleTotals.Add(SSF)
        End If

        rs = New ADODB.Recordset
        rs.Open("SELECT SUM(Quantity) AS [SUM] FROM tbl_Learner_Enrolled WHERE LevelCD = 9 AND GenderCD = 1 AND NatEMIS = " & gEmisnumber & " AND CaptureCD = " & gcaptureCD & " AND DataYear = " & gYear.ToString, cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM").Value.ToString, OCM)
            MaleTotals.Add(OCM)
        End If

        rs = New ADODB.Recordset
        rs.Open("SELECT SUM(Quantity) AS [SUM] FROM tbl_Learner_Enrolled WHERE LevelCD = 9 AND GenderCD = 2 AND NatEMIS = " & gEmisnumber & " AND CaptureCD = " & gcaptureCD & " AND DataYear = " & gYear.ToString, cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM").Value.ToString, OCF)
            FemaleTotals.Add(OCF)
        End If

        rs = New ADODB.Recordset
        rs.Open("SELECT SUM(Quantity) AS [SUM] FROM tbl_Learner_Enrolled WHERE LevelCD = 10 AND GenderCD = 1 AND NatEMIS = " & gEmisnumber & " AND CaptureCD = " & gcaptureCD & " AND DataYear = " & gYear.ToString, cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM").Value.ToString, SDM)
            MaleTotals.Add(SDM)
        End If

        rs = New ADODB.Recordset
        ' Last query of the run; after it each list holds up to ten entries, index 0 for LevelCD 1
        ' through index 9 for LevelCD 10.
        rs.Open("SELECT SUM(Quantity) AS [SUM] FROM tbl_Learner_Enrolled WHERE LevelCD = 10 AND GenderCD = 2 AND NatEMIS = " & gEmisnumber & " AND CaptureCD = " & gcaptureCD & " AND DataYear = " & gYear.ToString, cn)

        If rs.EOF = False Then
            Short.TryParse(rs.Fields("SUM").Value.ToString, SDF)
            ' Nothing here closes the recordset or the connection, so the last recordset remains
            ' in rs after the method returns.
            FemaleTotals.Add(SDF)
        End If
    End Sub

End Module

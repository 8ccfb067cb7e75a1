' Copies the contents of an older Access database into a clean one, then tidies the clean copy.
' Two buttons pick the old (source) file into TextBox1 and the clean (target) file into TextBox2.
' A third button reads both paths and runs one Jet append query per table, each with the source as
' the open connection and the target named in an IN clause. It then sets a CONFIGURE field in the
' target and deletes blank SPR_PROIZV rows. Finally, after LoadDatabase, it walks kompy through
' DB7 to register filial/mesto/kabn values and fill empty name and address fields from other
' columns of the same row.
Imports ADODB
Public Class Form1
    Public DB1 As ADODB.Connection
    Public DB2 As ADODB.Connection


    ''' <summary>
    ''' Lets the user pick the old database file; its full path lands in TextBox1, which Button3
    ''' later uses as the data source for every copy query.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim filedlg As OpenFileDialog = New OpenFileDialog()
        filedlg.Title = "Выбор старой базы"
        ' GetParent of the executable path gives the folder that holds the program, so browsing
        ' starts beside the exe rather than in the last-used folder.
        filedlg.InitialDirectory = System.IO.Directory.GetParent(Application.ExecutablePath).ToString
        filedlg.Filter = "MS Access files (*.mdb)|*.mdb"
        filedlg.FilterIndex = 2
        ' With RestoreDirectory set, the dialog puts the process's current directory back when it
        ' closes, so relative paths used elsewhere are not moved by browsing.
        filedlg.RestoreDirectory = True
        If filedlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            ' Only an OK result updates the text box; a cancelled dialog leaves the previous path
            ' in place.
            TextBox1.Text = filedlg.FileName
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Same dialog as Button1, but the chosen file is the clean target database and goes into
    ''' TextBox2.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim filedlg As OpenFileDialog = New OpenFileDialog()
        filedlg.Title = "Выбор чистой базы"
        filedlg.InitialDirectory = System.IO.Directory.GetParent(Application.ExecutablePath).ToString
        filedlg.Filter = "MS Access files (*.mdb)|*.mdb"
        filedlg.FilterIndex = 2
        filedlg.RestoreDirectory = True
        If filedlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            ' Button3 reads this path raw for the target connection string and quote-escaped for
            ' the IN clauses of the copy queries.
            TextBox2.Text = filedlg.FileName
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Runs the conversion in three phases: append every listed table from the old file into the
    ''' clean one, adjust the clean file's CONFIGURE and SPR_PROIZV rows, then repair kompy rows and
    ''' reference entries through DB7. Both text boxes are expected to hold paths before this runs;
    ''' an empty or bad path makes the statements that use it fail and be passed over.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Me.Cursor = Cursors.WaitCursor

        ' From here on, any failing statement is passed over and the next one runs. This covers a
        ' table absent from the old file, a key clash in the target, or MoveFirst on an empty
        ' recordset. A failure in the copy, the stamp or the clean-up is shown at the end in place
        ' of the completion message.
        On Error Resume Next
        ' Reused for each kompy scan in the last phase; it is closed and set to Nothing after each
        ' loop so the next query starts fresh.
        Dim tmpRS As Recordset
        ' qryst holds the scan queries, while qrystr holds the copy, stamp and clean-up SQL and
        ' later the single-row reopen queries.
        Dim qryst As String
        Dim qrystr As String
        ' Object, so a NULL source field is moved as NULL instead of leaving the previous row's value.
        Dim ppr As Object
        Dim pname As Object
        ' gp is the target path as typed, gpsql the same path made safe to sit inside a quoted SQL
        ' literal, and gpr the connection string to the old file.
        Dim gp As String
        Dim gpsql As String
        Dim gpr As String
        ' One Connection and one Command serve every copy statement; each block below reopens,
        ' uses and closes the same objects.
        Dim dba As New Connection
        Dim cmd As New Command

        gp = TextBox2.Text
        ' Doubling single quotes keeps the path inside the quoted IN literal: C:\O'Brien\new.mdb
        ' becomes C:\O''Brien\new.mdb, which Jet reads back as the original path.
        gpsql = Replace(gp, "'", "''")
        ' All copy queries run on a connection to the old file, so the unqualified FROM table is
        ' read from the source and only the IN clause points at the target.
        gpr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & TextBox1.Text
        ' Jet's INSERT INTO table IN 'file' form writes into a table of another database file;
        ' SELECT * appends every row of the same-named source table to the rows the target already
        ' holds.
        qrystr = "INSERT INTO CONFIGURE IN '" & gpsql & "' SELECT * FROM CONFIGURE;"
        ' The connection is opened fresh for each table, so one failed statement does not leave it
        ' in a state that affects the next block.
        dba.Open(gpr)
        cmd.CommandText = qrystr
        ' ActiveConnection is assigned again after each reopen so the command always runs on the
        ' connection just opened.
        cmd.ActiveConnection = dba
        cmd.Execute()
        ' Closing after every table ends each statement's work on both files before the next table
        ' starts.
        dba.Close()
        ' Every block that follows repeats this open, execute, close cycle for one table name; the
        ' order of the blocks is the order in which tables are filled.
        qrystr = "INSERT INTO kompy IN '" & gpsql & "' SELECT * FROM kompy;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()
        qrystr = "INSERT INTO net_port IN '" & gpsql & "' SELECT * FROM net_port;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()
        qrystr = "INSERT INTO ActOS IN '" & gpsql & "' SELECT * FROM ActOS;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()
        qrystr = "INSERT INTO AKT_SP_OS3 IN '" & gpsql & "' SELECT * FROM AKT_SP_OS3;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()
        qrystr = "INSERT INTO dvig IN '" & gpsql & "' SELECT * FROM dvig;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()
        qrystr = "INSERT INTO garant_comp IN '" & gpsql & "' SELECT * FROM garant_comp;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()
        qrystr = "INSERT INTO Garantia_sis IN '" & gpsql & "' SELECT * FROM Garantia_sis;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()
        qrystr = "INSERT INTO OTD_O IN '" & gpsql & "' SELECT * FROM OTD_O;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        ' Each block stands alone: a table absent from either file only makes its own Execute
        ' fail, and the later tables are still copied.
        qrystr = "INSERT INTO PCI IN '" & gpsql & "' SELECT * FROM PCI;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO Sclad IN '" & gpsql & "' SELECT * FROM Sclad;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO Sheduler IN '" & gpsql & "' SELECT * FROM Sheduler;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO T_User IN '" & gpsql & "' SELECT * FROM T_User;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO tbl_bios IN '" & gpsql & "' SELECT * FROM tbl_bios;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO TrebOvanie IN '" & gpsql & "' SELECT * FROM TrebOvanie;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO CARTRIDG IN '" & gpsql & "' SELECT * FROM CARTRIDG;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO CARTRIDG_Z IN '" & gpsql & "' SELECT * FROM CARTRIDG_Z;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO T_Log IN '" & gpsql & "' SELECT * FROM T_Log;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO Update_Log IN '" & gpsql & "' SELECT * FROM Update_Log;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SES_Pass IN '" & gpsql & "' SELECT * FROM SES_Pass;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO T_Que IN '" & gpsql & "' SELECT * FROM T_Que;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO USER_COMP IN '" & gpsql & "' SELECT * FROM USER_COMP;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO ZAM_OTD IN '" & gpsql & "' SELECT * FROM ZAM_OTD;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO Zametki IN '" & gpsql & "' SELECT * FROM Zametki;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO Remont IN '" & gpsql & "' SELECT * FROM Remont;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO remonty_plus IN '" & gpsql & "' SELECT * FROM remonty_plus;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SOFT_INSTALL IN '" & gpsql & "' SELECT * FROM SOFT_INSTALL;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO CARTRIDG_D IN '" & gpsql & "' SELECT * FROM CARTRIDG_D;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        ' The SPR_ tables below are appended in the same way, so any rows the clean file already
        ' holds in them remain next to the copied ones.
        qrystr = "INSERT INTO SPR_Master IN '" & gpsql & "' SELECT * FROM SPR_Master;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_Uroven IN '" & gpsql & "' SELECT * FROM SPR_Uroven;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_USER IN '" & gpsql & "' SELECT * FROM SPR_USER;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO spr_vip IN '" & gpsql & "' SELECT * FROM spr_vip;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_PROIZV IN '" & gpsql & "' SELECT * FROM SPR_PROIZV;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_FILIAL IN '" & gpsql & "' SELECT * FROM SPR_FILIAL;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_MESTO IN '" & gpsql & "' SELECT * FROM SPR_MESTO;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_OTD_FILIAL IN '" & gpsql & "' SELECT * FROM SPR_OTD_FILIAL;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_KAB IN '" & gpsql & "' SELECT * FROM SPR_KAB;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO spr_tip_z IN '" & gpsql & "' SELECT * FROM spr_tip_z;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_ASISTEM IN '" & gpsql & "' SELECT * FROM SPR_ASISTEM;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO spr_cart IN '" & gpsql & "' SELECT * FROM spr_cart;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_OPTICAL IN '" & gpsql & "' SELECT * FROM SPR_OPTICAL;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_Complect IN '" & gpsql & "' SELECT * FROM SPR_Complect;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_CPU IN '" & gpsql & "' SELECT * FROM SPR_CPU;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_DEV_NET IN '" & gpsql & "' SELECT * FROM SPR_DEV_NET;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO spr_fax IN '" & gpsql & "' SELECT * FROM spr_fax;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_FDD IN '" & gpsql & "' SELECT * FROM SPR_FDD;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_FS IN '" & gpsql & "' SELECT * FROM SPR_FS;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_HDD IN '" & gpsql & "' SELECT * FROM SPR_HDD;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_IBP IN '" & gpsql & "' SELECT * FROM SPR_IBP;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_KEYBOARD IN '" & gpsql & "' SELECT * FROM SPR_KEYBOARD;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_KOPIR IN '" & gpsql & "' SELECT * FROM SPR_KOPIR;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_MB IN '" & gpsql & "' SELECT * FROM SPR_MB;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_MFU IN '" & gpsql & "' SELECT * FROM SPR_MFU;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_MODEM IN '" & gpsql & "' SELECT * FROM SPR_MODEM;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_MONITOR IN '" & gpsql & "' SELECT * FROM SPR_MONITOR;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_MOUSE IN '" & gpsql & "' SELECT * FROM SPR_MOUSE;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_NET IN '" & gpsql & "' SELECT * FROM SPR_NET;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_NET_DEV IN '" & gpsql & "' SELECT * FROM SPR_NET_DEV;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_OTV IN '" & gpsql & "' SELECT * FROM SPR_OTV;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_PCI IN '" & gpsql & "' SELECT * FROM SPR_PCI;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO spr_phone IN '" & gpsql & "' SELECT * FROM spr_phone;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO spr_photo IN '" & gpsql & "' SELECT * FROM spr_photo;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_Postav IN '" & gpsql & "' SELECT * FROM SPR_Postav;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_PRINTER IN '" & gpsql & "' SELECT * FROM SPR_PRINTER;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_RAM IN '" & gpsql & "' SELECT * FROM SPR_RAM;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_SCANER IN '" & gpsql & "' SELECT * FROM SPR_SCANER;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_SOUND IN '" & gpsql & "' SELECT * FROM SPR_SOUND;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_SVGA IN '" & gpsql & "' SELECT * FROM SPR_SVGA;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_TIP IN '" & gpsql & "' SELECT * FROM SPR_TIP;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_USB IN '" & gpsql & "' SELECT * FROM SPR_USB;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO spr_other IN '" & gpsql & "' SELECT * FROM spr_other;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_LIC IN '" & gpsql & "' SELECT * FROM SPR_LIC;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO spr_pdc IN '" & gpsql & "' SELECT * FROM spr_pdc;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_TIP_PO IN '" & gpsql & "' SELECT * FROM SPR_TIP_PO;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_BP IN '" & gpsql & "' SELECT * FROM SPR_BP;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_CASE IN '" & gpsql & "' SELECT * FROM SPR_CASE;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_CREADER IN '" & gpsql & "' SELECT * FROM SPR_CREADER;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO SPR_PO IN '" & gpsql & "' SELECT * FROM SPR_PO;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        qrystr = "INSERT INTO TBL_NET_MAG IN '" & gpsql & "' SELECT * FROM TBL_NET_MAG;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        ' TBL_PPR is the last table copied; after this block the connection is opened on the
        ' target file instead of the source.
        qrystr = "INSERT INTO TBL_PPR IN '" & gpsql & "' SELECT * FROM TBL_PPR;"
        dba.Open(gpr)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        ' Sets access to the fixed value on every CONFIGURE row that holds a different one; rows
        ' already holding it are left alone, and rows where access is Null do not satisfy <> and
        ' are not touched.
        qrystr = "Update CONFIGURE set access='1.7.3' where access<>'1.7.3'"
        ' The target path goes in unescaped here because it is part of a connection string, not a
        ' quoted SQL literal.
        dba.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & gp)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        ' Removes SPR_PROIZV rows whose PROIZV is an empty string; rows holding Null there are not
        ' matched by = '' and stay.
        qrystr = "Delete from SPR_PROIZV WHERE PROIZV=''"
        dba.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & gp)
        cmd.CommandText = qrystr
        cmd.ActiveConnection = dba
        cmd.Execute()
        dba.Close()

        ' The last failure above, if any; nothing clears Err in between.
        Dim copyerr As String = Err.Description

        ' Called after both target-side statements and before the kompy scans, whose recordsets
        ' are all opened on DB7; errors from here on are still passed over but come after copyerr
        ' was read.
        LoadDatabase()

        ' Only the three location columns are needed to register missing filial, mesto and kabn
        ' entries.
        qryst = "select filial, mesto, kabn from kompy"
        tmpRS = New Recordset
        ' Opened dynamic and optimistic, the same cursor and lock settings used for every
        ' recordset in this phase.
        tmpRS.Open(qryst, DB7, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        With tmpRS
            .MoveFirst()
            Do While Not .EOF()

                '-> Заполним СПРАВОЧНИК СПРАВОЧНИКОВ В БАЗЕ
                If Not RSExists("FILIAL", "FILIAL", .Fields("filial").Value) Then
                    ' Runs when RSExists finds no FILIAL entry for this row's filial, and it runs
                    ' before the mesto and kabn checks of the same row.
                    AddOnePar(.Fields("filial").Value, "FILIAL", "SPR_FILIAL")
                End If

                ' A Null mesto skips the department step for this row; the kabn check below runs
                ' whether or not it was skipped.
                If Not IsDBNull(.Fields("mesto").Value) Then
                    ' The department lookup is keyed by the filial and mesto pair, so the same
                    ' mesto name under two filials gives two entries.
                    If Not RSExistsDB(.Fields("filial").Value, .Fields("mesto").Value) Then
                        AddDepartment(.Fields("filial").Value, .Fields("mesto").Value)
                    End If
                End If

                If Not IsDBNull(.Fields("kabn").Value) Then
                    ' The office lookup takes filial, mesto and kabn together, so one kabn under
                    ' different departments counts as different offices.
                    If Not RSExistsDBO(.Fields("filial").Value, .Fields("mesto").Value, .Fields("kabn").Value) Then
                        AddOffice(.Fields("filial").Value, .Fields("mesto").Value, .Fields("kabn").Value)
                    End If
                End If
                ' Without MoveNext the loop would test the same row forever, since EOF only turns
                ' true once the cursor passes the last row.
                .MoveNext()
            Loop
        End With
        ' The recordset is closed and released before tmpRS is assigned the next query.
        tmpRS.Close()
        tmpRS = Nothing

        ' проверки на отсутствие профильных полей
        qryst = "select * from kompy where tiptehn='MONITOR'"
        ' Rows of type MONITOR with an empty net_name get monitor_name copied into both net_name
        ' and psevdonim.
        tmpRS = New Recordset
        tmpRS.Open(qryst, DB7, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim tmpRSup As Recordset

        With tmpRS
            .MoveFirst()
            Do While Not .EOF()
                ' Only rows whose net_name equals an empty string are changed; rows that already
                ' have a name are left as they are.
                If .Fields("net_name").Value = "" Then
                    pname = .Fields("monitor_name").Value
                    ' The row is reopened by its id, so for id 42 the query reads select * from
                    ' kompy where id=42 and returns just that row.
                    qrystr = "select * from kompy where id=" & .Fields("id").Value
                    tmpRSup = New Recordset
                    ' A newly opened recordset sits on its first row, so the field assignments
                    ' below land on the matching kompy row without a MoveFirst.
                    tmpRSup.Open(qrystr, DB7, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                    With tmpRSup
                        ' pname is an Object like ppr, so a Null monitor_name is written as Null
                        ' rather than as text.
                        .Fields("net_name").Value = pname
                        .Fields("psevdonim").Value = pname
                        ' Update writes both assignments to kompy in one step; the outer scan
                        ' filters only on tiptehn, so changing net_name does not drop the row from
                        ' the outer loop.
                        .Update()
                    End With
                    ' The per-row recordset is closed and cleared each time so that the next
                    ' matching row opens its own.
                    tmpRSup.Close()
                    tmpRSup = Nothing
                End If
                .MoveNext()
            Loop
        End With
        tmpRS.Close()
        tmpRS = Nothing

        ' Same repair for rows of type OT, this time taking the name from PRINTER_NAME_1.
        qryst = "select * from kompy where tiptehn='OT'"
        tmpRS = New Recordset
        tmpRS.Open(qryst, DB7, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        With tmpRS
            .MoveFirst()
            Do While Not .EOF()
                If .Fields("net_name").Value = "" Then
                    ' PRINTER_NAME_1 goes into both net_name and psevdonim of the reopened row,
                    ' just as monitor_name did above.
                    pname = .Fields("PRINTER_NAME_1").Value
                    qrystr = "select * from kompy where id=" & .Fields("id").Value
                    tmpRSup = New Recordset
                    tmpRSup.Open(qrystr, DB7, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                    With tmpRSup
                        .Fields("net_name").Value = pname
                        .Fields("psevdonim").Value = pname
                        .Update()
                    End With
                    tmpRSup.Close()
                    tmpRSup = Nothing
                End If
                .MoveNext()
            Loop
        End With
        tmpRS.Close()
        tmpRS = Nothing

        ' For rows of type NET, an empty NET_IP_1 is the trigger rather than an empty net_name.
        qryst = "select * from kompy where tiptehn='NET'"
        tmpRS = New Recordset
        tmpRS.Open(qryst, DB7, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        With tmpRS
            .MoveFirst()
            Do While Not .EOF()
                If .Fields("NET_IP_1").Value = "" Then
                    pname = .Fields("PRINTER_NAME_2").Value
                    ' Both values are read before the reopen; PRINTER_NAME_2 is written to
                    ' NET_IP_1 and PRINTER_PROIZV_2 to net_mac_1.
                    ppr = .Fields("PRINTER_PROIZV_2").Value
                    qrystr = "select * from kompy where id=" & .Fields("id").Value
                    tmpRSup = New Recordset
                    tmpRSup.Open(qrystr, DB7, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                    With tmpRSup
                        .Fields("NET_IP_1").Value = pname
                        .Fields("net_mac_1").Value = ppr
                        .Update()
                    End With
                    tmpRSup.Close()
                    tmpRSup = Nothing
                End If
                .MoveNext()
            Loop
        End With
        tmpRS.Close()
        tmpRS = Nothing


        ' The cursor is reset before the message box so the dialog is not shown under a wait
        ' cursor.
        Me.Cursor = Cursors.Default
        ' Success is only reported when every copy, the stamp and the clean-up ran.
        If copyerr <> "" Then
            MsgBox(copyerr, MsgBoxStyle.Critical)
        Else
            MsgBox("Конвертирование завершено", MsgBoxStyle.Information)
        End If
    End Sub
End Class

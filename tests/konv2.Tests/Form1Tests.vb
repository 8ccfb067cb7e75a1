''' <summary>
''' Runs konv2 as a person would, under Xvfb: the start, the two file-pick buttons and the Convert
''' button of Form1's default instance. Dialogs are answered by a timer that ticks in their modal loop.
''' </summary>
Public Class Form1Tests
    ''' <summary>
    ''' Each test-class instance makes its own folder under the temp path, named by a new Guid, so
    ''' the bases MakeBase writes never meet files from another instance.
    ''' </summary>
    Private ReadOnly Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName

    ''' <summary>
    ''' Starts a timer that waits for a window other than Form1, types fileName into its file-name
    ''' box when one is given, and presses its button captioned button. Gives the windows answered.
    ''' </summary>
    Private Shared Function Answer(ByVal button As String, Optional ByVal fileName As String = Nothing) As List(Of Form)
        ' The list is returned empty and fills only when a tick finds the dialog, so callers read
        ' it after the click that opened the modal dialog has returned.
        Dim answered As New List(Of Form)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               ' The timer ticks inside the modal loop of the dialog that the
                               ' caller's PerformClick opened, and the first open form that is not
                               ' a Form1 is taken as that dialog; until one exists, each tick
                               ' returns and tries again 100 ms later.
                               Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) Not TypeOf f Is konv2.Form1)
                               If dialog Is Nothing Then Return
                               ' Disposing at once stops further ticks, so one call answers
                               ' exactly one dialog and adds it to the list once.
                               t.Dispose()
                               answered.Add(dialog)
                               If fileName IsNot Nothing Then
                                   ' The file-name box is the one ComboBox whose exact type is
                                   ' ComboBox and whose style is DropDown; Single throws when none
                                   ' or several match, instead of typing into a guessed box.
                                   dialog.Controls.OfType(Of ComboBox)().Single(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                               End If
                               ' Single likewise needs exactly one button with that caption, such
                               ' as "Open", "Cancel" or "OK".
                               dialog.Controls.OfType(Of Button)().Single(Function(b) b.Text = button).PerformClick()
                           End Sub
        t.Start()
        Return answered
    End Function

    ''' <summary>
    ''' Runs the whole text with ExecuteNonQuery, which the tests use for schema.sql and for several
    ''' ;-separated INSERTs in one call.
    ''' </summary>
    Private Shared Sub Exec(ByVal base As String, ByVal sql As String)
        Using db As New SqliteConnection("Data Source=" & base)
            db.Open()
            Using cmd As New SqliteCommand(sql, db)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>The rows that sql gives, one a line, fields split by |, NULL as NULL.</summary>
    Private Shared Function Rows(ByVal base As String, ByVal sql As String) As String
        Dim lines As New List(Of String)
        Using db As New SqliteConnection("Data Source=" & base)
            db.Open()
            Using reader As SqliteDataReader = New SqliteCommand(sql, db).ExecuteReader()
                While reader.Read()
                    ' For example, a row of 'A', 'd1' and '101' gives "A|d1|101", and a DBNull
                    ' field gives NULL; no rows give an empty string.
                    lines.Add(String.Join("|", Enumerable.Range(0, reader.FieldCount).Select(Function(i) If(reader.IsDBNull(i), "NULL", reader.GetValue(i).ToString()))))
                End While
            End Using
        End Using
        Return String.Join(vbLf, lines)
    End Function

    Private Function MakeBase(ByVal name As String) As String
        Dim base As String = Path.Combine(Dir, name)
        ' schema.sql is read from the current directory, so old and new bases start with the same
        ' tables.
        Exec(base, File.ReadAllText("schema.sql"))
        Return base
    End Function

    ''' <summary>Runs Convert on the default instance with these paths, presses OK on its closing message and gives that message's text.</summary>
    Private Shared Function Convert(ByVal oldBase As String, ByVal newBase As String) As String
        ' The default instance is shared, so the paths and state one test leaves on it remain for
        ' the next test.
        Dim form As konv2.Form1 = konv2.My.Forms.Form1
        form.Show()
        form.TextBox1.Text = oldBase
        form.TextBox2.Text = newBase
        ' Answer must start before the click, because the closing message is modal and
        ' PerformClick returns only after OK closes it.
        Dim message As List(Of Form) = Answer("OK")
        form.Button3.PerformClick()
        ' The message text is read from the window's non-public msgbox_text field by reflection;
        ' Single fails the test unless exactly one window was answered.
        Return CStr(message.Single().GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(message.Single()))
    End Function

    <Fact>
    Public Sub StartOpensForm1WithItsPathBoxesAndConvertButton()
        ' Setting the default instance to Nothing makes the next use of My.Forms.Form1 build a new
        ' form.
        konv2.My.Forms.Form1 = Nothing ' a fresh default instance, as when the program starts
        ' Forms already open are recorded so the tick picks only the window the startup creates.
        Dim before As List(Of Form) = Application.OpenForms.Cast(Of Form)().ToList()
        Dim main As Form = Nothing
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               main = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) Not before.Contains(f))
                               If main Is Nothing Then Return
                               t.Dispose()
                               Dim form As konv2.Form1 = Assert.IsType(Of konv2.Form1)(main)
                               Assert.True(form.TextBox1.Visible AndAlso form.TextBox2.Visible AndAlso form.Button3.Visible)
                               main.Close()
                           End Sub
        t.Start()
        ' Run blocks until the main form closes, which the tick does after its checks, so the
        ' assertion below runs only then.
        konv2.My.Application.Run(New String() {})
        Assert.NotNull(main)
    End Sub

    <Fact>
    Public Sub FileButtonsPutThePickedFileInTheirBoxAndCancelKeepsIt()
        Dim form As konv2.Form1 = konv2.My.Forms.Form1
        form.Show()
        ' The same steps check Button1 with TextBox1 (old base) and Button2 with TextBox2 (new
        ' base).
        For Each pick In {New With {.Button = form.Button1, .Box = form.TextBox1}, New With {.Button = form.Button2, .Box = form.TextBox2}}
            Dim chosen As String = MakeBase(pick.Button.Name & ".mdb")
            Answer("Open", chosen)
            pick.Button.PerformClick()
            Assert.Equal(chosen, pick.Box.Text)
            ' Cancel after typing another name must leave the box as it was; Assert.Single proves
            ' the dialog did open.
            Dim cancelled As List(Of Form) = Answer("Cancel", Path.Combine(Dir, "other.mdb"))
            pick.Button.PerformClick()
            Assert.Single(cancelled)
            Assert.Equal(chosen, pick.Box.Text)
        Next
    End Sub

    <Fact>
    Public Sub ConvertCopiesStampsCleansAndFillsLookupsAndBlankFields()
        Dim oldBase As String = MakeBase("old.mdb")
        Dim newBase As String = MakeBase("new.mdb")
        Exec(oldBase, "INSERT INTO CONFIGURE VALUES ('1.6.2');" &
             "INSERT INTO SPR_PROIZV VALUES (''), (NULL), ('HP');" &
             "INSERT INTO SPR_CPU VALUES (1), (2); INSERT INTO TBL_PPR VALUES (7);" &
             "INSERT INTO SPR_FILIAL VALUES ('A'); INSERT INTO SPR_OTD_FILIAL VALUES ('A', 'd1');" &
             "INSERT INTO SPR_KAB VALUES ('A', 'd1', '101');" &
             "INSERT INTO kompy (id, tiptehn, filial, mesto, kabn, net_name, monitor_name, PRINTER_NAME_1, NET_IP_1, PRINTER_NAME_2, PRINTER_PROIZV_2) VALUES " &
             "(1, 'PC', 'A', 'd1', '101', 'pc1', NULL, NULL, NULL, NULL, NULL)," &
             "(2, 'PC', 'A', 'd1', '102', 'pc2', NULL, NULL, NULL, NULL, NULL)," &
             "(3, 'PC', 'A', 'd1', '102', 'pc3', NULL, NULL, NULL, NULL, NULL)," &
             "(4, 'PC', 'B', 'd2', NULL, 'pc4', NULL, NULL, NULL, NULL, NULL)," &
             "(5, 'PC', 'B', NULL, NULL, 'pc5', NULL, NULL, NULL, NULL, NULL)," &
             "(6, 'MONITOR', 'A', 'd1', '101', '', 'mon6', 'x', 'x', 'x', 'x')," &
             "(7, 'MONITOR', 'A', 'd1', '101', 'keep7', 'mon7', NULL, NULL, NULL, NULL)," &
             "(8, 'OT', 'A', 'd1', '101', '', 'x', 'prn8', 'x', 'x', 'x')," &
             "(9, 'OT', 'A', 'd1', '101', 'keep9', NULL, 'prn9', NULL, NULL, NULL)," &
             "(10, 'NET', 'A', 'd1', '101', 'net10', 'x', 'x', '', 'ip10', 'mac10')," &
             "(11, 'NET', 'A', 'd1', '101', 'net11', NULL, NULL, 'keep11', 'ip11', 'mac11')," &
             "(12, 'NET', 'A', 'd1', '101', 'net12', NULL, NULL, NULL, NULL, NULL);")

        Assert.Equal("Конвертирование завершено", Convert(oldBase, newBase))
        ' All 12 kompy rows are copied; CONFIGURE ends as 1.7.3 instead of the old 1.6.2.
        Assert.Equal("12", Rows(newBase, "SELECT COUNT(*) FROM kompy"))
        Assert.Equal("1" & vbLf & "2", Rows(newBase, "SELECT id FROM SPR_CPU ORDER BY id"))
        Assert.Equal("7", Rows(newBase, "SELECT id FROM TBL_PPR"))
        Assert.Equal("1.7.3", Rows(newBase, "SELECT access FROM CONFIGURE"))
        ' The empty-string PROIZV row is removed while the NULL row and 'HP' stay.
        Assert.Equal("NULL" & vbLf & "HP", Rows(newBase, "SELECT PROIZV FROM SPR_PROIZV ORDER BY PROIZV"))
        ' Branch B and department B|d2 come from kompy; row 5, with a NULL mesto, adds no
        ' department, and room 102 appears once though rows 2 and 3 both name it.
        Assert.Equal("A" & vbLf & "B", Rows(newBase, "SELECT FILIAL FROM SPR_FILIAL ORDER BY FILIAL"))
        Assert.Equal("A|d1" & vbLf & "B|d2", Rows(newBase, "SELECT FILIAL, MESTO FROM SPR_OTD_FILIAL ORDER BY FILIAL"))
        Assert.Equal("A|d1|101" & vbLf & "A|d1|102", Rows(newBase, "SELECT FILIAL, MESTO, KABN FROM SPR_KAB ORDER BY KABN"))
        ' Rows 6 and 8 had an empty net_name and take it, and psevdonim, from monitor_name or
        ' PRINTER_NAME_1, while rows 7 and 9 keep theirs; NET row 10 had an empty NET_IP_1 and
        ' takes ip10 and mac10 from PRINTER_NAME_2 and PRINTER_PROIZV_2, while row 11 keeps keep11
        ' and gets no mac.
        Assert.Equal(String.Join(vbLf, "6|mon6|mon6|x|NULL", "7|keep7|NULL|NULL|NULL", "8|prn8|prn8|x|NULL", "9|keep9|NULL|NULL|NULL",
                                 "10|net10|NULL|ip10|mac10", "11|net11|NULL|keep11|NULL", "12|net12|NULL|NULL|NULL"),
                     Rows(newBase, "SELECT id, net_name, psevdonim, NET_IP_1, net_mac_1 FROM kompy WHERE id > 5 ORDER BY id"))
    End Sub

    <Fact>
    Public Sub ConvertFromAnEmptyOrMissingOldBaseLeavesTheNewBaseEmptyAndSaysSo()
        ' A zero-byte old base and one that does not exist are both expected to end with a message
        ' other than the success text.
        File.WriteAllBytes(Path.Combine(Dir, "empty.mdb"), New Byte() {})
        For Each oldBase As String In {Path.Combine(Dir, "empty.mdb"), Path.Combine(Dir, "missing.mdb")}
            Dim newBase As String = MakeBase("new" & Path.GetFileName(oldBase))
            Assert.NotEqual("Конвертирование завершено", Convert(oldBase, newBase))
            ' Nothing may reach the new base: CONFIGURE, kompy and SPR_FILIAL all stay at zero
            ' rows.
            Assert.Equal("0|0|0", Rows(newBase, "SELECT (SELECT COUNT(*) FROM CONFIGURE), (SELECT COUNT(*) FROM kompy), (SELECT COUNT(*) FROM SPR_FILIAL)"))
        Next
        ' The attempt on the missing base must not have created that file.
        Assert.False(File.Exists(Path.Combine(Dir, "missing.mdb")))
    End Sub
End Class

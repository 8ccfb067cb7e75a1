''' <summary>
''' The connection to the new base that the steps after the copy work on, and the lookup helpers
''' that fill SPR_FILIAL, SPR_OTD_FILIAL and SPR_KAB.
''' </summary>
Module DBModule
    Public DB7 As ADODB.Connection

    ''' <summary>Opens DB7 on the new base named in the open form's "Новая база" box.</summary>
    Public Sub LoadDatabase()
        DB7 = New ADODB.Connection
        DB7.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Form1.TextBox2.Text)
    End Sub

    Private Function Run(ByVal sql As String, ByVal ParamArray values() As Object) As ADODB.Recordset
        Dim cmd As New ADODB.Command
        cmd.CommandText = sql
        cmd.ActiveConnection = DB7
        Return cmd.Execute(, values)
    End Function

    ''' <summary>Whether lookup table SPR_ + sTable holds sValue in column sField.</summary>
    Public Function RSExists(ByVal sTable As String, ByVal sField As String, ByVal sValue As Object) As Boolean
        Return Not Run("SELECT * FROM SPR_" & sTable & " WHERE " & sField & " = ?", sValue).EOF
    End Function

    Public Sub AddOnePar(ByVal sValue As Object, ByVal sField As String, ByVal sTable As String)
        Run("INSERT INTO " & sTable & " (" & sField & ") VALUES (?)", sValue)
    End Sub

    ''' <summary>Whether the department (branch and mesto) is in SPR_OTD_FILIAL.</summary>
    Public Function RSExistsDB(ByVal sFilial As Object, ByVal sMesto As Object) As Boolean
        Return Not Run("SELECT * FROM SPR_OTD_FILIAL WHERE FILIAL = ? AND MESTO = ?", sFilial, sMesto).EOF
    End Function

    Public Sub AddDepartment(ByVal sFilial As Object, ByVal sMesto As Object)
        Run("INSERT INTO SPR_OTD_FILIAL (FILIAL, MESTO) VALUES (?, ?)", sFilial, sMesto)
    End Sub

    ''' <summary>Whether the room (branch, mesto and kabn) is in SPR_KAB.</summary>
    Public Function RSExistsDBO(ByVal sFilial As Object, ByVal sMesto As Object, ByVal sKabn As Object) As Boolean
        Return Not Run("SELECT * FROM SPR_KAB WHERE FILIAL = ? AND MESTO = ? AND KABN = ?", sFilial, sMesto, sKabn).EOF
    End Function

    Public Sub AddOffice(ByVal sFilial As Object, ByVal sMesto As Object, ByVal sKabn As Object)
        Run("INSERT INTO SPR_KAB (FILIAL, MESTO, KABN) VALUES (?, ?, ?)", sFilial, sMesto, sKabn)
    End Sub
End Module

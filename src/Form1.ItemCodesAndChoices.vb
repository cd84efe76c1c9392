Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the SQL text passed in mupdate with every item field bound as a named parameter, so the
    ''' statement decides which parameters it actually uses. All values arrive as strings, Booleans
    ''' or Integers and are bound unchanged, except the company and store ids, which are turned into
    ''' NULL when empty.
    ''' </summary>
    Public Sub updatemaindet(ByVal mupdate As String, ByVal idfarz As String, ByVal idcompany1 As String, ByVal idcompany2 As String, ByVal idcompany3 As String, ByVal idstorin As String, ByVal idstorout As String, ByVal fmodel As String, ByVal fnumdim As String, ByVal fnum As String, ByVal fdep As String, ByVal fwid As String, ByVal fhig As String, ByVal fdarb As String, ByVal fprnum As String, ByVal fratpr_r1 As String, ByVal fratpr_r2 As String, ByVal fratpr_r3 As String, ByVal fratpr_r4 As String, ByVal fratpr_r5 As String, ByVal frat_gomhor As String, ByVal frat_mandob As String, ByVal fqunit1_max As String, ByVal fqunit1_min As String, ByVal fpr_byqu_s As Boolean, ByVal fservice As Boolean, ByVal fchkrased As Boolean, ByVal ftaxp As String, ByVal fexpdate As Boolean, ByVal fpr_spolicy As Integer, ByVal fpr_rpolicy As Integer, ByVal fcalcpr_rfromfirst As Boolean, ByVal fqu_tow As Boolean, ByVal fser As Boolean, ByVal fvis As Boolean, ByVal falarm_s As Boolean, ByVal ftxtalarm_s As String, ByVal falarm_w As Boolean, ByVal ftxtalarm_w As String, ByVal fpdis_w As String, ByVal fprcent_w As String, ByVal fefect_w As String, ByVal fpdis_s1 As String, ByVal fpdis_s2 As String, ByVal fpdis_s3 As String, ByVal fpdis_s4 As String, ByVal fpdis_s5 As String, ByVal fprcent_s As String, ByVal fefect_s As String, ByVal fpotherdis_w As String, ByVal fpotherdis_s As String, ByVal fnote As String, ByVal fshowpr_sd_s As Boolean, ByVal fshowpdis_s As Boolean, ByVal fshowpotherdis_s As Boolean, ByVal fshowpr_sd_w As Boolean, ByVal fshowpdis_w As Boolean, ByVal fshowpotherdis_w As Boolean, ByVal fshowtaxp As Boolean, ByVal fbounsforqu_s As Boolean, ByVal idbranch As String, ByVal iddet As String, ByVal idprogramitems As String)
        Try
            ' The connection and command are created and opened on the first call only and then
            ' shared by every later call. The parameter collection is built once here, so the same
            ' parameter objects and their values carry over from one call to the next. That is why
            ' each one is reassigned below on every call. A parameter added here also needs a
            ' matching assignment below.
            If IsNothing(cmdupdatemaindet) Then
                Connupdatemaindet = New SqlClient.SqlConnection(conectstr)
                Connupdatemaindet.Open()
                cmdupdatemaindet = Connupdatemaindet.CreateCommand
                ' The timeout is in seconds, so a statement may run up to five minutes before it
                ' fails into the Catch below.
                cmdupdatemaindet.CommandTimeout = 300
                cmdupdatemaindet.Parameters.Add("@idprogramitems", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@iddet", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@idcompany1", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@idcompany2", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@idcompany3", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@idstorin", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@idstorout", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fmodel", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fnumdim", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fnum", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fdep", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fwid", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fhig", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fdarb", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fprnum", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fratpr_r1", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fratpr_r2", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fratpr_r3", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fratpr_r4", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fratpr_r5", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@frat_gomhor", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@frat_mandob", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fqunit1_max", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fqunit1_min", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fservice", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fchkrased", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fexpdate", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fcalcpr_rfromfirst", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fqu_tow", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fvis", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fser", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@ftaxp", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fpr_spolicy", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fpr_rpolicy", SqlDbType.Int)
                cmdupdatemaindet.Parameters.Add("@falarm_s", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@falarm_w", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@ftxtalarm_s", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@ftxtalarm_w", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fpdis_w", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fprcent_w", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fefect_w", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fpdis_s1", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fpdis_s2", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fpdis_s3", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fpdis_s4", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fpdis_s5", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fprcent_s", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fefect_s", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fpotherdis_w", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fpotherdis_s", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fnote", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fpr_byqu_s", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fshowpr_sd_s", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fshowpdis_s", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fshowpotherdis_s", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fshowpr_sd_w", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fshowpdis_w", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fshowpotherdis_w", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fshowtaxp", SqlDbType.VarChar)
                cmdupdatemaindet.Parameters.Add("@fbounsforqu_s", SqlDbType.VarChar)

            End If
            ' The text is replaced on every call, so one cached command can run any statement that
            ' refers to these parameter names.
            cmdupdatemaindet.CommandText = mupdate

            cmdupdatemaindet.Parameters("@idprogramitems").Value = idprogramitems
            cmdupdatemaindet.Parameters("@iddet").Value = iddet
            ' For the three company ids and the two store ids, an empty string is stored as NULL
            ' rather than as empty text. For example, idcompany1 = "" writes NULL, while "7"
            ' writes "7". Every other string field is sent as given, so empty strings reach the
            ' database as they are.
            If idcompany1 <> "" Then
                cmdupdatemaindet.Parameters("@idcompany1").Value = idcompany1
            Else
                cmdupdatemaindet.Parameters("@idcompany1").Value = DBNull.Value
            End If
            If idcompany2 <> "" Then
                cmdupdatemaindet.Parameters("@idcompany2").Value = idcompany2
            Else
                cmdupdatemaindet.Parameters("@idcompany2").Value = DBNull.Value
            End If
            If idcompany3 <> "" Then
                cmdupdatemaindet.Parameters("@idcompany3").Value = idcompany3
            Else
                cmdupdatemaindet.Parameters("@idcompany3").Value = DBNull.Value
            End If
            If idstorin <> "" Then
                cmdupdatemaindet.Parameters("@idstorin").Value = idstorin
            Else
                cmdupdatemaindet.Parameters("@idstorin").Value = DBNull.Value
            End If
            If idstorout <> "" Then
                cmdupdatemaindet.Parameters("@idstorout").Value = idstorout
            Else
                cmdupdatemaindet.Parameters("@idstorout").Value = DBNull.Value
            End If
            cmdupdatemaindet.Parameters("@fmodel").Value = fmodel
            cmdupdatemaindet.Parameters("@fnumdim").Value = fnumdim
            cmdupdatemaindet.Parameters("@fnum").Value = fnum
            cmdupdatemaindet.Parameters("@fdep").Value = fdep
            cmdupdatemaindet.Parameters("@fwid").Value = fwid
            cmdupdatemaindet.Parameters("@fhig").Value = fhig
            cmdupdatemaindet.Parameters("@fdarb").Value = fdarb
            cmdupdatemaindet.Parameters("@fprnum").Value = fprnum
            cmdupdatemaindet.Parameters("@fratpr_r1").Value = fratpr_r1
            cmdupdatemaindet.Parameters("@fratpr_r2").Value = fratpr_r2
            cmdupdatemaindet.Parameters("@fratpr_r3").Value = fratpr_r3
            cmdupdatemaindet.Parameters("@fratpr_r4").Value = fratpr_r4
            cmdupdatemaindet.Parameters("@fratpr_r5").Value = fratpr_r5
            cmdupdatemaindet.Parameters("@frat_gomhor").Value = frat_gomhor
            cmdupdatemaindet.Parameters("@frat_mandob").Value = frat_mandob
            cmdupdatemaindet.Parameters("@fqunit1_max").Value = fqunit1_max
            cmdupdatemaindet.Parameters("@fqunit1_min").Value = fqunit1_min
            cmdupdatemaindet.Parameters("@fservice").Value = fservice
            cmdupdatemaindet.Parameters("@fchkrased").Value = fchkrased
            cmdupdatemaindet.Parameters("@fexpdate").Value = fexpdate
            cmdupdatemaindet.Parameters("@fcalcpr_rfromfirst").Value = fcalcpr_rfromfirst
            cmdupdatemaindet.Parameters("@fqu_tow").Value = fqu_tow
            cmdupdatemaindet.Parameters("@fvis").Value = fvis
            cmdupdatemaindet.Parameters("@fser").Value = fser
            cmdupdatemaindet.Parameters("@ftaxp").Value = ftaxp
            cmdupdatemaindet.Parameters("@fpr_spolicy").Value = fpr_spolicy
            cmdupdatemaindet.Parameters("@fpr_rpolicy").Value = fpr_rpolicy
            cmdupdatemaindet.Parameters("@falarm_s").Value = falarm_s
            cmdupdatemaindet.Parameters("@falarm_w").Value = falarm_w
            cmdupdatemaindet.Parameters("@ftxtalarm_s").Value = ftxtalarm_s
            cmdupdatemaindet.Parameters("@ftxtalarm_w").Value = ftxtalarm_w
            cmdupdatemaindet.Parameters("@fpdis_w").Value = fpdis_w
            cmdupdatemaindet.Parameters("@fprcent_w").Value = fprcent_w
            cmdupdatemaindet.Parameters("@fefect_w").Value = fefect_w
            cmdupdatemaindet.Parameters("@fpdis_s1").Value = fpdis_s1
            cmdupdatemaindet.Parameters("@fpdis_s2").Value = fpdis_s2
            cmdupdatemaindet.Parameters("@fpdis_s3").Value = fpdis_s3
            cmdupdatemaindet.Parameters("@fpdis_s4").Value = fpdis_s4
            cmdupdatemaindet.Parameters("@fpdis_s5").Value = fpdis_s5
            cmdupdatemaindet.Parameters("@fprcent_s").Value = fprcent_s
            cmdupdatemaindet.Parameters("@fefect_s").Value = fefect_s
            cmdupdatemaindet.Parameters("@fpotherdis_w").Value = fpotherdis_w
            cmdupdatemaindet.Parameters("@fpotherdis_s").Value = fpotherdis_s
            cmdupdatemaindet.Parameters("@fnote").Value = fnote
            cmdupdatemaindet.Parameters("@fpr_byqu_s").Value = fpr_byqu_s
            cmdupdatemaindet.Parameters("@fshowpr_sd_s").Value = fshowpr_sd_s
            cmdupdatemaindet.Parameters("@fshowpdis_s").Value = fshowpdis_s
            cmdupdatemaindet.Parameters("@fshowpotherdis_s").Value = fshowpotherdis_s
            cmdupdatemaindet.Parameters("@fshowpr_sd_w").Value = fshowpr_sd_w
            cmdupdatemaindet.Parameters("@fshowpdis_w").Value = fshowpdis_w
            cmdupdatemaindet.Parameters("@fshowpotherdis_w").Value = fshowpotherdis_w
            cmdupdatemaindet.Parameters("@fshowtaxp").Value = fshowtaxp
            cmdupdatemaindet.Parameters("@fbounsforqu_s").Value = fbounsforqu_s
            ' The affected-row count is discarded, so a statement that matches no row completes
            ' the same way as one that updates a row.
            cmdupdatemaindet.ExecuteNonQuery()
        Catch er As Exception
            ' Failures are logged under the tag "opt_updatemaindet" with the full exception text
            ' and then shown to the user. Nothing is rethrown and no value is returned, so the
            ' caller carries on either way.
            savrerr("opt_updatemaindet", er.ToString)
            MsgBox(er.Message & " " & er.Source)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the first row of table mtab whose column mfld equals mdatafld and returns its iddet
    ''' through middet. For "fcodeunit" lookups it also returns idunit and fcodeunit through midunit
    ''' and mcodeunit. savecodes calls this with mshowmsg False.
    ''' </summary>
    Public Sub Getcodes(ByVal mtab As String, ByVal mfld As String, ByVal mdatafld As String, ByVal mshowmsg As Boolean, ByRef middet As String, ByRef midunit As String, ByRef mcodetype As String, ByRef mcodeunit As String)
        Dim Msqlseek As String
        Dim cndt As String
        ' Only the compared value goes through the @mdatafld parameter. The table and column names
        ' are spliced into the SQL text as given.
        cndt = " where " & mfld & "=" & "@mdatafld"
        ' With mfld = "fnote" there is no where clause, so the lookup returns the first row of the
        ' whole table no matter what mdatafld holds.
        If mfld = "fnote" Then cndt = ""
        Msqlseek = "Select * from " & mtab & cndt
        ' The outputs are cleared before the query, so a miss or a caught exception leaves them
        ' all empty. Callers treat middet <> "" as "found".
        middet = ""
        midunit = ""
        mcodetype = ""
        mcodeunit = ""
        Try
            ' This uses the same lazy, shared command pattern as updatemaindet. The connection
            ' stays open across calls, and the one parameter is reassigned on each call.
            If IsNothing(cmdGetcodes) Then
                ConnGetcodes = New SqlClient.SqlConnection(conectstr)
                ConnGetcodes.Open()
                cmdGetcodes = ConnGetcodes.CreateCommand
                cmdGetcodes.CommandTimeout = 300
                cmdGetcodes.Parameters.Add("@mdatafld", SqlDbType.VarChar)
            End If
            cmdGetcodes.CommandText = Msqlseek
            cmdGetcodes.Parameters("@mdatafld").Value = mdatafld
            Dim RdGetcodes As SqlClient.SqlDataReader = cmdGetcodes.ExecuteReader()
            ' Only the first row is read. When several rows match, the rest are ignored, and the
            ' query has no order by, so which row comes first is up to the server.
            If RdGetcodes.HasRows Then
                RdGetcodes.Read()
                middet = RdGetcodes("iddet").ToString
                ' idunit and fcodeunit are read only when the search column is fcodeunit, which is
                ' the extracode lookup made by savecodes. Every other lookup reads only iddet and
                ' leaves those two outputs empty.
                If mfld = "fcodeunit" Then
                    midunit = RdGetcodes("idunit").ToString
                    mcodeunit = RdGetcodes("fcodeunit").ToString
                End If
            End If

            ' The reader must be closed before this shared command's connection can run another
            ' reader on the next call.
            RdGetcodes.Close()
        Catch er As Exception
            savrerr("getcodes", er.ToString)
            MsgBox(er.Message & " " & er.Source)
        End Try
    End Sub

    ''' <summary>
    ''' Adds mcode as a new extracode row for iddet and idunit, but only if mcode is not already an
    ''' item's iddet, an existing fcodeunit in extracode, or an item's fmodel. Returns True only
    ''' when the insert succeeds. It returns False when the code is already taken or the insert
    ''' throws.
    ''' </summary>
    Public Function savecodes(ByVal iddet As String, ByVal idunit As String, ByVal idextracode As String, ByVal mcode As String) As Boolean
        savecodes = False
        Dim mtb As String = ""
        Dim mfld As String = ""
        Dim middet As String = ""
        Dim midunit As String = ""
        Dim mcodetype As String = ""
        Dim mcodeunit As String = ""
        ' The three checks run in order, and the first hit returns False at once. For example, if
        ' mcode is "1005" and maindet has iddet 1005, the first pass sets middet to "1005". The
        ' function then exits before extracode or fmodel are searched.
        For i As Integer = 1 To 3
            If i = 1 Then
                mtb = "maindet"
                mfld = "iddet"
            End If
            If i = 2 Then
                mtb = "extracode"
                mfld = "fcodeunit"
            End If
            If i = 3 Then
                mtb = "maindet"
                mfld = "fmodel"
            End If
            Call Getcodes(mtb, mfld, mcode, False, middet, midunit, mcodetype, mcodeunit)
            ' Getcodes catches its own errors and leaves middet empty, so a lookup that fails
            ' counts the same as "not found" and the loop moves on to the insert.
            If middet <> "" Then
                Exit Function
            End If
        Next

        ' The cached connection and command are created outside the Try. An error while opening
        ' them therefore propagates to the caller instead of being logged here.
        If IsNothing(cmdsavecodes) Then
            Connsavecodes = New SqlClient.SqlConnection(conectstr)
            Connsavecodes.Open()
            cmdsavecodes = Connsavecodes.CreateCommand
            cmdsavecodes.CommandTimeout = 300
            cmdsavecodes.Parameters.Add("@middet", SqlDbType.VarChar)
            cmdsavecodes.Parameters.Add("@idunit", SqlDbType.VarChar)
            cmdsavecodes.Parameters.Add("@idextracode", SqlDbType.VarChar)
            cmdsavecodes.Parameters.Add("@fcodeunit", SqlDbType.VarChar)

        End If
        Dim msql As String
        msql = "INSERT INTO extracode (iddet, idunit,idextracode,fcodeunit) Values(@middet,@idunit,@idextracode,@fcodeunit)"
        ' @middet takes the iddet argument, not the lookup result. By this point every lookup has
        ' come back empty.
        cmdsavecodes.Parameters("@middet").Value = iddet
        cmdsavecodes.Parameters("@idunit").Value = idunit
        cmdsavecodes.Parameters("@idextracode").Value = idextracode
        cmdsavecodes.Parameters("@fcodeunit").Value = mcode
        cmdsavecodes.CommandText = msql
        Try
            cmdsavecodes.ExecuteNonQuery()
            savecodes = True
        Catch er As Exception
            savrerr("savecodes", er.ToString)
            MsgBox(er.Message & " " & er.Source)
        End Try
    End Function

    ''' <summary>
    ''' Runs sql and copies the first mflds columns of each row into string columns named fld1 to
    ''' fldN, up to fld11. It then binds that table to cb with fld1 as the ValueMember. The query
    ''' must return at least mflds columns, or the indexer throws and the error is caught below.
    ''' </summary>
    Public Sub Combofill2(sql As String, cb As ComboBox, autoselectfirst As Integer, mflds As Integer)
        Try
            Using cn As New SqlClient.SqlConnection(conectstr)

                ' The combo is unbound before the rebuild. If the query returns no rows, it stays
                ' unbound and empty rather than keeping its old list.
                cb.DataSource = Nothing
                cb.ValueMember = Nothing
                Dim Dt As New DataTable
                Dt.Clear()
                ' The column count follows mflds, capped at 11. For example, mflds = 2 creates
                ' fld1 and fld2, filled from reader columns 0 and 1. mflds = 0 creates no columns,
                ' and each row is then added empty.
                If mflds >= 1 Then Dt.Columns.Add(New DataColumn("fld1", GetType(String)))
                If mflds >= 2 Then Dt.Columns.Add(New DataColumn("fld2", GetType(String)))
                If mflds >= 3 Then Dt.Columns.Add(New DataColumn("fld3", GetType(String)))
                If mflds >= 4 Then Dt.Columns.Add(New DataColumn("fld4", GetType(String)))
                If mflds >= 5 Then Dt.Columns.Add(New DataColumn("fld5", GetType(String)))
                If mflds >= 6 Then Dt.Columns.Add(New DataColumn("fld6", GetType(String)))
                If mflds >= 7 Then Dt.Columns.Add(New DataColumn("fld7", GetType(String)))
                If mflds >= 8 Then Dt.Columns.Add(New DataColumn("fld8", GetType(String)))
                If mflds >= 9 Then Dt.Columns.Add(New DataColumn("fld9", GetType(String)))
                If mflds >= 10 Then Dt.Columns.Add(New DataColumn("fld10", GetType(String)))
                If mflds >= 11 Then Dt.Columns.Add(New DataColumn("fld11", GetType(String)))
                Dim R As DataRow
                Dim cmd As New SqlClient.SqlCommand(sql, cn)
                ' The connection is opened only after the table is shaped, and the Using block
                ' disposes it when the method leaves, whether or not an error occurred.
                If cn.State <> ConnectionState.Open Then cn.Open()

                cmd.CommandTimeout = 300
                Dim readcombo As SqlClient.SqlDataReader = cmd.ExecuteReader()
                ' The table is bound only when at least one row came back, so an empty result
                ' leaves cb with no DataSource and nothing selected.
                If readcombo.HasRows Then
                    While readcombo.Read
                        R = Dt.NewRow
                        If mflds >= 1 Then R(0) = readcombo(0)
                        If mflds >= 2 Then R(1) = readcombo(1)
                        If mflds >= 3 Then R(2) = readcombo(2)
                        If mflds >= 4 Then R(3) = readcombo(3)
                        If mflds >= 5 Then R(4) = readcombo(4)
                        If mflds >= 6 Then R(5) = readcombo(5)
                        If mflds >= 7 Then R(6) = readcombo(6)
                        If mflds >= 8 Then R(7) = readcombo(7)
                        If mflds >= 9 Then R(8) = readcombo(8)
                        If mflds >= 10 Then R(9) = readcombo(9)
                        If mflds >= 11 Then R(10) = readcombo(10)

                        Dt.Rows.Add(R)

                    End While

                    ' Binding and setting SelectedIndex can raise the combo's SelectedIndexChanged
                    ' event. That is how the handlers below cascade from one combo to the next.
                    cb.DataSource = Dt
                    cb.ValueMember = "fld1"
                    ' A value of -1 leaves the combo blank with no selection. Any other value
                    ' selects the first row, which fires that combo's selection handler.
                    If autoselectfirst = -1 Then
                        cb.Text = ""
                        cb.SelectedIndex = -1
                    Else
                        cb.SelectedIndex = 0
                    End If
                End If
                readcombo.Close()
            End Using
        Catch er As Exception
            ' Unlike the other methods, this one shows the full exception text first and only then
            ' logs it under "combofill".
            MsgBox(er.ToString)
            savrerr("combofill", er.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Program-item selection drives the seek filters. It stores the selected item's id and refills
    ''' the branch and currency combos for it. Selecting the first branch then triggers
    ''' cmbbranchseek_SelectedIndexChanged in turn.
    ''' </summary>
    Private Sub cmbprogramitemsseek_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbprogramitemsseek.SelectedIndexChanged
        ' Both ids are cleared first, so when the selection drops to -1 they stay empty and no
        ' dependent combo is refilled.
        idprogramitemsseek.Text = ""
        idbranchseek.Text = ""
        If cmbprogramitemsseek.SelectedIndex <> -1 Then
            ' SelectedItem is the bound DataRowView, so index 1 is the second column, fld2. This
            ' needs the combo to have been filled with at least two fields.
            idprogramitemsseek.Text = cmbprogramitemsseek.SelectedItem(1)

            ' The id is appended after " and ", so gmysqlbranch must already end inside a where
            ' clause. Passing autoselect 0 selects the first branch, which immediately fills the
            ' store combo and sets the user through the branch handler.
            Combofill2(gmysqlbranch & " and idprogramitems=" & idprogramitemsseek.Text, cmbbranchseek, 0, 2)
            ' Currencies are loaded with five columns, fld1 to fld5, filtered by the same
            ' program-item id.
            Combofill2(gmysqlcurrancy & " and idprogramitems=" & idprogramitemsseek.Text, Cmbcurrancyseek, 0, 5)

        End If
    End Sub

    ''' <summary>
    ''' Branch selection loads the stores for the chosen branch and program item, then picks a user
    ''' for that branch.
    ''' </summary>
    Private Sub cmbbranchseek_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbbranchseek.SelectedIndexChanged
        If cmbbranchseek.SelectedIndex <> -1 Then
            ' The branch id is taken from the second column of the selected row, like the
            ' program-item id above. The store query and the user lookup both use it unquoted.
            idbranchseek.Text = cmbbranchseek.SelectedItem(1)
            ' Stores are restricted to both the branch and the program item and sorted by idstor.
            ' The first store is auto-selected.
            Combofill2(gmysqlstor & " and idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text & " order by idstor ", cmbstorseek, 0, 2)

            ' The first iduser found in sec for this branch and program item is read back through
            ' mseekrowdata. With no order by, which user counts as first is up to the server.
            Call seekdatarows("select top 1 iduser from sec where idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text, 1)
            ' When no row comes back, or the iduser is NULL, Giduser keeps whatever value it held
            ' before.
            If Not IsNothing(mseekrowdata) Then
                If Not IsDBNull(mseekrowdata(0)) Then
                    Giduser = mseekrowdata(0)
                End If
                ' mseekrowdata is reset after use, so a later check of it does not pick up this
                ' lookup's row.
                mseekrowdata = Nothing
            End If

        End If
    End Sub

End Class

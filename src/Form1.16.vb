Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Imports persons from Sheet1, whose columns are those of enum_person in that order. The group
    ''' and kind named on a row are found or added in this branch and activity (an empty one takes
    ''' the first group or the customer kind), the representative is the person of that name, and a
    ''' person already there by name is not added again.
    ''' </summary>
    Private Sub Btnperson_Click(sender As Object, e As EventArgs) Handles Btnperson.Click
        If idprogramitemsseek.Text = "" Then
            MsgBox("اختار النشاط")
            cmbprogramitemsseek.Focus()
            Exit Sub
        End If
        If idbranchseek.Text = "" Then
            MsgBox("اختار الفرع")
            cmbbranchseek.Focus()
            Exit Sub
        End If
        Dim trycount As Integer = 0
        Dim mexcelpers As String = ""
        Dim mexcelgroups As String = ""
        Dim OpenFileDialog1 As New OpenFileDialog()
        Try
            seekdatarows(gmysqlkindperson & " where fkindperson='عميل' and idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text, 2)
            If Not IsNothing(mseekrowdata) Then
                If Not IsDBNull(mseekrowdata(1)) Then
                    mexcelpers = mseekrowdata(1)
                End If
                mseekrowdata = Nothing
            End If
            seekdatarows(gmysqlgroupperson & " where idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text & " order by idgroupperson ", 2)
            If Not IsNothing(mseekrowdata) Then
                If Not IsDBNull(mseekrowdata(1)) Then
                    mexcelgroups = mseekrowdata(1)
                End If
                mseekrowdata = Nothing
            End If
            If Giduser = "" Then
                MsgBox("قم باضافة مستخدم جديد من الخيارات لهذا الفرع")
                Exit Sub
            End If
            If mexcelgroups = "" Then
                MsgBox("قم باضافة مجموعة جديدة للاشخاص لهذا الفرع")
                Exit Sub
            End If
            If mexcelpers = "" Then
                MsgBox("قم باضافة تصنيف جديد للاشخاص باسم عميل وكذلك مورد لهذا الفرع")
                Exit Sub
            End If
            With OpenFileDialog1
                .Filter = "Excel files(*.xls)|*.xls|files(*.xlsx)|*.xlsx|All files (*.*)|*.*"
                .FilterIndex = 1
                .Title = "Import data from Excel file"
            End With
            If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Dim filepath1 As String = OpenFileDialog1.FileName
                While True
                    Dim ocn As OleDbConnection
                    If Path.GetExtension(filepath1).ToUpper = ".XLS" And trycount = 0 Then
                        ocn = New OleDbConnection("provider=Microsoft.Jet.OLEDB.4.0;data source='" & filepath1 & "';Extended Properties='Excel 8.0; HDR=Yes; IMEX=1'")
                    Else
                        ocn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;data source='" & filepath1 & "';Extended Properties='Excel 12.0; HDR=Yes; IMEX=1'")
                    End If
                    Dim oda As New OleDbDataAdapter("select * from [Sheet1$] where 1=0 ", ocn)
                    oda.TableMappings.Add("Table", "Test")
                    Dim dsxcel As New DataTable()
                    Try
                        oda.Fill(dsxcel)
                    Catch ex As Exception
                        ' An .xls file that Jet cannot open is read once more through ACE.
                        If InStr(ex.ToString, "Failure creating file") > 0 And trycount = 0 Then
                            trycount = 1
                            Continue While
                        End If
                        Throw
                    End Try
                    ' The columns are checked by position against the names of enum_person.
                    Dim ff1 As Boolean = True
                    For Each mcol As enum_person In [Enum].GetValues(GetType(enum_person))
                        If dsxcel.Columns.Count <= mcol OrElse LCase(dsxcel.Columns(mcol).ColumnName) <> LCase(mcol.ToString) Then ff1 = False
                    Next
                    If ff1 = False Then
                        MsgBox("اعمدة جدول الاكسل غير مطابقة مع النماذج القياسى")
                        Exit Sub
                    End If
                    oda = New OleDbDataAdapter("select * from [Sheet1$]", ocn)
                    oda.TableMappings.Add("Table", "Test")
                    Dim ds As New DataSet()
                    oda.Fill(ds)
                    Using conn As New SqlConnection(conectstr)
                        conn.Open()
                        Dim command As SqlCommand = conn.CreateCommand()
                        command.CommandTimeout = 300
                        command.CommandText = "Select idperson from person where fperson=@fperson and idbranch=@idbranch and idprogramitems=@idprogramitems"
                        command.Parameters.AddWithValue("@idbranch", idbranchseek.Text)
                        command.Parameters.AddWithValue("@idprogramitems", idprogramitemsseek.Text)
                        command.Parameters.Add("@fperson", SqlDbType.NVarChar)
                        For Each r As DataRow In ds.Tables(0).Rows
                            Dim mcell = Function(mcol As enum_person) If(IsDBNull(r(mcol)), "", Trim(r(mcol).ToString))
                            Dim mperson As String = mcell(enum_person.fperson)
                            If mperson = "" Then Continue For
                            command.Parameters("@fperson").Value = mperson
                            If Not IsNothing(command.ExecuteScalar()) Then Continue For
                            Dim midgroup As String = mexcelgroups
                            If mcell(enum_person.fgroupperson) <> "" Then
                                savenew("groupperson", "fgroupperson", mcell(enum_person.fgroupperson), "idbranch", idbranchseek.Text, "", "", True, "idprogramitems", idprogramitemsseek.Text, "idgroupperson", midgroup)
                            End If
                            Dim midkind As String = mexcelpers
                            If mcell(enum_person.fkindperson) <> "" Then
                                savenew("kindperson", "fkindperson", mcell(enum_person.fkindperson), "idbranch", idbranchseek.Text, "", "", True, "idprogramitems", idprogramitemsseek.Text, "idkindperson", midkind)
                            End If
                            Dim midmandob As String = ""
                            If mcell(enum_person.fmandob) <> "" Then
                                command.Parameters("@fperson").Value = mcell(enum_person.fmandob)
                                midmandob = Convert.ToString(command.ExecuteScalar())
                            End If
                            Gidpersonnew = addeditperson(txtmsg, Me, midgroup, midmandob, mcell(enum_person.fcodeperson), "", "", "", "", "", "", midkind, "", mperson,
                                "", mcell(enum_person.fgov), mcell(enum_person.fcity), mcell(enum_person.fadres), mcell(enum_person.ftel1), mcell(enum_person.ftel2), mcell(enum_person.ftel3), mcell(enum_person.ftel4), mcell(enum_person.femail), "", 0,
                                False, False, False, False, False, False, False, mcell(enum_person.fnote), Val(mcell(enum_person.fpr_rlist)), 0,
                                "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "",
                                False, "", "", "", False, "", False, "", "", "", "", Nothing,
                                CLng(idbranchseek.Text), CLng(idprogramitemsseek.Text), mcell(enum_person.ftaxcard), mcell(enum_person.ftaxnofile), mcell(enum_person.finsuranceno), "")
                            If Not IsNumeric(Gidpersonnew) Then
                                MsgBox("لم يسجل " & mperson)
                            End If
                        Next
                    End Using
                    MsgBox("تمت العملية بنجاح")
                    Exit While
                End While
            End If
        Catch ex As Exception
            savrerr("Btnperson", ex.ToString)
            MessageBox.Show(ex.ToString)
        End Try
    End Sub
End Class

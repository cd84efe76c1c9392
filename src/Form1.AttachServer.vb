' Attaches a database file to a SQL Server instance, addressed as the text in txtserver, a
' backslash, then Gserverinstant. It first tries to move the instance's sa password to
' Gserverinstantpass. One sa connection then runs four steps in order: look the file up, attach it
' only if it was not found, then set the database to multi-user and then online. It stores the
' resulting connection string in conectstr, optionally re-attaches a datachang database from
' Gcurdir and sets conectstrfrom. The shared flag chklast decides whether btnserverok and txtalah
' are shown at the end.
Imports System.IO
Imports System.Data.SqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub chkattachserver()
        ' Mid takes the first two characters of the startup path, so a network path such as
        ' \\host\share\app yields "\\" and the routine does nothing.
        If Mid(Application.StartupPath, 1, 2) = "\\" Then
            Exit Sub
        End If

        ' Work starts only when both fields are filled; otherwise focus moves to the first empty
        ' one, server before file.
        If txtserver.Text = "" Then
            txtserver.Focus()
        ElseIf txtfile.Text = "" Then
            txtfile.Focus()
        Else
            ' These buttons are hidden before any server work; only btnserverok is shown again
            ' here, and only on success.
            btnserverok.Visible = False
            btnrun.Visible = False
            btncreate.Visible = False

            ' Becomes 1 when the file is found already attached or the attach runs, and is reset
            ' to 0 by any error in the attach section.
            Dim chklast As Integer = 0

            If Mid(Application.StartupPath, 1, 2) <> "\\" Then

                ' Each of the three blocks logs in as sa with a different starting password and
                ' calls sp_password; a failed login throws and is silently ignored. The order
                ' matters: an instance on the first password is moved to the second here, and the
                ' third block then moves it to Gserverinstantpass.
                Try

                    Using cn2 As New SqlConnection("server=" & txtserver.Text & "\" & Gserverinstant & ";User ID=sa;Password=SA_PASSWORD_PLACEHOLDER_1" & ";Connect Timeout=120")
                        cn2.Open()
                        Using cmd2 As New SqlCommand("sp_password SA_PASSWORD_PLACEHOLDER_1,SA_PASSWORD_PLACEHOLDER_2,'sa'", cn2)
                            cmd2.CommandType = CommandType.Text

                            cmd2.ExecuteScalar()

                        End Using

                    End Using
                Catch ex As Exception

                End Try

                ' Covers an instance whose sa password is the third value and moves it straight to
                ' Gserverinstantpass.
                Try

                    Using cn23 As New SqlConnection("server=" & txtserver.Text & "\" & Gserverinstant & ";User ID=sa;Password=SA_PASSWORD_PLACEHOLDER_3" & ";Connect Timeout=120")
                        cn23.Open()
                        Using cmd23 As New SqlCommand("sp_password SA_PASSWORD_PLACEHOLDER_3,@newpass,'sa'", cn23)
                            cmd23.CommandType = CommandType.Text
                            cmd23.Parameters.AddWithValue("@newpass", Gserverinstantpass)

                            cmd23.ExecuteScalar()

                        End Using

                    End Using
                Catch ex As Exception

                End Try

                ' Must run after the first block so that a password that block just set is carried
                ' on to Gserverinstantpass.
                Try

                    Using cn22 As New SqlConnection("server=" & txtserver.Text & "\" & Gserverinstant & ";User ID=sa;Password=SA_PASSWORD_PLACEHOLDER_2" & ";Connect Timeout=120")
                        cn22.Open()
                        Using cmd22 As New SqlCommand("sp_password SA_PASSWORD_PLACEHOLDER_2,@newpass,'sa'", cn22)
                            cmd22.CommandType = CommandType.Text
                            cmd22.Parameters.AddWithValue("@newpass", Gserverinstantpass)

                            cmd22.ExecuteScalar()

                        End Using

                    End Using
                Catch ex As Exception

                End Try
            End If

            Try

                ' Every later step depends on sa now having Gserverinstantpass; a failed login
                ' here drops to the Catch at the end.
                Using cn As New SqlConnection("server=" & txtserver.Text & "\" & Gserverinstant & ";User ID=sa;Password=" & Gserverinstantpass & ";Connect Timeout=120")

                    cn.Open()

                    Dim strsql As String = ""

                    ' Step 1 looks the file up, step 2 attaches it, step 3 sets multi-user and
                    ' step 4 sets online; each pass builds one command on the shared connection
                    ' cn.
                    For index As Integer = 1 To 4
                        If index = 1 Then
                            ' Both sides are lowercased, so a txtfile value of C:\Data\Shop.MDF
                            ' matches a stored c:\data\shop.mdf.
                            strsql = "SELECT  db.name ,  Physical_Name FROM sys.master_files mf INNER JOIN     sys.databases db ON db.database_id = mf.database_id " & vbTab & "where lower(Physical_Name) = @file"
                        End If
                        If index = 2 Then
                            strsql = "sp_attach_db @dbname,@filename1,@filename2"
                        End If
                        If index = 3 Then
                            ' ALTER DATABASE cannot take the name as a parameter, so any ] in the
                            ' name is doubled to keep it inside the brackets.
                            strsql = "ALTER DATABASE [" & Replace(cmbdata.Text, "]", "]]") & "] SET MULTI_USER"
                        End If
                        If index = 4 Then
                            strsql = "ALTER DATABASE [" & Replace(cmbdata.Text, "]", "]]") & "] SET ONLINE ;"
                        End If
                        Using cmd As New SqlCommand(strsql, cn)

                            cmd.CommandType = CommandType.Text
                            If index = 1 Then
                                cmd.Parameters.AddWithValue("@file", LCase(txtfile.Text))
                            End If
                            If index = 2 Then
                                cmd.Parameters.AddWithValue("@dbname", cmbdata.Text)
                                cmd.Parameters.AddWithValue("@filename1", txtfile.Text)
                                ' The log path is derived from the data path: c:\data\shop.mdf
                                ' becomes c:\data\shop_log.ldf, lowercased.
                                cmd.Parameters.AddWithValue("@filename2", Replace(LCase(txtfile.Text), ".mdf", "") & "_log.ldf")
                            End If
                            If index = 1 Then

                                Dim dr1 As SqlDataReader
                                dr1 = cmd.ExecuteReader()
                                ' When the file is already attached, both boxes take the server's
                                ' name and path, so steps 3 and 4 and conectstr use that name, and
                                ' chklast = 1 skips the attach.
                                If dr1.HasRows Then
                                    dr1.Read()
                                    cmbdata.Text = dr1(0).ToString()
                                    txtfile.Text = dr1(1).ToString()
                                    chklast = 1
                                End If
                                dr1.Close()
                            Else

                                ' Attaches only when step 1 found no row.
                                If chklast = 0 And index = 2 Then
                                    cmd.ExecuteScalar()
                                    chklast = 1
                                End If

                                ' Steps 3 and 4 run whether or not the attach ran, so an existing
                                ' database left single-user or offline is opened again.
                                If index > 2 Then
                                    cmd.ExecuteScalar()
                                End If

                            End If

                        End Using
                        If Mid(Application.StartupPath, 1, 2) = "\\" Then Exit For

                    Next

                    ' Built from cmbdata after the loop, so it holds the name found by the lookup
                    ' if one was found.
                    conectstr = "server=" & txtserver.Text & "\" & Gserverinstant & ";database=" & cmbdata.Text & ";User ID=sa;Password=" & Gserverinstantpass & ";Connect Timeout=120"

                    ' When datachang.mdf exists in Gcurdir, any current datachang attachment is
                    ' detached and the database is re-attached from that folder.
                    If (File.Exists(Gcurdir & "\datachang.mdf")) = True Then
                        Using cn2 As New SqlConnection("server=" & txtserver.Text & "\" & Gserverinstant & ";User ID=sa;Password=" & Gserverinstantpass & ";Connect Timeout=120")
                            Dim cmd As SqlCommand
                            cn2.Open()

                            cmd = cn2.CreateCommand
                            ' Detach and attach can outlast the default timeout, so this command
                            ' allows 300 seconds.
                            cmd.CommandTimeout = 300
                            cmd.CommandType = CommandType.Text
                            cmd.Connection = cn2

                            ' The batch detaches datachang only if a row for that name exists, so
                            ' the attach below does not fail on an existing database.
                            strsql = vbCrLf & vbCrLf & "USE [master]" & vbCrLf & "BEGIN" & vbCrLf & "IF EXISTS (" & vbCrLf & "SELECT  db.name ,  Physical_Name FROM sys.master_files mf INNER JOIN     sys.databases db ON db.database_id = mf.database_id " & vbTab & "where lower(db.name) = 'datachang'" & vbCrLf & ")" & vbCrLf & "BEGIN" & vbCrLf & "    EXEC master.dbo.sp_detach_db @dbname = N'datachang'" & vbCrLf & vbTab & vbCrLf & "END" & vbCrLf & "End" & vbCrLf & vbCrLf & vbCrLf

                            cmd.CommandText = strsql
                            cmd.ExecuteNonQuery()

                            strsql = "sp_attach_db 'datachang',@filename1,@filename2"
                            cmd.CommandText = strsql
                            ' The parameters are added only after the detach batch has run, so
                            ' that batch executes without any parameters.
                            cmd.Parameters.AddWithValue("@filename1", Gcurdir & "\datachang.mdf")
                            cmd.Parameters.AddWithValue("@filename2", Gcurdir & "\datachang_log.ldf")
                            cmd.ExecuteScalar()

                            conectstrfrom = "server=" & txtserver.Text & "\" & Gserverinstant & ";database=datachang;User ID=sa;Password=" & Gserverinstantpass & ";Connect Timeout=120"
                        End Using

                    End If

                    cn.Close()

                End Using


            Catch ex As Exception
                ' Any failure leaves btnserverok hidden. The error text is passed to savrerr with
                ' "attach" and is also shown in a message box.
                chklast = 0
                savrerr("attach", ex.ToString)
                MsgBox(ex.ToString)
            End Try

            If chklast = 1 Then
                btnserverok.Visible = True
                txtalah.Visible = True
            End If

        End If

    End Sub

End Class

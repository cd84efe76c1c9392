' Holds form handlers and helper routines that run maintenance SQL against the database reached
' through the shared connection string conectstr. One handler copies soft deletion from osol rows
' to three dependent tables for a chosen branch and activity. Another runs cer1 and then cer2 to
' set up transparent data encryption, and the second step relies on the certificate the first one
' creates. Further routines clear employee columns when certain tables exist, and insert an
' expdate row with an explicit identity value. Each routine opens its own connection and reports
' its outcome through message boxes.
Imports System.Data.SqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Both id text boxes must be filled before any update runs. If one is empty, the handler
        ' stops and puts focus on the matching combo box.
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
        Using conn As New SqlConnection(conectstr)
            conn.Open()
            Dim cmd As SqlCommand = conn.CreateCommand
            cmd.CommandTimeout = 300
            cmd.Connection = conn
            Dim strsql As String
            ' One command runs three updates. Each osol row of this branch and activity that is
            ' marked deleted passes its deleting user and date to the matching rows in osolcurdep,
            ' osololdrenew and osolsadr, joined on idosol, idbranch and idprogramitems.
            strsql = "update osolcurdep set deleted=1, iduserdeleted=osol.iduserdeleted, datedeleted=osol.datedeleted
from 
osol
left join osolcurdep on osol.idosol=osolcurdep.idosol and osol.idbranch=osolcurdep.idbranch and osol.idprogramitems=osolcurdep.idprogramitems 
where osol.idbranch=@idbranch and osol.idprogramitems=@idprogramitems AND osol.deleted=1

update osololdrenew set deleted=1, iduserdeleted=osol.iduserdeleted, datedeleted=osol.datedeleted
from 
osol
left join osololdrenew on osol.idosol=osololdrenew.idosol and osol.idbranch=osololdrenew.idbranch and osol.idprogramitems=osololdrenew.idprogramitems 
where osol.idbranch=@idbranch and osol.idprogramitems=@idprogramitems AND osol.deleted=1

update osolsadr set deleted=1, iduserdeleted=osol.iduserdeleted, datedeleted=osol.datedeleted
from 
osol
left join osolsadr on osol.idosol=osolsadr.idosol and osol.idbranch=osolsadr.idbranch and osol.idprogramitems=osolsadr.idprogramitems 
where osol.idbranch=@idbranch and osol.idprogramitems=@idprogramitems AND osol.deleted=1
"
            cmd.Parameters.AddWithValue("@idprogramitems", idprogramitemsseek.Text)
            cmd.Parameters.AddWithValue("@idbranch", idbranchseek.Text)
            cmd.CommandText = strsql
            cmd.ExecuteNonQuery()
            MsgBox("ok")
        End Using

    End Sub
    Sub shift_sarf_null()
        Dim conn As SqlConnection = New SqlConnection(conectstr)
        conn.Open()
        Dim cmd As SqlCommand = conn.CreateCommand
        cmd.CommandTimeout = 300
        cmd.Connection = conn
        ' A second connection carries the reader because the first connection cannot run the
        ' update commands while a reader is open on it.
        Dim consqlcolf As SqlConnection
        consqlcolf = New SqlConnection(conectstr)
        ' Returns one row for each of the two names that exists as a user table (type U), tagged
        ' in fld. The loop then clears idsarf only if personempsarf exists, and idshift only if
        ' shiftdays exists.
        Dim cmdsqlcolf As SqlCommand = New SqlCommand("SELECT 'personempsarf' as fld , * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[personempsarf]') AND type in (N'U')
union all SELECT 'shiftdays',* FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[shiftdays]') AND type in (N'U') ", consqlcolf)
        Try
            cmdsqlcolf.CommandTimeout = 120
            consqlcolf.Open()
            Dim rdsqlcolf As SqlDataReader
            rdsqlcolf = cmdsqlcolf.ExecuteReader
            If rdsqlcolf.HasRows Then
                Do While rdsqlcolf.Read
                    If rdsqlcolf("fld").ToString = "personempsarf" Then
                        ' Clears idsarf on every personemp row, since the update has no filter.
                        cmd.CommandText = "update personemp set idsarf=null"
                        cmd.ExecuteNonQuery()
                    End If
                    If rdsqlcolf("fld").ToString = "shiftdays" Then
                        cmd.CommandText = "update personemp set  idshift=null"
                        cmd.ExecuteNonQuery()
                    End If
                Loop
            End If
            rdsqlcolf.Close()
            consqlcolf.Close()
            consqlcolf.Dispose()
            conn.Close()
        Catch ex As Exception
            consqlcolf.Close()
            conn.Close()
            MsgBox(ex.Message & " " & ex.Source)

        End Try
    End Sub
    Private Sub lblshowstor_Click(sender As Object, e As EventArgs) Handles lblshowstor.Click
        lblshowstor.Visible = False
    End Sub
    Sub saveexpdate(ByVal midexpdate As String, ByVal mfexpdate As String)
        ' If any statement fails, execution continues and the method returns without telling the
        ' caller.
        On Error Resume Next
        Dim conn As New SqlConnection(conectstr)
        conn.Open()
        Dim cmd As SqlCommand = conn.CreateCommand
        cmd.CommandTimeout = 120
        cmd.Connection = conn
        ' IDENTITY_INSERT is on only around the insert, so the caller's idexpdate is stored as
        ' given rather than generated.
        cmd.CommandText = "
SET IDENTITY_INSERT dbo.expdate off
SET IDENTITY_INSERT dbo.expdate on
INSERT INTO expdate (idexpdate,fexpdate) values (@idexpdate,@fexpdate)
SET IDENTITY_INSERT dbo.expdate off"
        cmd.Parameters.AddWithValue("@idexpdate", midexpdate)
        cmd.Parameters.AddWithValue("@fexpdate", mfexpdate)
        cmd.ExecuteNonQuery()
        conn.Close()
    End Sub


    Private Sub btncert_Click(sender As Object, e As EventArgs) Handles btncert.Click
        ' cer2 needs TDE_Certificate from cer1. Each routine catches its own errors, so cer2 still
        ' runs if cer1 fails.
        cer1()
        cer2()
    End Sub

    Sub cer1()
        Try

            Using conn As SqlConnection = New SqlConnection(conectstr)
                conn.Open()
                Dim cmd As SqlCommand = conn.CreateCommand
                cmd.CommandTimeout = 300
                cmd.Connection = conn
                Dim strsql As String

                ' The statements run in master, where the server certificate used for database
                ' encryption is created along with the master key that protects it.
                strsql = "USE master;
CREATE MASTER KEY ENCRYPTION BY PASSWORD = 'YOUR_MASTER_KEY_PASSWORD';
CREATE CERTIFICATE TDE_Certificate WITH SUBJECT='Certificate for TDE';"
                cmd.CommandText = strsql
                cmd.ExecuteNonQuery()
                MsgBox("CREATE  MASTER KEY+CERTIFICATE")
            End Using


        Catch ex As Exception
            MsgBox(ex.ToString)

        End Try
    End Sub
    Sub cer2()
        Try

            Using conn As SqlConnection = New SqlConnection(conectstr)
                conn.Open()
                Dim cmd As SqlCommand = conn.CreateCommand
                cmd.CommandTimeout = 300
                cmd.Connection = conn
                Dim strsql As String

                ' @cmbdata is a text placeholder that is replaced below, not a SQL parameter,
                ' because USE and ALTER DATABASE cannot take a parameter for the database name.
                strsql = "USE [@cmbdata];
CREATE DATABASE ENCRYPTION KEY WITH ALGORITHM = AES_256 ENCRYPTION BY SERVER CERTIFICATE TDE_Certificate;  
ALTER DATABASE [@cmbdata] SET ENCRYPTION ON;"
                ' Doubling each ] keeps the chosen name inside the brackets. For example, a]b
                ' becomes [a]]b].
                strsql = strsql.Replace("@cmbdata", cmbdata.Text.Replace("]", "]]"))
                cmd.CommandText = strsql
                cmd.ExecuteNonQuery()
                MsgBox("CREATE DATABASE ENCRYPTION")
            End Using


        Catch ex As Exception
            MsgBox(ex.ToString)

        End Try
    End Sub


End Class

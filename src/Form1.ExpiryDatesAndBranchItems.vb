' Two click handlers run maintenance SQL against the database picked in cmbdata, over the
' connection string conectstr. The first rebuilds expdate in a fixed order: it detaches it from
' maindet, counts each row's use, points all movements of a date at one row, deletes the unused
' rows, and then makes expiry dates unique. The second fills maindetbranch with every detail item
' of the chosen activity for the chosen branch, skipping pairs already stored. Each statement
' starts with USE on the bracketed name, with ] doubled so the name cannot close its brackets.
Imports System.Data.SqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub btnspical_Click(sender As System.Object, e As System.EventArgs) Handles btnspical.Click
        ' With On Error Resume Next, a failing statement is skipped and the later ones still run,
        ' so "ok" appears even when a step failed, for example on a second run after iddet is
        ' already gone.
        On Error Resume Next
        Dim cnx As New SqlConnection(conectstr)
        cnx.Open()
        Dim cmd As SqlCommand = cnx.CreateCommand
        cmd.CommandTimeout = 300
        cmd.Connection = cnx
        Dim str As String = ""
        ' The foreign key and the index on iddet must be dropped before the column itself can be
        ' dropped.
        str = "USE [" + cmbdata.Text.Replace("]", "]]") + "];   
ALTER TABLE dbo.expdate DROP CONSTRAINT  FK_expdate_maindet
DROP INDEX dbo.expdate.IX_da_exp 
ALTER TABLE dbo.expdate DROP COLUMN iddet
"
        cmd.CommandText = str
        cmd.ExecuteNonQuery()

        ' Adding the column is its own command, because SQL Server compiles a whole batch first
        ' and an UPDATE naming countexp would fail if it sat in the same batch as the ADD.
        str = "USE [" + cmbdata.Text.Replace("]", "]]") + "];
        ALTER TABLE dbo.expdate ADD [countexp] [BIGINT] NULL CONSTRAINT [DF_expdate_countexp]  DEFAULT ((0))
        "
        cmd.CommandText = str
        cmd.ExecuteNonQuery()
        ' Sums fquntity per idexpdate over all seven movement tables; for example, 5 in gard and 3
        ' in ward for one idexpdate give countexp 8. Rows used by no movement are not joined, so
        ' they keep whatever the new column holds.
        str = "USE [" + cmbdata.Text.Replace("]", "]]") + "];
        UPDATE dbo.expdate	SET dbo.expdate.countexp =xexpdate.idcount
        FROM
            (SELECT sum(xall.fquntity) AS idcount,xall.idexpdate FROM 
            (
        	SELECT fquntity,idexpdate FROM gard
        	UNION ALL SELECT fquntity,idexpdate FROM ward
        	UNION ALL SELECT fquntity,idexpdate FROM sadr
        	UNION ALL SELECT fquntity,idexpdate FROM dbo.return_w
        	UNION ALL SELECT fquntity,idexpdate FROM dbo.return_s
        	UNION ALL SELECT fquntity,idexpdate FROM dbo.sarf_w
        	UNION ALL SELECT fquntity,idexpdate FROM dbo.sarf_s
        	)
           xall
           GROUP BY xall.idexpdate
        )xexpdate
        INNER JOIN dbo.expdate ON     dbo.expdate.idexpdate = xexpdate.idexpdate
"
        cmd.CommandText = str
        cmd.ExecuteNonQuery()

        ' Every movement row of a date moves to the one expdate row kept for that date, the one with
        ' the largest countexp; the delete below then removes the others.
        str = "USE [" + cmbdata.Text.Replace("]", "]]") + "];UPDATE dbo.ward	Set dbo.ward.idexpdate =xexpdate.idkept
        FROM
            (SELECT idexpdate,(SELECT TOP 1 k.idexpdate FROM dbo.expdate k WHERE k.fexpdate=dbo.expdate.fexpdate ORDER BY k.countexp DESC,k.idexpdate) AS idkept FROM dbo.expdate)xexpdate
        INNER JOIN dbo.ward ON     dbo.ward.idexpdate = xexpdate.idexpdate
        
        UPDATE dbo.sadr	SET dbo.sadr.idexpdate =xexpdate.idkept
        FROM
            (SELECT idexpdate,(SELECT TOP 1 k.idexpdate FROM dbo.expdate k WHERE k.fexpdate=dbo.expdate.fexpdate ORDER BY k.countexp DESC,k.idexpdate) AS idkept FROM dbo.expdate)xexpdate
        INNER JOIN dbo.sadr ON     dbo.sadr.idexpdate = xexpdate.idexpdate
        
        
        UPDATE dbo.gard	SET dbo.gard.idexpdate =xexpdate.idkept
        FROM
            (SELECT idexpdate,(SELECT TOP 1 k.idexpdate FROM dbo.expdate k WHERE k.fexpdate=dbo.expdate.fexpdate ORDER BY k.countexp DESC,k.idexpdate) AS idkept FROM dbo.expdate)xexpdate
        INNER JOIN dbo.gard ON     dbo.gard.idexpdate = xexpdate.idexpdate
        
        UPDATE dbo.return_s	SET dbo.return_s.idexpdate =xexpdate.idkept
        FROM
            (SELECT idexpdate,(SELECT TOP 1 k.idexpdate FROM dbo.expdate k WHERE k.fexpdate=dbo.expdate.fexpdate ORDER BY k.countexp DESC,k.idexpdate) AS idkept FROM dbo.expdate)xexpdate
        INNER JOIN dbo.return_s ON     dbo.return_s.idexpdate = xexpdate.idexpdate
        
        UPDATE dbo.return_w	SET dbo.return_w.idexpdate =xexpdate.idkept
        FROM
            (SELECT idexpdate,(SELECT TOP 1 k.idexpdate FROM dbo.expdate k WHERE k.fexpdate=dbo.expdate.fexpdate ORDER BY k.countexp DESC,k.idexpdate) AS idkept FROM dbo.expdate)xexpdate
        INNER JOIN dbo.return_w ON     dbo.return_w.idexpdate = xexpdate.idexpdate
        
        UPDATE dbo.sarf_s	SET dbo.sarf_s.idexpdate =xexpdate.idkept
        FROM
            (SELECT idexpdate,(SELECT TOP 1 k.idexpdate FROM dbo.expdate k WHERE k.fexpdate=dbo.expdate.fexpdate ORDER BY k.countexp DESC,k.idexpdate) AS idkept FROM dbo.expdate)xexpdate
        INNER JOIN dbo.sarf_s ON     dbo.sarf_s.idexpdate = xexpdate.idexpdate
        
        UPDATE dbo.sarf_w	SET dbo.sarf_w.idexpdate =xexpdate.idkept
        FROM
            (SELECT idexpdate,(SELECT TOP 1 k.idexpdate FROM dbo.expdate k WHERE k.fexpdate=dbo.expdate.fexpdate ORDER BY k.countexp DESC,k.idexpdate) AS idkept FROM dbo.expdate)xexpdate
        INNER JOIN dbo.sarf_w ON     dbo.sarf_w.idexpdate = xexpdate.idexpdate
        "

        ' Example: rows 4 and 9 share one fexpdate and both have countexp 10, so the tie falls to
        ' the lower id, row 4 is kept, and every movement pointing at 9 now points at 4. The kept
        ' id is worked out again in each UPDATE from expdate, which this batch does not change, so
        ' all seven tables get the same choice.
        cmd.CommandText = str
        cmd.ExecuteNonQuery()


        ' Deletes expdate rows that no movement table references. After the repointing above,
        ' these are the merged-away duplicates plus any date that was never used.
        str = "USE [" + cmbdata.Text.Replace("]", "]]") + "];
        DELETE c FROM dbo.expdate c 
        WHERE NOT EXISTS
        (SELECT * from
        (SELECT * FROM 
            (
        	SELECT idexpdate FROM gard
        	UNION ALL SELECT idexpdate FROM ward
        	UNION ALL SELECT idexpdate FROM sadr
        	UNION ALL SELECT idexpdate FROM dbo.return_w
        	UNION ALL SELECT idexpdate FROM dbo.return_s
        	UNION ALL SELECT idexpdate FROM dbo.sarf_w
        	UNION ALL SELECT idexpdate FROM dbo.sarf_s
        	)
           xall
           GROUP BY xall.idexpdate
        )p
         WHERE  p.idexpdate = c.idexpdate
         )
        "

        cmd.CommandText = str
        cmd.ExecuteNonQuery()

        ' Unique on fexpdate, so it is made once the rows of one date are merged.
        str = "USE [" + cmbdata.Text.Replace("]", "]]") + "];
CREATE UNIQUE NONCLUSTERED INDEX [NonClusteredIndex-20200415-002249] ON [dbo].[expdate]
(
	[fexpdate] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON)
"
        ' If two rows still share a fexpdate, the CREATE fails, and because errors are resumed the
        ' method still ends with "ok".
        cmd.CommandText = str
        cmd.ExecuteNonQuery()

        cnx.Close()
        MsgBox("ok")
    End Sub
    Private Sub txtmsg_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtmsg.TextChanged

    End Sub

    Private Sub btnupdatemaindetbranch_Click(sender As System.Object, e As System.EventArgs) Handles btnupdatemaindetbranch.Click
        ' The hidden id boxes are filled when the matching combo is chosen, so an empty id means
        ' nothing is selected, and focus goes back to that combo.
        If idprogramitemsseek.Text = "" Then
            MsgBox("اختار النشاط")
            cmbprogramitemsseek.Focus()
        ElseIf idbranchseek.Text = "" Then
            MsgBox("اختار الفرع")
            cmbbranchseek.Focus()
        Else
            ' Using closes the connection even when an exception leaves the block.
            Using sqlConnection1 As New SqlConnection(conectstr)

                sqlConnection1.Open()
                Dim cmdtamyiz As SqlCommand = sqlConnection1.CreateCommand
                cmdtamyiz.CommandTimeout = 300
                cmdtamyiz.Connection = sqlConnection1
                ' The detail item is reached through the join chain from maindet up to kind.
                ' Because the WHERE tests kind.idprogramitems, any row whose chain breaks gives
                ' NULL and is dropped, so the left joins act as inner joins here. The
                ' existing-pair test compares text keys, for example ids 3, 7 and 15 give
                ' '3-7-15'.
                Dim str As String = "USE [" + cmbdata.Text.Replace("]", "]]") + "];   
INSERT INTO maindetbranch (
idprogramitems,idbranch,iddet) 
select @idprogramitems,@idbranch,iddet FROM maindet
left join mainfarz on mainfarz.idfarz=maindet.idfarz
left join mainsize on mainsize.idsize=mainfarz.idsize
left join maincolor on maincolor.idcolor=mainsize.idcolor
left join main on main.idname=maincolor.idname
Left join kind on kind.idkind=main.idkind 
where kind.idprogramitems=@idprogramitems and CAST(@idprogramitems AS VARCHAR(100))+'-'+CAST(@idbranch AS VARCHAR(100))+'-'+CAST(iddet AS VARCHAR(100))  NOT IN (SELECT CAST(idprogramitems AS VARCHAR(100))+'-'+CAST(idbranch AS VARCHAR(100))+'-'+CAST(iddet AS VARCHAR(100)) FROM maindetbranch)"
                ' The ids go in as text from the hidden boxes, so SQL Server converts them
                ' wherever they meet numeric columns, and the CASTs turn them back into text for
                ' the key.
                cmdtamyiz.Parameters.AddWithValue("@idprogramitems", idprogramitemsseek.Text)
                cmdtamyiz.Parameters.AddWithValue("@idbranch", idbranchseek.Text)

                cmdtamyiz.CommandText = str
                cmdtamyiz.ExecuteNonQuery()
                MsgBox("تمت " + btnupdatemaindetbranch.Text)
            End Using
        End If
    End Sub

    Private Sub Form1_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        ' When the form first appears, focus goes to txtalah.
        txtalah.Focus()
    End Sub
End Class

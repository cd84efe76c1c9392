Imports System.Data.SqlClient

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Runs every repair and copy step in a fixed order against the target database. Nearly every
    ''' insert skips rows that already exist, so running it again only adds what is still missing.
    ''' The updates that copy from the reference database overwrite local values on every run. No
    ''' transaction wraps the steps, so each statement commits on its own. A failure partway leaves
    ''' every earlier step applied and skips the rest.
    ''' </summary>
    Private Sub btnrun_Click(sender As Object, e As EventArgs) Handles btnrun.Click

        ' The reference connection string is empty when the reference database file was not found.
        ' Nothing runs in that case, so no partial copy can happen.
        If conectstrfrom = "" Then
            ' Only this message runs in this branch. No connection is opened, so the Finally
            ' further down, which closes cnn, cnn2 and cnnfrom, belongs only to the Else branch
            ' where those three connections exist.
            MsgBox("file datachang.mdf not found")
        Else

            ' strqry holds the text of one batch at a time. Each step assigns its whole batch and
            ' then copies it into CommandText. The USE batches further down write CommandText
            ' directly and leave strqry as it was.
            Dim strqry As String = ""
            ' This is the main connection for the set-based statements. After the first USE
            ' statement further down, its session stays in the database picked in cmbdata, so
            ' every later statement sent through cmd runs there.
            Dim cnn As SqlConnection = New SqlConnection(conectstr)
            ' cnn is opened before the Try. If it cannot be opened, the exception leaves the
            ' handler without reaching the Catch or Finally below, and no later step runs.
            cnn.Open()
            ' This second connection holds the open reader over sec while the permission inserts
            ' run. A connection with an open reader cannot run other commands unless MARS is
            ' enabled, so the inserts use cnn3, cnn4 and cnn5 instead.
            Dim cnn2 As SqlConnection = New SqlConnection(conectstr)
            ' This is also opened before the Try, and from here on the Finally closes it. It only
            ' runs the select on sec. Nothing sent through it follows the USE switch on cnn, so
            ' sec is read from the database that conectstr opens.
            cnn2.Open()
            ' cmd2 is created once and keeps the same select text for all three permission passes.
            ' Each pass calls ExecuteReader on it again, which gives a fresh reader over sec
            ' starting at its first row.
            Dim cmd2 As SqlCommand = cnn2.CreateCommand
            ' CommandTimeout is in seconds. The copy statements can touch whole tables, so the
            ' default of 30 seconds is raised to 300.
            cmd2.CommandTimeout = 300
            ' This connection reads the template permission rows from the reference database. It
            ' is separate so that its reader can be open at the same time as the reader on cnn2.
            Dim cnnfrom As SqlConnection = New SqlConnection(conectstrfrom)
            ' cnnfrom reaches the reference data through conectstrfrom. The set-based copies reach
            ' it through the three-part name datachang.dbo on the target server instead. The
            ' permission templates are read here and every other copy goes through datachang.dbo,
            ' so the two routes to reference data are independent of each other.
            cnnfrom.Open()
            ' cmdfrom is reused by all three permission passes. Only its CommandText changes
            ' between the secmnu, sectab and secbit queries.
            Dim cmdfrom As SqlCommand = cnnfrom.CreateCommand
            ' The template selects read whole tables filtered by iduser, so they get the same 300
            ' second limit as the commands on cnn.
            cmdfrom.CommandTimeout = 300
            ' Every step from here on sits inside one Try. The first exception stops all remaining
            ' steps, goes to the Catch, and then to the Finally that closes the three connections
            ' opened above.
            Try

                ' cmd is the single command used for every set-based step on cnn. Each step
                ' replaces its CommandText and calls ExecuteNonQuery, so cmd only ever holds the
                ' most recent batch text.
                Dim cmd As SqlCommand = cnn.CreateCommand
                ' The limit applies to one ExecuteNonQuery call. For a multi-statement batch that
                ' means the whole batch. For example, the thirteen-insert grdcolsdet batch further
                ' down must finish all of its inserts within these 300 seconds together.
                cmd.CommandTimeout = 300
                cmd.Connection = cnn

                strqry = ""

                ' Removes every apostrophe (char(39)) from the English and Arabic texts and turns
                ' the typographic quote into a space in the English ones. Only the local rows are
                ' cleaned. English texts copied from the reference database further down keep
                ' whatever quotes they carry.
                strqry = "update langmsg set eng=replace(eng,'’',' ')" & vbCrLf _
                       & ";update langmsg set eng=REPLACE(eng,char(39),'')" & vbCrLf _
                       & ";update langmsg set arb=REPLACE(arb,char(39),'')" & vbCrLf

                ' These statements run before the first USE batch. They change langmsg in the
                ' database that cnn opened with, which is not necessarily the one picked in
                ' cmbdata. The order matters: a text such as it’s first becomes it s, while a text
                ' with a plain apostrophe such as it's becomes its. The Arabic column only loses
                ' plain apostrophes.
                cmd.CommandText = strqry
                ' The three updates go out as one batch. Each statement commits as it finishes, so
                ' if the third one fails the first two stay applied.
                cmd.ExecuteNonQuery()

                ' Overwrites coltype for every column whose idcol exists in both databases.
                ' Columns that exist only locally are left as they are. The three-part name
                ' datachang.dbo requires the reference database to be attached to the same server
                ' under that exact name.
                strqry = "UPDATE grdcols" & vbCrLf _
                        & "SET coltype = fromtable.coltype" & vbCrLf _
                        & "FROM" & vbCrLf _
                        & "datachang.dbo.grdcols AS fromtable" & vbCrLf _
                        & "LEFT JOIN grdcols ON fromtable.idcol=grdcols.idcol"
                ' Like the cleaning above, this update still runs in cnn's starting database. The
                ' value is copied straight through, so a NULL coltype in a reference row becomes
                ' NULL in the matching local row.
                cmd.CommandText = strqry
                ' Running this again writes the same values, so a repeated click changes nothing
                ' here unless the reference data changed in between.
                cmd.ExecuteNonQuery()

                ' Unlike the steps that copy by id, this matches every column named moslsl in
                ' every grid. It runs after the coltype copy, so neither step undoes the other.
                ' Rows named moslsl that the grdcols insert further down adds in this same run
                ' take colreadonly from their reference row; this update only reaches them on a
                ' later click.
                strqry = "UPDATE dbo.grdcols SET colreadonly=0 WHERE colname= 'moslsl'"
                cmd.CommandText = strqry
                ' Matching zero rows is not an error. ExecuteNonQuery then just reports zero
                ' affected rows, and this handler never reads that count for any step.
                cmd.ExecuteNonQuery()

                ' A row missing either branch or program item cannot be matched to anything, so it
                ' is removed. Running this twice deletes nothing the second time.
                strqry = "DELETE FROM maindetbranch WHERE idbranch IS NULL OR idprogramitems IS NULL"
                ' This runs before any copy, and no later step in this handler reads or writes
                ' maindetbranch. The delete therefore only removes rows that were already there
                ' before the click.
                cmd.CommandText = strqry
                cmd.ExecuteNonQuery()

                ' Sets one fixed text by id. The same value is written on every run.
                strqry = "update langmsg  set arb='مقـاس' where idlang=352"
                ' This runs after the apostrophe cleaning, so the stored text is exactly this
                ' literal. If no row 352 exists, nothing is written. A row 352 inserted from the
                ' reference database further down keeps the reference Arabic text until a later
                ' click. The optional langchang update further down can overwrite this value
                ' again.
                cmd.CommandText = strqry
                cmd.ExecuteNonQuery()

                ' Takes the English text from the reference database for every idlang present in
                ' both. Local English edits to those ids are lost on every run, while the Arabic
                ' text is left untouched here.
                strqry = "UPDATE langmsg" & vbCrLf _
                    & "SET eng = fromtable.eng" & vbCrLf _
                    & "FROM" & vbCrLf _
                    & "datachang.dbo.langmsg AS fromtable" & vbCrLf _
                    & "LEFT JOIN langmsg ON fromtable.idlang=langmsg.idlang "
                ' The English text is written after the apostrophe cleaning, so it is stored
                ' exactly as the reference holds it. Only the no-break space replacement further
                ' down still runs over it in this click. That step uses cnn5ass, which stays in
                ' the same starting database as this statement.
                cmd.CommandText = strqry
                ' A NULL eng in a reference row overwrites the local English text with NULL,
                ' because no value is checked before it is copied.
                cmd.ExecuteNonQuery()

                ' Copies language rows that are missing locally and keeps their idlang values.
                ' Grid columns, barcode items and report items copied later refer to these ids, so
                ' the ids must match the reference database. IDENTITY_INSERT allows explicit
                ' values in the identity column. Only one table per session may have it switched
                ' on, so every such batch must switch it off before the next table's batch runs.
                strqry = vbCrLf _
                   & "SET IDENTITY_INSERT langmsg ON" & vbCrLf _
                   & "INSERT INTO langmsg (" & vbCrLf _
                   & "       idlang" & vbCrLf _
                   & "      ,langmsg" & vbCrLf _
                   & "      ,langconstant" & vbCrLf _
                   & "      ,arbdes" & vbCrLf _
                   & "      ,arb" & vbCrLf _
                   & "      ,engdes" & vbCrLf _
                   & "      ,eng) " & vbCrLf _
                   & "	" & vbCrLf _
                   & "	  SELECT" & vbCrLf _
                   & "	  idlang" & vbCrLf _
                   & "      ,langmsg" & vbCrLf _
                   & "      ,langconstant" & vbCrLf _
                   & "      ,arbdes" & vbCrLf _
                   & "      ,arb" & vbCrLf _
                   & "      ,engdes" & vbCrLf _
                   & "      ,eng" & vbCrLf _
                   & "	  from" & vbCrLf _
                   & "	   datachang.dbo.langmsg AS fromtable" & vbCrLf _
                   & "      " & vbCrLf _
                   & "	  where fromtable.idlang NOT IN (SELECT idlang FROM langmsg)" & vbCrLf _
                   & vbCrLf & "	  SET IDENTITY_INSERT langmsg off "
                ' Rows are selected by idlang alone. For example, reference ids 1 to 500 against
                ' local ids 1 to 480 insert the 20 rows 481 to 500 with those same ids. The SET
                ' statements sit in the same batch as the insert, so they apply to cnn's session
                ' for exactly this insert.
                cmd.CommandText = strqry
                ' Copied rows bring any apostrophes along, because the cleaning already ran
                ' earlier in this click. The cleaning at the start of the next click removes them,
                ' since it covers every langmsg row.
                cmd.ExecuteNonQuery()

                ' grdname is copied before grdcols so that the idgrd of each copied column already
                ' exists locally.
                strqry = "SET IDENTITY_INSERT grdname ON" & vbCrLf _
                    & "INSERT INTO grdname " & vbCrLf _
                    & "(idgrd,grdname)" & vbCrLf _
                    & "	  SELECT" & vbCrLf _
                    & "	  idgrd,grdname" & vbCrLf _
                    & "	  from" & vbCrLf _
                    & "	   datachang.dbo.grdname AS fromtable" & vbCrLf _
                    & "      " & vbCrLf _
                    & "	  where fromtable.idgrd NOT IN (SELECT idgrd FROM grdname)" & vbCrLf _
                    & vbCrLf & "	  SET IDENTITY_INSERT grdname off" & vbCrLf
                ' grdname rows are matched on idgrd only. A reference grid whose idgrd already
                ' exists locally under another name is skipped, and the local name stays.
                cmd.CommandText = strqry
                ' The grdcolsdet build after the first USE takes grdnamems from grdname. A grid
                ' copied here therefore gives its columns a name there, as long as both steps work
                ' on the same database.
                cmd.ExecuteNonQuery()

                ' Rows are matched on idcol alone. A local column that has the same idcol but a
                ' different layout is neither replaced nor updated here, apart from coltype above
                ' and coldispindex further down.
                strqry = vbCrLf _
                    & "SET IDENTITY_INSERT dbo.grdcols ON" & vbCrLf _
                    & "INSERT INTO grdcols " & vbCrLf _
                    & "([idcol]" & vbCrLf _
                    & "      ,[idgrd]" & vbCrLf _
                    & "      ,[idlang]" & vbCrLf _
                    & "      ,[colname]" & vbCrLf _
                    & "      ,[coltype]" & vbCrLf _
                    & "      ,[colwidth]" & vbCrLf _
                    & "      ,[colvis]" & vbCrLf _
                    & "      ,[colvisdef]" & vbCrLf _
                    & "      ,[coldispindex]" & vbCrLf _
                    & "      ,[colsortmode]" & vbCrLf _
                    & "      ,[colreadonly]" & vbCrLf _
                    & "      ,[colfontscrn]" & vbCrLf _
                    & "      ,[colfontprn]" & vbCrLf _
                    & "      ,[colalign]" & vbCrLf _
                    & "      ,[colaligneng]" & vbCrLf _
                    & "      ,[colfontscrneng]" & vbCrLf _
                    & "      ,[colfontprneng]" & vbCrLf _
                    & "      ,[colwidtheng]" & vbCrLf _
                    & "      )" & vbCrLf _
                    & "	  SELECT" & vbCrLf _
                    & "	  [idcol]" & vbCrLf _
                    & "      ,[idgrd]" & vbCrLf _
                    & "      ,[idlang]" & vbCrLf _
                    & "      ,[colname]" & vbCrLf _
                    & "      ,[coltype]" & vbCrLf _
                    & "      ,[colwidth]" & vbCrLf _
                    & "      ,[colvis]" & vbCrLf _
                    & "      ,[colvisdef]" & vbCrLf _
                    & "      ,[coldispindex]" & vbCrLf _
                    & "      ,[colsortmode]" & vbCrLf _
                    & "      ,[colreadonly]" & vbCrLf _
                    & "      ,[colfontscrn]" & vbCrLf _
                    & "      ,[colfontprn]" & vbCrLf _
                    & "      ,[colalign]" & vbCrLf _
                    & "      ,[colaligneng]" & vbCrLf _
                    & "      ,[colfontscrneng]" & vbCrLf _
                    & "      ,[colfontprneng]" & vbCrLf _
                    & "      ,[colwidtheng]" & vbCrLf _
                    & "	  from" & vbCrLf _
                    & "	   datachang.dbo.grdcols AS fromtable" & vbCrLf _
                    & "      " & vbCrLf _
                    & "	  where fromtable.idcol NOT IN (SELECT idcol FROM grdcols)" & vbCrLf _
                    & "SET IDENTITY_INSERT grdcols off" & vbCrLf
                ' The coltype copy ran before this insert, so it only reached rows that already
                ' existed. Rows added here take every value, coltype included, from the reference
                ' row in one step. The coldispindex copy further down runs after this insert and
                ' reaches these rows as well.
                cmd.CommandText = strqry
                ' This is the last step before the first USE batch. Everything up to here ran in
                ' cnn's starting database.
                cmd.ExecuteNonQuery()

                '*******************grdcolsdet

                cmd.CommandText = "USE [" + cmbdata.Text.Replace("]", "]]") + "];   " & vbCrLf _
                 & "INSERT INTO grdcolsdet (grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                 & "grdcolsdet.grdnamems" & vbCrLf _
                 & ",grdcolsdet.colfontscrn" & vbCrLf _
                 & ",grdcolsdet.colwidth" & vbCrLf _
                 & ",grdcolsdet.colfontscrneng" & vbCrLf _
                 & ",grdcolsdet.colwidtheng)" & vbCrLf _
                 & "select " & vbCrLf _
                 & " grdcols.idgrd" & vbCrLf _
                 & ",grdcols.idcol" & vbCrLf _
                 & ",grdname.grdname" & vbCrLf _
                 & ",grdcols.colfontscrn" & vbCrLf _
                 & ",grdcols.colwidth" & vbCrLf _
                 & ",grdcols.colfontscrneng" & vbCrLf _
                 & ",grdcols.colwidtheng" & vbCrLf _
                 & "from grdcols" & vbCrLf _
                 & "left join grdname on grdname.idgrd=grdcols.idgrd " & vbCrLf _
                 & "where grdname.idgrd<191 and convert(varchar,grdcols.idcol)+convert(varchar,grdname.grdname) NOT IN (SELECT convert(varchar,idcol)+convert(varchar,grdnamems) FROM grdcolsdet)" & vbCrLf _
                 & " "
                ' This first USE moves cnn's session to the database named in cmbdata. Doubling
                ' each closing bracket keeps the name inside the brackets, so a]b becomes [a]]b].
                ' The insert adds one row per column of each grid with idgrd below 191, named
                ' after its grid. The filter on grdname.idgrd also drops columns whose grid has no
                ' grdname row. The key joins idcol and grid name as text, so 12 and 'grd' gives
                ' '12grd'. If any existing row has a NULL idcol or grdnamems, NOT IN matches
                ' nothing and no row is inserted.
                cmd.ExecuteNonQuery()


                ' Copies every 'grd' template row once for each listed screen name, with the same
                ' fonts and widths. Each block checks its own idcol-plus-name key, for example 12
                ' and 'sadr' gives '12sadr', so rows already present for that screen are kept.
                ' Adding a screen name means adding one more block with the same shape. The NULL
                ' rule of the previous insert applies to every block here too.
                cmd.CommandText = "USE [" + cmbdata.Text.Replace("]", "]]") + "];   " & vbCrLf _
                  & "INSERT INTO grdcolsdet (grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "grdcolsdet.grdnamems" & vbCrLf _
                  & vbCrLf _
                  & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng)" & vbCrLf _
                  & "select " & vbCrLf _
                  & " grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "'sadr'" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng" & vbCrLf _
                  & "from grdcolsdet" & vbCrLf _
                  & "where grdcolsdet.grdnamems='grd'" & vbCrLf _
                  & "and convert(varchar,grdcolsdet.idcol)+'sadr' NOT IN (SELECT convert(varchar,idcol)+convert(varchar,grdnamems) FROM grdcolsdet)" & vbCrLf _
                  & vbCrLf _
                  & "INSERT INTO grdcolsdet (grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "grdcolsdet.grdnamems" & vbCrLf _
                  & vbCrLf _
                  & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng)" & vbCrLf _
                  & "select " & vbCrLf _
                  & " grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "'ward'" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng" & vbCrLf _
                  & "from grdcolsdet" & vbCrLf _
                  & "where grdcolsdet.grdnamems='grd'" & vbCrLf _
                  & "and convert(varchar,grdcolsdet.idcol)+'ward' NOT IN (SELECT convert(varchar,idcol)+convert(varchar,grdnamems) FROM grdcolsdet)" & vbCrLf _
                  & vbCrLf _
                  & vbCrLf _
                  & "INSERT INTO grdcolsdet (grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "grdcolsdet.grdnamems" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng)" & vbCrLf _
                  & "select " & vbCrLf _
                  & " grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "'return_s'" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng" & vbCrLf _
                  & "from grdcolsdet" & vbCrLf _
                  & "where grdcolsdet.grdnamems='grd'" & vbCrLf _
                  & "and convert(varchar,grdcolsdet.idcol)+'return_s' NOT IN (SELECT convert(varchar,idcol)+convert(varchar,grdnamems) FROM grdcolsdet)" & vbCrLf _
                  & vbCrLf _
                  & vbCrLf _
                  & "INSERT INTO grdcolsdet (grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "grdcolsdet.grdnamems" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng)" & vbCrLf _
                  & "select " & vbCrLf _
                  & " grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "'return_w'" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng" & vbCrLf _
                  & "from grdcolsdet" & vbCrLf _
                  & "where grdcolsdet.grdnamems='grd'" & vbCrLf _
                  & "and convert(varchar,grdcolsdet.idcol)+'return_w' NOT IN (SELECT convert(varchar,idcol)+convert(varchar,grdnamems) FROM grdcolsdet)" & vbCrLf _
                  & vbCrLf _
                  & "INSERT INTO grdcolsdet (grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "grdcolsdet.grdnamems" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng)" & vbCrLf _
                  & "select " & vbCrLf _
                  & " grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "'gard'" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng" & vbCrLf _
                  & "from grdcolsdet" & vbCrLf _
                  & "where grdcolsdet.grdnamems='grd'" & vbCrLf _
                  & "and convert(varchar,grdcolsdet.idcol)+'gard' NOT IN (SELECT convert(varchar,idcol)+convert(varchar,grdnamems) FROM grdcolsdet)" & vbCrLf _
                  & vbCrLf _
                  & vbCrLf _
                  & vbCrLf _
                  & "INSERT INTO grdcolsdet (grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "grdcolsdet.grdnamems" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng)" & vbCrLf _
                  & "select " & vbCrLf _
                  & " grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "'manf'" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng" & vbCrLf _
                  & "from grdcolsdet" & vbCrLf _
                  & "where grdcolsdet.grdnamems='grd'" & vbCrLf _
                  & "and convert(varchar,grdcolsdet.idcol)+'manf' NOT IN (SELECT convert(varchar,idcol)+convert(varchar,grdnamems) FROM grdcolsdet)" & vbCrLf _
                  & vbCrLf _
                  & "INSERT INTO grdcolsdet (grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "grdcolsdet.grdnamems" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng)" & vbCrLf _
                  & "select " & vbCrLf _
                  & " grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "'manfforms'" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng" & vbCrLf _
                  & "from grdcolsdet" & vbCrLf _
                  & "where grdcolsdet.grdnamems='grd'" & vbCrLf _
                  & "and convert(varchar,grdcolsdet.idcol)+'manfforms' NOT IN (SELECT convert(varchar,idcol)+convert(varchar,grdnamems) FROM grdcolsdet)" & vbCrLf _
                  & vbCrLf _
                  & vbCrLf _
                  & "INSERT INTO grdcolsdet (grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "grdcolsdet.grdnamems" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng)" & vbCrLf _
                  & "select " & vbCrLf _
                  & " grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "'show_s'" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng" & vbCrLf _
                  & "from grdcolsdet" & vbCrLf _
                  & "where grdcolsdet.grdnamems='grd'" & vbCrLf _
                  & "and convert(varchar,grdcolsdet.idcol)+'show_s' NOT IN (SELECT convert(varchar,idcol)+convert(varchar,grdnamems) FROM grdcolsdet)" & vbCrLf _
                  & vbCrLf _
                  & "INSERT INTO grdcolsdet (grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "grdcolsdet.grdnamems" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng)" & vbCrLf _
                  & "select " & vbCrLf _
                  & " grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "'show_w'" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng" & vbCrLf _
                  & "from grdcolsdet" & vbCrLf _
                  & "where grdcolsdet.grdnamems='grd'" & vbCrLf _
                  & "and convert(varchar,grdcolsdet.idcol)+'show_w' NOT IN (SELECT convert(varchar,idcol)+convert(varchar,grdnamems) FROM grdcolsdet)" & vbCrLf _
                  & vbCrLf _
                  & vbCrLf _
                  & "INSERT INTO grdcolsdet (grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "grdcolsdet.grdnamems" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng)" & vbCrLf _
                  & "select " & vbCrLf _
                  & " grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "'trans'" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng" & vbCrLf _
                  & "from grdcolsdet" & vbCrLf _
                  & "where grdcolsdet.grdnamems='grd'" & vbCrLf _
                  & "and convert(varchar,grdcolsdet.idcol)+'trans' NOT IN (SELECT convert(varchar,idcol)+convert(varchar,grdnamems) FROM grdcolsdet)" & vbCrLf _
                  & vbCrLf _
                  & vbCrLf _
                  & "INSERT INTO grdcolsdet (grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "grdcolsdet.grdnamems" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng)" & vbCrLf _
                  & "select " & vbCrLf _
                  & " grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "'transstorbranch'" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng" & vbCrLf _
                  & "from grdcolsdet" & vbCrLf _
                  & "where grdcolsdet.grdnamems='grd'" & vbCrLf _
                  & "and convert(varchar,grdcolsdet.idcol)+'transstorbranch' NOT IN (SELECT convert(varchar,idcol)+convert(varchar,grdnamems) FROM grdcolsdet)" & vbCrLf _
                  & vbCrLf _
                  & vbCrLf _
                  & "INSERT INTO grdcolsdet (grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "grdcolsdet.grdnamems" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng)" & vbCrLf _
                  & "select " & vbCrLf _
                  & " grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "'sarf_s'" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng" & vbCrLf _
                  & "from grdcolsdet" & vbCrLf _
                  & "where grdcolsdet.grdnamems='grd'" & vbCrLf _
                  & "and convert(varchar,grdcolsdet.idcol)+'sarf_s' NOT IN (SELECT convert(varchar,idcol)+convert(varchar,grdnamems) FROM grdcolsdet)" & vbCrLf _
                  & vbCrLf _
                  & "INSERT INTO grdcolsdet (grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "grdcolsdet.grdnamems" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng)" & vbCrLf _
                  & "select " & vbCrLf _
                  & " grdcolsdet.idgrd,grdcolsdet.idcol," & vbCrLf _
                  & "'sarf_w'" & vbCrLf _
                  & ",grdcolsdet.colfontscrn" & vbCrLf _
                  & ",grdcolsdet.colwidth" & vbCrLf _
                  & ",grdcolsdet.colfontscrneng" & vbCrLf _
                  & ",grdcolsdet.colwidtheng" & vbCrLf _
                  & "from grdcolsdet" & vbCrLf _
                  & "where grdcolsdet.grdnamems='grd'" & vbCrLf _
                  & "and convert(varchar,grdcolsdet.idcol)+'sarf_w' NOT IN (SELECT convert(varchar,idcol)+convert(varchar,grdnamems) FROM grdcolsdet)" & vbCrLf _
                  & "" & vbCrLf _
                  & " "
                ' The thirteen inserts run in one batch in the order listed. Each one reads only
                ' rows named 'grd', and none of them adds such rows, so every block sees the same
                ' template set. Each block's NOT IN also sees rows that earlier blocks added, but
                ' those carry other names and never match its own key. CONVERT to varchar with no
                ' length keeps at most 30 characters, so only the first 30 characters of an
                ' existing name count in the key.
                cmd.ExecuteNonQuery()


                ' The 'grd' rows are only templates. They are removed after all screen copies
                ' exist, and moving this delete before the copy batch would leave nothing to copy
                ' from.
                cmd.CommandText = "USE [" + cmbdata.Text.Replace("]", "]]") + "];   " & vbCrLf _
                 & "            delete grdcolsdet where grdnamems='grd'" & vbCrLf _
                 & "          "
                ' The batch repeats the USE even though cnn is already in that database. The 'grd'
                ' rows are gone after every click, so on the next click the insert before the copy
                ' batch finds them missing and builds them again from grdcols. Each click
                ' therefore rebuilds the templates and then removes them. Rows named 'grd' that
                ' the reference copy just below brings in arrive after this delete and stay until
                ' the next click.
                cmd.ExecuteNonQuery()

                '**************************************

                strqry = vbCrLf _
                & "INSERT INTO grdcolsdet " & vbCrLf _
                & "(idgrd" & vbCrLf _
                & "      ,idcol" & vbCrLf _
                & "      ,grdnamems" & vbCrLf _
                & "      ,colfontscrn" & vbCrLf _
                & "      ,colwidth" & vbCrLf _
                & "      ,colfontscrneng" & vbCrLf _
                & "      ,colwidtheng)" & vbCrLf _
                & "	  SELECT" & vbCrLf _
                & "idgrd" & vbCrLf _
                & "      ,idcol" & vbCrLf _
                & "      ,grdnamems" & vbCrLf _
                & "      ,colfontscrn" & vbCrLf _
                & "      ,colwidth" & vbCrLf _
                & "      ,colfontscrneng" & vbCrLf _
                & "      ,colwidtheng" & vbCrLf _
                & "	  from" & vbCrLf _
                & "	   datachang.dbo.grdcolsdet AS fromtable" & vbCrLf _
                & "      " & vbCrLf _
                & "	  where convert(varchar,fromtable.idcol)+convert(varchar,fromtable.grdnamems) NOT IN (SELECT convert(varchar,idcol)+convert(varchar,grdnamems) FROM grdcolsdet)" & vbCrLf _
                & "	  " & vbCrLf
                ' Unlike the per-screen copies, this batch sends no USE, but cnn's session is
                ' still in the database picked in cmbdata. No id column is listed, so rows are
                ' matched only through the idcol-and-name key. A screen row that the template copy
                ' already made is not copied again from the reference.
                cmd.CommandText = strqry
                cmd.ExecuteNonQuery()


                ' In grid 191, columns stored with width 0 get 100. Columns with any other width
                ' are not changed.
                cmd.CommandText = "USE [" + cmbdata.Text.Replace("]", "]]") + "];   " & vbCrLf _
                  & "            update grdcolsdet set colwidth=100" & vbCrLf _
                  & "where grdcolsdet.idgrd=191 and colwidth=0" & vbCrLf _
                  & "          "
                ' 191 is the first idgrd that the template build leaves out. Rows of grid 191
                ' therefore arrive only from the reference copy just above or from earlier data.
                ' For example, a grid 191 row with colwidth 0 becomes 100, while one with 80 keeps
                ' 80. A second click finds no zero widths left.
                cmd.ExecuteNonQuery()


                ' Copies missing barcode designs and keeps their idbarcode. barcodedet and
                ' barcodelogo are copied next and refer to these ids, so this table must come
                ' first.
                strqry = "SET IDENTITY_INSERT dbo.barcode ON" & vbCrLf _
                & "INSERT INTO barcode " & vbCrLf _
                & "(idbarcode" & vbCrLf _
                & "      ,idprogramitems" & vbCrLf _
                & "      ,idbranch" & vbCrLf _
                & "      ,idprogram" & vbCrLf _
                & "      ,idprinter" & vbCrLf _
                & "      ,fdbfms" & vbCrLf _
                & "      ,fdefault" & vbCrLf _
                & "      ,fbarcodename" & vbCrLf _
                & "      ,fbarcodenameeng" & vbCrLf _
                & "      ,fpagehig" & vbCrLf _
                & "      ,fpagewidth" & vbCrLf _
                & "      ,fbarcodeborder" & vbCrLf _
                & "      ,fbarcodehig" & vbCrLf _
                & "      ,fbarcodewidth" & vbCrLf _
                & "      ,fpictbarcode" & vbCrLf _
                & "      ,fbarcodemargtop" & vbCrLf _
                & "      ,fbarcodemargleft" & vbCrLf _
                & "      ,fbarcodemargbottom" & vbCrLf _
                & "      ,fbarcodemargright" & vbCrLf _
                & "      ,fbarcodemarginerrow" & vbCrLf _
                & "      ,fbarcodemarginercol" & vbCrLf _
                & "      ,fbarcodemarginerrowtow" & vbCrLf _
                & "      ,fbarcodeone" & vbCrLf _
                & "      ,fbarcodetow" & vbCrLf _
                & "      ,fbarcodsufix" & vbCrLf _
                & "      ,fbarcodemergquntity" & vbCrLf _
                & "      ,fbarcodemergmain" & vbCrLf _
                & "      ,fbarcodemergidunit" & vbCrLf _
                & "      ,fbarcodenumindia" & vbCrLf _
                & "      ,fprlist1" & vbCrLf _
                & "      ,fprlist2" & vbCrLf _
                & "      ,fpdis_s1" & vbCrLf _
                & "      ,fpdis_s2" & vbCrLf _
                & "      ,fnumbarcoderows" & vbCrLf _
                & "      ,fnumbarcodecols" & vbCrLf _
                & "      " & vbCrLf _
                & ")" & vbCrLf _
                & "	  SELECT" & vbCrLf _
                & "idbarcode" & vbCrLf _
                & "      ,idprogramitems" & vbCrLf _
                & "      ,idbranch" & vbCrLf _
                & "      ,idprogram" & vbCrLf _
                & "      ,idprinter" & vbCrLf _
                & "      ,fdbfms" & vbCrLf _
                & "      ,fdefault" & vbCrLf _
                & "      ,fbarcodename" & vbCrLf _
                & "      ,fbarcodenameeng" & vbCrLf _
                & "      ,fpagehig" & vbCrLf _
                & "      ,fpagewidth" & vbCrLf _
                & "      ,fbarcodeborder" & vbCrLf _
                & "      ,fbarcodehig" & vbCrLf _
                & "      ,fbarcodewidth" & vbCrLf _
                & "      ,fpictbarcode" & vbCrLf _
                & "      ,fbarcodemargtop" & vbCrLf _
                & "      ,fbarcodemargleft" & vbCrLf _
                & "      ,fbarcodemargbottom" & vbCrLf _
                & "      ,fbarcodemargright" & vbCrLf _
                & "      ,fbarcodemarginerrow" & vbCrLf _
                & "      ,fbarcodemarginercol" & vbCrLf _
                & "      ,fbarcodemarginerrowtow" & vbCrLf _
                & "      ,fbarcodeone" & vbCrLf _
                & "      ,fbarcodetow" & vbCrLf _
                & "      ,fbarcodsufix" & vbCrLf _
                & "      ,fbarcodemergquntity" & vbCrLf _
                & "      ,fbarcodemergmain" & vbCrLf _
                & "      ,fbarcodemergidunit" & vbCrLf _
                & "      ,fbarcodenumindia" & vbCrLf _
                & "      ,fprlist1" & vbCrLf _
                & "      ,fprlist2" & vbCrLf _
                & "      ,fpdis_s1" & vbCrLf _
                & "      ,fpdis_s2" & vbCrLf _
                & "      ,fnumbarcoderows" & vbCrLf _
                & "      ,fnumbarcodecols" & vbCrLf _
                & vbCrLf _
                & "	  from" & vbCrLf _
                & "	   datachang.dbo.barcode AS fromtable" & vbCrLf _
                & "      " & vbCrLf _
                & "	  where fromtable.idbarcode NOT IN (SELECT idbarcode FROM barcode)" & vbCrLf _
                & "	  SET IDENTITY_INSERT barcode off"
                ' For example, reference barcodes 1 to 12 against local 1 to 10 insert 11 and 12
                ' with those same ids. idprogramitems, idbranch and idprinter are copied from the
                ' reference row as they are; they are not taken from any local row.
                cmd.CommandText = strqry
                cmd.ExecuteNonQuery()

                ' Item rows are matched on id only. An item whose idbarcode has no local barcode
                ' row is still inserted.
                strqry = "SET IDENTITY_INSERT dbo.barcodedet ON" & vbCrLf _
                & "INSERT INTO barcodedet " & vbCrLf _
                & "(id" & vbCrLf _
                & "      ,idbarcode" & vbCrLf _
                & "      ,idlang" & vbCrLf _
                & "      ,item" & vbCrLf _
                & "      ,colname" & vbCrLf _
                & "      ,vis" & vbCrLf _
                & "      ,rtl" & vbCrLf _
                & "      ,title" & vbCrLf _
                & "      ,fontname" & vbCrLf _
                & "      ,fontcolor" & vbCrLf _
                & "      ,y" & vbCrLf _
                & "      ,x" & vbCrLf _
                & "      ,fborder" & vbCrLf _
                & "      ,fshad" & vbCrLf _
                & "      ,frotat" & vbCrLf _
                & "      ,ftitlewidth" & vbCrLf _
                & "      ,ftitlewrap" & vbCrLf _
                & "      ,rtleng" & vbCrLf _
                & "      ,titleeng" & vbCrLf _
                & "      ,fontnameeng" & vbCrLf _
                & "      ,fontcoloreng" & vbCrLf _
                & "      ,yeng" & vbCrLf _
                & "      ,xeng" & vbCrLf _
                & "      ,fbordereng" & vbCrLf _
                & "      ,fshadeng" & vbCrLf _
                & "      ,frotateng" & vbCrLf _
                & "      ,ftitlewidtheng" & vbCrLf _
                & "      ,ftitlewrapeng" & vbCrLf _
                & "      ,idprogramitems" & vbCrLf _
                & "      ,idbranch" & vbCrLf _
                & "      ,iduser" & vbCrLf _
                & vbCrLf _
                & ")" & vbCrLf _
                & "	  SELECT" & vbCrLf _
                & "id" & vbCrLf _
                & "      ,idbarcode" & vbCrLf _
                & "      ,idlang" & vbCrLf _
                & "      ,item" & vbCrLf _
                & "      ,colname" & vbCrLf _
                & "      ,vis" & vbCrLf _
                & "      ,rtl" & vbCrLf _
                & "      ,title" & vbCrLf _
                & "      ,fontname" & vbCrLf _
                & "      ,fontcolor" & vbCrLf _
                & "      ,y" & vbCrLf _
                & "      ,x" & vbCrLf _
                & "      ,fborder" & vbCrLf _
                & "      ,fshad" & vbCrLf _
                & "      ,frotat" & vbCrLf _
                & "      ,ftitlewidth" & vbCrLf _
                & "      ,ftitlewrap" & vbCrLf _
                & "      ,rtleng" & vbCrLf _
                & "      ,titleeng" & vbCrLf _
                & "      ,fontnameeng" & vbCrLf _
                & "      ,fontcoloreng" & vbCrLf _
                & "      ,yeng" & vbCrLf _
                & "      ,xeng" & vbCrLf _
                & "      ,fbordereng" & vbCrLf _
                & "      ,fshadeng" & vbCrLf _
                & "      ,frotateng" & vbCrLf _
                & "      ,ftitlewidtheng" & vbCrLf _
                & "      ,ftitlewrapeng" & vbCrLf _
                & "      ,idprogramitems" & vbCrLf _
                & "      ,idbranch" & vbCrLf _
                & "      ,iduser" & vbCrLf _
                & "      " & vbCrLf _
                & "	  from" & vbCrLf _
                & "	   datachang.dbo.barcodedet AS fromtable" & vbCrLf _
                & "      " & vbCrLf _
                & "	  where fromtable.id NOT IN (SELECT id FROM barcodedet)" & vbCrLf _
                & "	  SET IDENTITY_INSERT barcodedet off" & vbCrLf _
                & vbCrLf
                ' barcodedet rows carry idlang, so the texts they show depend on langmsg holding
                ' the same ids as the reference. That is what the langmsg copy earlier in this
                ' click keeps them to.
                cmd.CommandText = strqry
                cmd.ExecuteNonQuery()

                ' dateentry is copied as stored, so copied logos keep the reference database's
                ' entry dates.
                strqry = "SET IDENTITY_INSERT dbo.barcodelogo ON" & vbCrLf _
                & "INSERT INTO barcodelogo " & vbCrLf _
                & "(id" & vbCrLf _
                & "      ,idbarcode" & vbCrLf _
                & "      ,logoprn1" & vbCrLf _
                & "      ,logopath1" & vbCrLf _
                & "      ,fbarcodelogotop1" & vbCrLf _
                & "      ,fbarcodelogoleft1" & vbCrLf _
                & "      ,fbarcodelogowid1" & vbCrLf _
                & "      ,fbarcodelogohig1" & vbCrLf _
                & "      ,fbarcodelogorotat1" & vbCrLf _
                & "      ,logopatheng1" & vbCrLf _
                & "      ,fbarcodelogotopeng1" & vbCrLf _
                & "      ,fbarcodelogolefteng1" & vbCrLf _
                & "      ,fbarcodelogowideng1" & vbCrLf _
                & "      ,fbarcodelogohigeng1" & vbCrLf _
                & "      ,fbarcodelogorotateng1" & vbCrLf _
                & "      ,logoprn2" & vbCrLf _
                & "      ,logopath2" & vbCrLf _
                & "      ,fbarcodelogotop2" & vbCrLf _
                & "      ,fbarcodelogoleft2" & vbCrLf _
                & "      ,fbarcodelogowid2" & vbCrLf _
                & "      ,fbarcodelogohig2" & vbCrLf _
                & "      ,fbarcodelogorotat2" & vbCrLf _
                & "      ,logopatheng2" & vbCrLf _
                & "      ,fbarcodelogotopeng2" & vbCrLf _
                & "      ,fbarcodelogolefteng2" & vbCrLf _
                & "      ,fbarcodelogowideng2" & vbCrLf _
                & "      ,fbarcodelogohigeng2" & vbCrLf _
                & "      ,fbarcodelogorotateng2" & vbCrLf _
                & "      ,logoprn3" & vbCrLf _
                & "      ,logopath3" & vbCrLf _
                & "      ,fbarcodelogotop3" & vbCrLf _
                & "      ,fbarcodelogoleft3" & vbCrLf _
                & "      ,fbarcodelogowid3" & vbCrLf _
                & "      ,fbarcodelogohig3" & vbCrLf _
                & "      ,fbarcodelogorotat3" & vbCrLf _
                & "      ,logopatheng3" & vbCrLf _
                & "      ,fbarcodelogotopeng3" & vbCrLf _
                & "      ,fbarcodelogolefteng3" & vbCrLf _
                & "      ,fbarcodelogowideng3" & vbCrLf _
                & "      ,fbarcodelogohigeng3" & vbCrLf _
                & "      ,fbarcodelogorotateng3" & vbCrLf _
                & "      ,logoprn4" & vbCrLf _
                & "      ,logopath4" & vbCrLf _
                & "      ,fbarcodelogotop4" & vbCrLf _
                & "      ,fbarcodelogoleft4" & vbCrLf _
                & "      ,fbarcodelogowid4" & vbCrLf _
                & "      ,fbarcodelogohig4" & vbCrLf _
                & "      ,fbarcodelogorotat4" & vbCrLf _
                & "      ,logopatheng4" & vbCrLf _
                & "      ,fbarcodelogotopeng4" & vbCrLf _
                & "      ,fbarcodelogolefteng4" & vbCrLf _
                & "      ,fbarcodelogowideng4" & vbCrLf _
                & "      ,fbarcodelogohigeng4" & vbCrLf _
                & "      ,fbarcodelogorotateng4" & vbCrLf _
                & "      ,dateentry" & vbCrLf _
                & "      ,logo1" & vbCrLf _
                & "      ,logo2" & vbCrLf _
                & "      ,logo3" & vbCrLf _
                & "      ,logo4" & vbCrLf _
                & "      ,logoeng1" & vbCrLf _
                & "      ,logoeng2" & vbCrLf _
                & "      ,logoeng3" & vbCrLf _
                & "      ,logoeng4" & vbCrLf _
                & "      ,idprogramitems" & vbCrLf _
                & "      ,idbranch" & vbCrLf _
                & "      ,iduser" & vbCrLf _
                & ")" & vbCrLf _
                & "	  SELECT" & vbCrLf _
                & "id" & vbCrLf _
                & "      ,idbarcode" & vbCrLf _
                & "      ,logoprn1" & vbCrLf _
                & "      ,logopath1" & vbCrLf _
                & "      ,fbarcodelogotop1" & vbCrLf _
                & "      ,fbarcodelogoleft1" & vbCrLf _
                & "      ,fbarcodelogowid1" & vbCrLf _
                & "      ,fbarcodelogohig1" & vbCrLf _
                & "      ,fbarcodelogorotat1" & vbCrLf _
                & "      ,logopatheng1" & vbCrLf _
                & "      ,fbarcodelogotopeng1" & vbCrLf _
                & "      ,fbarcodelogolefteng1" & vbCrLf _
                & "      ,fbarcodelogowideng1" & vbCrLf _
                & "      ,fbarcodelogohigeng1" & vbCrLf _
                & "      ,fbarcodelogorotateng1" & vbCrLf _
                & "      ,logoprn2" & vbCrLf _
                & "      ,logopath2" & vbCrLf _
                & "      ,fbarcodelogotop2" & vbCrLf _
                & "      ,fbarcodelogoleft2" & vbCrLf _
                & "      ,fbarcodelogowid2" & vbCrLf _
                & "      ,fbarcodelogohig2" & vbCrLf _
                & "      ,fbarcodelogorotat2" & vbCrLf _
                & "      ,logopatheng2" & vbCrLf _
                & "      ,fbarcodelogotopeng2" & vbCrLf _
                & "      ,fbarcodelogolefteng2" & vbCrLf _
                & "      ,fbarcodelogowideng2" & vbCrLf _
                & "      ,fbarcodelogohigeng2" & vbCrLf _
                & "      ,fbarcodelogorotateng2" & vbCrLf _
                & "      ,logoprn3" & vbCrLf _
                & "      ,logopath3" & vbCrLf _
                & "      ,fbarcodelogotop3" & vbCrLf _
                & "      ,fbarcodelogoleft3" & vbCrLf _
                & "      ,fbarcodelogowid3" & vbCrLf _
                & "      ,fbarcodelogohig3" & vbCrLf _
                & "      ,fbarcodelogorotat3" & vbCrLf _
                & "      ,logopatheng3" & vbCrLf _
                & "      ,fbarcodelogotopeng3" & vbCrLf _
                & "      ,fbarcodelogolefteng3" & vbCrLf _
                & "      ,fbarcodelogowideng3" & vbCrLf _
                & "      ,fbarcodelogohigeng3" & vbCrLf _
                & "      ,fbarcodelogorotateng3" & vbCrLf _
                & "      ,logoprn4" & vbCrLf _
                & "      ,logopath4" & vbCrLf _
                & "      ,fbarcodelogotop4" & vbCrLf _
                & "      ,fbarcodelogoleft4" & vbCrLf _
                & "      ,fbarcodelogowid4" & vbCrLf _
                & "      ,fbarcodelogohig4" & vbCrLf _
                & "      ,fbarcodelogorotat4" & vbCrLf _
                & "      ,logopatheng4" & vbCrLf _
                & "      ,fbarcodelogotopeng4" & vbCrLf _
                & "      ,fbarcodelogolefteng4" & vbCrLf _
                & "      ,fbarcodelogowideng4" & vbCrLf _
                & "      ,fbarcodelogohigeng4" & vbCrLf _
                & "      ,fbarcodelogorotateng4" & vbCrLf _
                & "      ,dateentry" & vbCrLf _
                & "      ,logo1" & vbCrLf _
                & "      ,logo2" & vbCrLf _
                & "      ,logo3" & vbCrLf _
                & "      ,logo4" & vbCrLf _
                & "      ,logoeng1" & vbCrLf _
                & "      ,logoeng2" & vbCrLf _
                & "      ,logoeng3" & vbCrLf _
                & "      ,logoeng4" & vbCrLf _
                & "      ,idprogramitems" & vbCrLf _
                & "      ,idbranch" & vbCrLf _
                & "      ,iduser" & vbCrLf _
                & "	  from" & vbCrLf _
                & "	   datachang.dbo.barcodelogo AS fromtable" & vbCrLf _
                & "      " & vbCrLf _
                & "	  where fromtable.id NOT IN (SELECT id FROM barcodelogo)" & vbCrLf _
                & "	  SET IDENTITY_INSERT barcodelogo off" & vbCrLf
                ' Four logo slots are copied, each with an Arabic and an English set of position,
                ' size and rotation values. Because the row is matched on id only, all four slots
                ' of a row come over together or not at all.
                cmd.CommandText = strqry
                cmd.ExecuteNonQuery()


                ' Report headers come first. grdreportforms refers to idreportmain, and the
                ' column, detail, setting and logo tables refer to idreport.
                strqry = "SET IDENTITY_INSERT dbo.grdmainreports ON" & vbCrLf _
                & "INSERT INTO grdmainreports " & vbCrLf _
                & "(idreportmain" & vbCrLf _
                & ",idprogramitems" & vbCrLf _
                & ",idbranch" & vbCrLf _
                & ",idprogram" & vbCrLf _
                & ",idgrd" & vbCrLf _
                & ",idlang" & vbCrLf _
                & ",mnutxt" & vbCrLf _
                & ",fdbfms" & vbCrLf _
                & ",freportformdef" & vbCrLf _
                & ",freportsort" & vbCrLf _
                & ",freportsort2" & vbCrLf _
                & ",grdnamems" & vbCrLf _
                & ")" & vbCrLf _
                & "	  SELECT" & vbCrLf _
                & "idreportmain" & vbCrLf _
                & ",idprogramitems" & vbCrLf _
                & ",idbranch" & vbCrLf _
                & ",idprogram" & vbCrLf _
                & ",idgrd" & vbCrLf _
                & ",idlang" & vbCrLf _
                & ",mnutxt" & vbCrLf _
                & ",fdbfms" & vbCrLf _
                & ",freportformdef" & vbCrLf _
                & ",freportsort" & vbCrLf _
                & ",freportsort2" & vbCrLf _
                & ",grdnamems" & vbCrLf _
                & "	  from" & vbCrLf _
                & "	   datachang.dbo.grdmainreports AS fromtable" & vbCrLf _
                & "      " & vbCrLf _
                & "	  where fromtable.idreportmain NOT IN (SELECT idreportmain FROM grdmainreports)" & vbCrLf _
                & "	  SET IDENTITY_INSERT grdmainreports off"
                ' This copy keeps idgrd from the reference row. The hard-coded remap near the end
                ' then moves report 113 to grid 176, whether its row existed before or was
                ' inserted here.
                cmd.CommandText = strqry
                cmd.ExecuteNonQuery()


                ' Copies missing report forms and keeps their idreport values. The column, detail,
                ' setting and logo tables that follow look rows up by these ids.
                strqry = "SET IDENTITY_INSERT dbo.grdreportforms ON" & vbCrLf _
                & "INSERT INTO grdreportforms " & vbCrLf _
                & "(idreport" & vbCrLf _
                & ",idreportmain" & vbCrLf _
                & ",freportform" & vbCrLf _
                & ")" & vbCrLf _
                & "	  SELECT" & vbCrLf _
                & "idreport" & vbCrLf _
                & ",idreportmain" & vbCrLf _
                & ",freportform" & vbCrLf _
                & "	  from" & vbCrLf _
                & "	   datachang.dbo.grdreportforms AS fromtable" & vbCrLf _
                & "      " & vbCrLf _
                & "	  where fromtable.idreport NOT IN (SELECT idreport FROM grdreportforms)" & vbCrLf _
                & "	  SET IDENTITY_INSERT grdreportforms off" & vbCrLf
                ' grdreportforms is matched on idreport only. As with barcodedet, a form whose
                ' idreportmain has no local header row is still inserted.
                cmd.CommandText = strqry
                cmd.ExecuteNonQuery()


                ' Column rows carry both idgrd and idcol. The hard-coded remap near the end
                ' changes these values for report 114 only, after this copy has run.
                strqry = "SET IDENTITY_INSERT dbo.grdreportscols ON" & vbCrLf _
               & "INSERT INTO grdreportscols " & vbCrLf _
               & "(id" & vbCrLf _
               & "        ,idreport" & vbCrLf _
               & "        ,idcol" & vbCrLf _
               & "        ,idgrd" & vbCrLf _
               & "        ,colwidth" & vbCrLf _
               & "        ,colprindex" & vbCrLf _
               & "        ,colsum" & vbCrLf _
               & "        ,ftitlewrap" & vbCrLf _
               & "        ,idprogramitems" & vbCrLf _
               & "        ,idbranch" & vbCrLf _
               & "        ,iduser" & vbCrLf _
               & "        ,colfontprn" & vbCrLf _
               & "        ,colfontprneng" & vbCrLf _
               & "" & vbCrLf _
               & ")" & vbCrLf _
               & "	  SELECT" & vbCrLf _
               & "id" & vbCrLf _
               & "        ,idreport" & vbCrLf _
               & "        ,idcol" & vbCrLf _
               & "        ,idgrd" & vbCrLf _
               & "        ,colwidth" & vbCrLf _
               & "        ,colprindex" & vbCrLf _
               & "        ,colsum" & vbCrLf _
               & "        ,ftitlewrap" & vbCrLf _
               & "        ,idprogramitems" & vbCrLf _
               & "        ,idbranch" & vbCrLf _
               & "        ,iduser" & vbCrLf _
               & "        ,colfontprn" & vbCrLf _
               & "        ,colfontprneng" & vbCrLf _
               & "	  from" & vbCrLf _
               & "	   datachang.dbo.grdreportscols AS fromtable" & vbCrLf _
               & "      " & vbCrLf _
               & "	  where fromtable.id NOT IN (SELECT id FROM grdreportscols)" & vbCrLf _
               & "	  SET IDENTITY_INSERT grdreportscols off" & vbCrLf _
               & vbCrLf
                ' Each row is matched on its own id. A row for report 114 inserted here still
                ' carries the old idcol values, and the remap near the end changes them in this
                ' same click.
                cmd.CommandText = strqry
                cmd.ExecuteNonQuery()

                ' Replaces only these two exact colour names. Any other colour the user chose is
                ' left as it is.
                strqry = "update secopt set fgrdcolor1='PaleTurquoise' where fgrdcolor1='LightCyan'" & vbCrLf _
                 & "                     update secopt set fgrdcolor2='White' where fgrdcolor2='Wheat' "
                ' The two updates run in one batch and can match different rows. A row where only
                ' fgrdcolor2 is 'Wheat' changes that column alone. Whether differently cased names
                ' such as 'lightcyan' also match depends on the column's collation.
                cmd.CommandText = strqry
                cmd.ExecuteNonQuery()

                ' Copies missing report item rows. The item text of existing rows can be
                ' overwritten further down, depending on the QR setting in secbit.
                strqry = "SET IDENTITY_INSERT dbo.grdreportsdet ON" & vbCrLf _
                & "INSERT INTO grdreportsdet " & vbCrLf _
                & "(id" & vbCrLf _
                & ",idreport" & vbCrLf _
                & ",idlang" & vbCrLf _
                & ",item" & vbCrLf _
                & ",colname" & vbCrLf _
                & ",rtl" & vbCrLf _
                & ",vis" & vbCrLf _
                & ",fonfirstpageonly" & vbCrLf _
                & ",title" & vbCrLf _
                & ",fontname" & vbCrLf _
                & ",fontcolor" & vbCrLf _
                & ",y" & vbCrLf _
                & ",yflowup" & vbCrLf _
                & ",x" & vbCrLf _
                & ",centerinpage" & vbCrLf _
                & ",fborder" & vbCrLf _
                & ",frotat" & vbCrLf _
                & ",ftitlewidth" & vbCrLf _
                & ",ftitlewrap" & vbCrLf _
                & ",fonfirstpageonlyeng" & vbCrLf _
                & ",rtleng" & vbCrLf _
                & ",titleeng" & vbCrLf _
                & ",fontnameeng" & vbCrLf _
                & ",fontcoloreng" & vbCrLf _
                & ",yeng" & vbCrLf _
                & ",xeng" & vbCrLf _
                & ",fbordereng" & vbCrLf _
                & ",frotateng" & vbCrLf _
                & ",ftitlewidtheng" & vbCrLf _
                & ",ftitlewrapeng" & vbCrLf _
                & ",idprogramitems" & vbCrLf _
                & ",idbranch" & vbCrLf _
                & ",iduser" & vbCrLf _
                & "" & vbCrLf _
                & ")" & vbCrLf _
                & "	  SELECT" & vbCrLf _
                & "id" & vbCrLf _
                & ",idreport" & vbCrLf _
                & ",idlang" & vbCrLf _
                & ",item" & vbCrLf _
                & ",colname" & vbCrLf _
                & ",rtl" & vbCrLf _
                & ",vis" & vbCrLf _
                & ",fonfirstpageonly" & vbCrLf _
                & ",title" & vbCrLf _
                & ",fontname" & vbCrLf _
                & ",fontcolor" & vbCrLf _
                & ",y" & vbCrLf _
                & ",yflowup" & vbCrLf _
                & ",x" & vbCrLf _
                & ",centerinpage" & vbCrLf _
                & ",fborder" & vbCrLf _
                & ",frotat" & vbCrLf _
                & ",ftitlewidth" & vbCrLf _
                & ",ftitlewrap" & vbCrLf _
                & ",fonfirstpageonlyeng" & vbCrLf _
                & ",rtleng" & vbCrLf _
                & ",titleeng" & vbCrLf _
                & ",fontnameeng" & vbCrLf _
                & ",fontcoloreng" & vbCrLf _
                & ",yeng" & vbCrLf _
                & ",xeng" & vbCrLf _
                & ",fbordereng" & vbCrLf _
                & ",frotateng" & vbCrLf _
                & ",ftitlewidtheng" & vbCrLf _
                & ",ftitlewrapeng" & vbCrLf _
                & ",idprogramitems" & vbCrLf _
                & ",idbranch" & vbCrLf _
                & ",iduser" & vbCrLf _
                & vbCrLf _
                & "	  from" & vbCrLf _
                & "	   datachang.dbo.grdreportsdet AS fromtable" & vbCrLf _
                & "      " & vbCrLf _
                & "	  where fromtable.id NOT IN (SELECT id FROM grdreportsdet)" & vbCrLf _
                & "	  SET IDENTITY_INSERT grdreportsdet off" & vbCrLf _
                & vbCrLf
                ' Rows for items 16 and 17 of reports 110, 111, 112, 114 and 115 copied here are
                ' overwritten by the fixed updates at the end of this handler.
                cmd.CommandText = strqry
                cmd.ExecuteNonQuery()

                ' Print settings are matched on id only. A report that already has a local setting
                ' row with another id can therefore end up with two setting rows for the same
                ' idreport, one local and one copied.
                strqry = "SET IDENTITY_INSERT dbo.grdreportsetting ON" & vbCrLf _
                & "INSERT INTO grdreportsetting " & vbCrLf _
                & "(id" & vbCrLf _
                & "      ,idreport" & vbCrLf _
                & "      ,idprinter" & vbCrLf _
                & "      ,freportpagehig" & vbCrLf _
                & "      ,freportpagewidth" & vbCrLf _
                & "      ,freportorintation" & vbCrLf _
                & "      ,freportmargtop" & vbCrLf _
                & "      ,freportmargbot" & vbCrLf _
                & "      ,freportcolname3" & vbCrLf _
                & "      ,freportmargleft" & vbCrLf _
                & "      ,freportmargright" & vbCrLf _
                & "      ,fnumcopyprintrep" & vbCrLf _
                & "      ,fprinttwocol" & vbCrLf _
                & "      ,freportmargtop2" & vbCrLf _
                & "      ,freportpagerol" & vbCrLf _
                & "      ,idprogramitems" & vbCrLf _
                & "      ,idbranch" & vbCrLf _
                & "      ,iduser" & vbCrLf _
                & vbCrLf _
                & ")" & vbCrLf _
                & "	  SELECT" & vbCrLf _
                & "id" & vbCrLf _
                & "      ,idreport" & vbCrLf _
                & "      ,idprinter" & vbCrLf _
                & "      ,freportpagehig" & vbCrLf _
                & "      ,freportpagewidth" & vbCrLf _
                & "      ,freportorintation" & vbCrLf _
                & "      ,freportmargtop" & vbCrLf _
                & "      ,freportmargbot" & vbCrLf _
                & "      ,freportcolname3" & vbCrLf _
                & "      ,freportmargleft" & vbCrLf _
                & "      ,freportmargright" & vbCrLf _
                & "      ,fnumcopyprintrep" & vbCrLf _
                & "      ,fprinttwocol" & vbCrLf _
                & "      ,freportmargtop2" & vbCrLf _
                & "      ,freportpagerol" & vbCrLf _
                & "      ,idprogramitems" & vbCrLf _
                & "      ,idbranch" & vbCrLf _
                & "      ,iduser" & vbCrLf _
                & vbCrLf _
                & "	  from" & vbCrLf _
                & "	   datachang.dbo.grdreportsetting AS fromtable" & vbCrLf _
                & "      " & vbCrLf _
                & "	  where fromtable.id NOT IN (SELECT id FROM grdreportsetting)" & vbCrLf _
                & "	  SET IDENTITY_INSERT grdreportsetting off" & vbCrLf _
                & vbCrLf
                cmd.CommandText = strqry
                cmd.ExecuteNonQuery()

                ' Report logos use the same four-slot layout as barcodelogo, with Arabic and
                ' English positions. Each slot adds a first-page-only flag, and the table carries
                ' no dateentry or rotation values.
                strqry = "SET IDENTITY_INSERT dbo.grdreportslogo ON" & vbCrLf _
                & "INSERT INTO grdreportslogo " & vbCrLf _
                & "(id,idreport" & vbCrLf _
                & "      ,logoprn1" & vbCrLf _
                & "      ,freportlogoonfirstpageonly1" & vbCrLf _
                & "      ,logopath1" & vbCrLf _
                & "      ,freportlogotop1" & vbCrLf _
                & "      ,freportlogoleft1" & vbCrLf _
                & "      ,freportlogowid1" & vbCrLf _
                & "      ,freportlogohig1" & vbCrLf _
                & "      ,logopatheng1" & vbCrLf _
                & "      ,freportlogotopeng1" & vbCrLf _
                & "      ,freportlogolefteng1" & vbCrLf _
                & "      ,freportlogowideng1" & vbCrLf _
                & "      ,freportlogohigeng1" & vbCrLf _
                & "      ,logoprn2" & vbCrLf _
                & "      ,freportlogoonfirstpageonly2" & vbCrLf _
                & "      ,logopath2" & vbCrLf _
                & "      ,freportlogotop2" & vbCrLf _
                & "      ,freportlogoleft2" & vbCrLf _
                & "      ,freportlogowid2" & vbCrLf _
                & "      ,freportlogohig2" & vbCrLf _
                & "      ,logopatheng2" & vbCrLf _
                & "      ,freportlogotopeng2" & vbCrLf _
                & "      ,freportlogolefteng2" & vbCrLf _
                & "      ,freportlogowideng2" & vbCrLf _
                & "      ,freportlogohigeng2" & vbCrLf _
                & "      ,logoprn3" & vbCrLf _
                & "      ,freportlogoonfirstpageonly3" & vbCrLf _
                & "      ,logopath3" & vbCrLf _
                & "      ,freportlogotop3" & vbCrLf _
                & "      ,freportlogoleft3" & vbCrLf _
                & "      ,freportlogowid3" & vbCrLf _
                & "      ,freportlogohig3" & vbCrLf _
                & "      ,logopatheng3" & vbCrLf _
                & "      ,freportlogotopeng3" & vbCrLf _
                & "      ,freportlogolefteng3" & vbCrLf _
                & "      ,freportlogowideng3" & vbCrLf _
                & "      ,freportlogohigeng3" & vbCrLf _
                & "      ,logoprn4" & vbCrLf _
                & "      ,freportlogoonfirstpageonly4" & vbCrLf _
                & "      ,logopath4" & vbCrLf _
                & "      ,freportlogotop4" & vbCrLf _
                & "      ,freportlogoleft4" & vbCrLf _
                & "      ,freportlogowid4" & vbCrLf _
                & "      ,freportlogohig4" & vbCrLf _
                & "      ,logopatheng4" & vbCrLf _
                & "      ,freportlogotopeng4" & vbCrLf _
                & "      ,freportlogolefteng4" & vbCrLf _
                & "      ,freportlogowideng4" & vbCrLf _
                & "      ,freportlogohigeng4" & vbCrLf _
                & "      ,logo1" & vbCrLf _
                & "      ,logo2" & vbCrLf _
                & "      ,logo3" & vbCrLf _
                & "      ,logo4" & vbCrLf _
                & "      ,logoeng1" & vbCrLf _
                & "      ,logoeng2" & vbCrLf _
                & "      ,logoeng3" & vbCrLf _
                & "      ,logoeng4" & vbCrLf _
                & "      ,idprogramitems" & vbCrLf _
                & "      ,idbranch" & vbCrLf _
                & "      ,iduser" & vbCrLf _
                & ")" & vbCrLf _
                & "	  SELECT" & vbCrLf _
                & "id,idreport" & vbCrLf _
                & "      ,logoprn1" & vbCrLf _
                & "      ,freportlogoonfirstpageonly1" & vbCrLf _
                & "      ,logopath1" & vbCrLf _
                & "      ,freportlogotop1" & vbCrLf _
                & "      ,freportlogoleft1" & vbCrLf _
                & "      ,freportlogowid1" & vbCrLf _
                & "      ,freportlogohig1" & vbCrLf _
                & "      ,logopatheng1" & vbCrLf _
                & "      ,freportlogotopeng1" & vbCrLf _
                & "      ,freportlogolefteng1" & vbCrLf _
                & "      ,freportlogowideng1" & vbCrLf _
                & "      ,freportlogohigeng1" & vbCrLf _
                & "      ,logoprn2" & vbCrLf _
                & "      ,freportlogoonfirstpageonly2" & vbCrLf _
                & "      ,logopath2" & vbCrLf _
                & "      ,freportlogotop2" & vbCrLf _
                & "      ,freportlogoleft2" & vbCrLf _
                & "      ,freportlogowid2" & vbCrLf _
                & "      ,freportlogohig2" & vbCrLf _
                & "      ,logopatheng2" & vbCrLf _
                & "      ,freportlogotopeng2" & vbCrLf _
                & "      ,freportlogolefteng2" & vbCrLf _
                & "      ,freportlogowideng2" & vbCrLf _
                & "      ,freportlogohigeng2" & vbCrLf _
                & "      ,logoprn3" & vbCrLf _
                & "      ,freportlogoonfirstpageonly3" & vbCrLf _
                & "      ,logopath3" & vbCrLf _
                & "      ,freportlogotop3" & vbCrLf _
                & "      ,freportlogoleft3" & vbCrLf _
                & "      ,freportlogowid3" & vbCrLf _
                & "      ,freportlogohig3" & vbCrLf _
                & "      ,logopatheng3" & vbCrLf _
                & "      ,freportlogotopeng3" & vbCrLf _
                & "      ,freportlogolefteng3" & vbCrLf _
                & "      ,freportlogowideng3" & vbCrLf _
                & "      ,freportlogohigeng3" & vbCrLf _
                & "      ,logoprn4" & vbCrLf _
                & "      ,freportlogoonfirstpageonly4" & vbCrLf _
                & "      ,logopath4" & vbCrLf _
                & "      ,freportlogotop4" & vbCrLf _
                & "      ,freportlogoleft4" & vbCrLf _
                & "      ,freportlogowid4" & vbCrLf _
                & "      ,freportlogohig4" & vbCrLf _
                & "      ,logopatheng4" & vbCrLf _
                & "      ,freportlogotopeng4" & vbCrLf _
                & "      ,freportlogolefteng4" & vbCrLf _
                & "      ,freportlogowideng4" & vbCrLf _
                & "      ,freportlogohigeng4" & vbCrLf _
                & "      ,logo1" & vbCrLf _
                & "      ,logo2" & vbCrLf _
                & "      ,logo3" & vbCrLf _
                & "      ,logo4" & vbCrLf _
                & "      ,logoeng1" & vbCrLf _
                & "      ,logoeng2" & vbCrLf _
                & "      ,logoeng3" & vbCrLf _
                & "      ,logoeng4" & vbCrLf _
                & "      ,idprogramitems" & vbCrLf _
                & "      ,idbranch" & vbCrLf _
                & "      ,iduser" & vbCrLf _
                & "	  from" & vbCrLf _
                & "	   datachang.dbo.grdreportslogo AS fromtable" & vbCrLf _
                & "      " & vbCrLf _
                & "	  where fromtable.id NOT IN (SELECT id FROM grdreportslogo)" & vbCrLf _
                & "	  SET IDENTITY_INSERT grdreportslogo off" & vbCrLf
                ' Matching is on id only, so an existing logo row with the same id keeps all four
                ' of its local slots and paths.
                cmd.CommandText = strqry
                cmd.ExecuteNonQuery()


                ' SMS options are copied before smsmain because smsmain refers to idsmsopt. The
                ' column list includes the stored SMS login fields, which are copied as they are.
                strqry = "SET IDENTITY_INSERT dbo.smsopt ON" & vbCrLf _
                & "INSERT INTO smsopt " & vbCrLf _
                & "(  " & vbCrLf _
               & "       idprogramitems" & vbCrLf _
               & "      ,idbranch" & vbCrLf _
               & "      ,idsmsopt" & vbCrLf _
               & "      ,furl" & vbCrLf _
               & "      ,fsender" & vbCrLf _
               & "      ,fuser" & vbCrLf _
               & "      ,fpassword" & vbCrLf _
               & "      ,fnumbers" & vbCrLf _
               & "      ,fmessage" & vbCrLf _
               & "      ,fdelay" & vbCrLf _
               & "      ,flang" & vbCrLf _
               & "      ,fmaxstrarb" & vbCrLf _
               & "      ,fmaxstreng" & vbCrLf _
               & "      ,fmobilesender" & vbCrLf _
               & "	 " & vbCrLf _
               & ")" & vbCrLf _
               & "	  SELECT" & vbCrLf _
               & "       idprogramitems" & vbCrLf _
               & "      ,idbranch" & vbCrLf _
               & "      ,idsmsopt" & vbCrLf _
               & "      ,furl" & vbCrLf _
               & "      ,fsender" & vbCrLf _
               & "      ,fuser" & vbCrLf _
               & "      ,fpassword" & vbCrLf _
               & "      ,fnumbers" & vbCrLf _
               & "      ,fmessage" & vbCrLf _
               & "      ,fdelay" & vbCrLf _
               & "      ,flang" & vbCrLf _
               & "      ,fmaxstrarb" & vbCrLf _
               & "      ,fmaxstreng" & vbCrLf _
               & "      ,fmobilesender" & vbCrLf _
               & "	  from" & vbCrLf _
               & "	   datachang.dbo.smsopt AS fromtable" & vbCrLf _
               & "      " & vbCrLf _
               & "	  where fromtable.idsmsopt NOT IN (SELECT idsmsopt FROM smsopt)" & vbCrLf _
               & "	  SET IDENTITY_INSERT smsopt off" & vbCrLf
                ' Only idsmsopt decides whether a row is copied. A local option row with the same
                ' id keeps its own URL, sender and login values.
                cmd.CommandText = strqry
                cmd.ExecuteNonQuery()

                ' smsmain is copied before smsgrdcols because smsgrdcols refers to idsms.
                strqry = "SET IDENTITY_INSERT dbo.smsmain ON" & vbCrLf _
                & "INSERT INTO smsmain " & vbCrLf _
                & "(  " & vbCrLf _
               & "       idprogramitems" & vbCrLf _
               & "      ,idbranch" & vbCrLf _
               & "      ,idsms" & vbCrLf _
               & "      ,idgrd" & vbCrLf _
               & "      ,idsmsopt" & vbCrLf _
               & "      ,idlang" & vbCrLf _
               & "      ,fsmsname" & vbCrLf _
               & "      ,fheader" & vbCrLf _
               & "      ,ffooter" & vbCrLf _
               & "      ,fdbfms" & vbCrLf _
               & "	 " & vbCrLf _
               & ")" & vbCrLf _
               & "	  SELECT" & vbCrLf _
               & "       idprogramitems" & vbCrLf _
               & "      ,idbranch" & vbCrLf _
               & "      ,idsms" & vbCrLf _
               & "      ,idgrd" & vbCrLf _
               & "      ,idsmsopt" & vbCrLf _
               & "      ,idlang" & vbCrLf _
               & "      ,fsmsname" & vbCrLf _
               & "      ,fheader" & vbCrLf _
               & "      ,ffooter" & vbCrLf _
               & "      ,fdbfms" & vbCrLf _
               & "	  from" & vbCrLf _
               & "	   datachang.dbo.smsmain AS fromtable" & vbCrLf _
               & "	  where fromtable.idsms NOT IN (SELECT idsms FROM smsmain)" & vbCrLf _
               & "	  SET IDENTITY_INSERT smsmain off" & vbCrLf
                ' Each message row keeps idgrd and idlang from the reference, so it points at the
                ' grid and text ids as the reference numbers them.
                cmd.CommandText = strqry
                cmd.ExecuteNonQuery()

                ' Column rows refer to idsms, idgrd and idcol. They are copied last of the SMS
                ' tables, so their message row has already been copied earlier in this click.
                strqry = "SET IDENTITY_INSERT dbo.smsgrdcols ON" & vbCrLf _
               & "INSERT INTO smsgrdcols " & vbCrLf _
               & "(  " & vbCrLf _
              & "       id" & vbCrLf _
              & "      ,idprogramitems" & vbCrLf _
              & "      ,idbranch" & vbCrLf _
              & "      ,idsms" & vbCrLf _
              & "      ,idgrd" & vbCrLf _
              & "      ,idcol" & vbCrLf _
              & "      ,flangcolheader" & vbCrLf _
              & "      ,fsort" & vbCrLf _
              & "      ,fheadercol" & vbCrLf _
              & "      ,ffootercol" & vbCrLf _
              & "      ,fheaderfldfun" & vbCrLf _
              & "      ,fldfun" & vbCrLf _
              & "	 " & vbCrLf _
              & ")" & vbCrLf _
              & "	  SELECT" & vbCrLf _
              & "       id" & vbCrLf _
              & "      ,idprogramitems" & vbCrLf _
              & "      ,idbranch" & vbCrLf _
              & "      ,idsms" & vbCrLf _
              & "      ,idgrd" & vbCrLf _
              & "      ,idcol" & vbCrLf _
              & "      ,flangcolheader" & vbCrLf _
              & "      ,fsort" & vbCrLf _
              & "      ,fheadercol" & vbCrLf _
              & "      ,ffootercol" & vbCrLf _
              & "      ,fheaderfldfun" & vbCrLf _
              & "      ,fldfun" & vbCrLf _
              & "	  from" & vbCrLf _
              & "	   datachang.dbo.smsgrdcols AS fromtable" & vbCrLf _
              & "      " & vbCrLf _
              & "	  where fromtable.id NOT IN (SELECT id FROM smsgrdcols)" & vbCrLf _
              & "	  SET IDENTITY_INSERT smsgrdcols off" & vbCrLf
                cmd.CommandText = strqry
                cmd.ExecuteNonQuery()

                ' Copies missing transaction field rows and keeps their ids.
                strqry = "SET IDENTITY_INSERT transactionfld ON" & vbCrLf _
              & "INSERT INTO transactionfld(" & vbCrLf _
              & "       [id]" & vbCrLf _
              & "      ,[idlang]" & vbCrLf _
              & "      ,[idlang2]" & vbCrLf _
              & "      ,[transactionfld]" & vbCrLf _
              & "      ,[ftxt]) " & vbCrLf _
              & "	" & vbCrLf _
              & "	  SELECT" & vbCrLf _
              & "	  [id]" & vbCrLf _
              & "      ,[idlang]" & vbCrLf _
              & "      ,[idlang2]" & vbCrLf _
              & "      ,[transactionfld]" & vbCrLf _
              & "      ,[ftxt]" & vbCrLf _
              & "	  from" & vbCrLf _
              & "	   datachang.dbo.transactionfld AS fromtable" & vbCrLf _
              & "      " & vbCrLf _
              & "	  where fromtable.id NOT IN (SELECT id FROM transactionfld)" & vbCrLf _
              & vbCrLf _
              & "	  SET IDENTITY_INSERT transactionfld off "
                ' Each row refers to two text ids, idlang and idlang2. Both are taken from the
                ' reference exactly as they are.
                cmd.CommandText = strqry
                ' This is the last set-based copy before the permission passes. From here on, the
                ' per-user inserts run row by row through separate connections.
                cmd.ExecuteNonQuery()

                '****************secmnu

                Dim cnn3 As SqlConnection = New SqlConnection(conectstr)
                ' cnn3 opens in its connection string's starting database. The USE on cnn changes
                ' only cnn's own session, so secmnu rows are inserted there, not necessarily in
                ' the database picked in cmbdata.
                cnn3.Open()
                ' cmd3 keeps one statement text and one parameter set. Only the parameter values
                ' change between executions.
                Dim cmd3 As SqlCommand = cnn3.CreateCommand
                cmd3.CommandTimeout = 300

                ' One insert is run for each pair of a sec row and a template row. User, branch
                ' and program item come from the local sec row, and every other value comes from
                ' the reference database's secmnu rows of iduser 1. The key is the user id as text
                ' joined with the menu name, for example 5 and 'mnusales' gives '5mnusales'. Menus
                ' that a user already has are therefore never overwritten. As in the inserts
                ' above, a NULL in the existing keys makes NOT IN match nothing.
                strqry = "INSERT INTO secmnu (" & vbCrLf _
                & "idprogramitems,idbranch,iduser, idlang, mnuname, mnuvis,btnprint,btnexport,groupseek,mnutask,btnhiderow,btnsaveconfiggrdonscreen,cmdsave,cmdeditrow,cmddelet,mnulevel1,mnulevel2,mnulevel3,mnulevel4,idprogram) " & vbCrLf _
                & "select @idprogramitems,@idbranch,@iduser, @idlang, @mnuname, @mnuvis,@btnprint,@btnexport,@groupseek,@mnutask,@btnhiderow,@btnsaveconfiggrdonscreen,@cmdsave,@cmdeditrow,@cmddelet,@mnulevel1,@mnulevel2,@mnulevel3,@mnulevel4,@idprogram  " & vbCrLf _
                & "where CAST(@iduser AS VARCHAR(100))+@mnuname  NOT IN (SELECT CAST(iduser AS VARCHAR(100))+mnuname FROM secmnu) "

                ' Setting the text before the parameters exist is fine, because parameters are
                ' only bound when the command executes.
                cmd3.CommandText = strqry

                ' This query is run three times, once each for secmnu, sectab and secbit. Each
                ' later run needs the previous reader on cnn2 to be closed first.
                cmd2.CommandText = "select idprogramitems,iduser,idbranch from sec "
                ' readersec stays open for the whole secmnu pass. cnn2 can run nothing else until
                ' the reader is closed before the sectab pass.
                Dim readersec As SqlDataReader = cmd2.ExecuteReader
                ' When sec has no rows, no parameters are added and no permissions are copied.
                If readersec.HasRows Then

                    ' Parameters are added only inside this branch. cmd3 is created anew on every
                    ' click, so each name is added exactly once per click.
                    cmd3.Parameters.Add("@idprogramitems", SqlDbType.BigInt)
                    cmd3.Parameters.Add("@idbranch", SqlDbType.BigInt)
                    cmd3.Parameters.Add("@iduser", SqlDbType.BigInt)
                    cmd3.Parameters.Add("@idlang", SqlDbType.BigInt)
                    ' No size is given for the VarChar parameter, so the size follows each value
                    ' assigned to it.
                    cmd3.Parameters.Add("@mnuname", SqlDbType.VarChar)
                    ' A value of another type assigned to a Bit parameter is converted when the
                    ' command runs. A value that cannot be converted makes ExecuteNonQuery throw,
                    ' which ends the whole run through the Catch.
                    cmd3.Parameters.Add("@mnuvis", SqlDbType.Bit)
                    cmd3.Parameters.Add("@btnprint", SqlDbType.Bit)
                    cmd3.Parameters.Add("@btnexport", SqlDbType.Bit)
                    cmd3.Parameters.Add("@groupseek", SqlDbType.Bit)
                    cmd3.Parameters.Add("@mnutask", SqlDbType.Bit)
                    cmd3.Parameters.Add("@btnhiderow", SqlDbType.Bit)
                    cmd3.Parameters.Add("@btnsaveconfiggrdonscreen", SqlDbType.Bit)
                    cmd3.Parameters.Add("@cmdsave", SqlDbType.Bit)
                    cmd3.Parameters.Add("@cmdeditrow", SqlDbType.Bit)
                    cmd3.Parameters.Add("@cmddelet", SqlDbType.Bit)
                    ' Menu level values are sent as 32-bit integers. A template value outside that
                    ' range makes the insert fail and stops the run.
                    cmd3.Parameters.Add("@mnulevel1", SqlDbType.Int)
                    cmd3.Parameters.Add("@mnulevel2", SqlDbType.Int)
                    cmd3.Parameters.Add("@mnulevel3", SqlDbType.Int)
                    cmd3.Parameters.Add("@mnulevel4", SqlDbType.Int)
                    cmd3.Parameters.Add("@idprogram", SqlDbType.BigInt)

                    ' Every sec row is paired with every template row, so the work grows with
                    ' their product. For example, 10 sec rows and 200 template menus give 2000
                    ' insert calls. Each is a separate round trip that commits on its own.
                    While readersec.Read
                        ' The template query on the reference database is run again for every sec
                        ' row. Only one reader can be open on cnnfrom, so any reader still open
                        ' from the previous pass is closed first.
                        cmdfrom.CommandText = "select * from secmnu where iduser=1"
                        ' reader is not a local of this method. On the first pass of a click it
                        ' can still hold the last reader of an earlier pass or an earlier click.
                        If Not IsNothing(reader) Then
                            If Not reader.IsClosed Then
                                reader.Close()
                            End If
                        End If

                        ' The new reader runs on cnnfrom while readersec stays open on cnn2 and
                        ' the inserts go through cnn3. Three connections are busy at once, and
                        ' none of them needs a second open reader.
                        reader = cmdfrom.ExecuteReader
                        ' If iduser 1 has no template rows, this pass inserts nothing for the
                        ' current user and moves on to the next sec row.
                        If reader.HasRows Then
                            Do While reader.Read
                                ' These three values come from the current sec row and stay the
                                ' same for every template row in this pass. Each user therefore
                                ' gets the full template set under their own branch and program
                                ' item.
                                cmd3.Parameters("@idprogramitems").Value = readersec.Item("idprogramitems")
                                cmd3.Parameters("@idbranch").Value = readersec.Item("idbranch")
                                cmd3.Parameters("@iduser").Value = readersec.Item("iduser")
                                ' A NULL in the template row reaches the insert as a SQL NULL.
                                cmd3.Parameters("@idlang").Value = reader.Item("idlang")
                                ' mnuname is half of the duplicate key. A NULL name makes the
                                ' joined key NULL, and NOT IN with a NULL left side never matches,
                                ' so such a template row is never inserted.
                                cmd3.Parameters("@mnuname").Value = reader.Item("mnuname")
                                cmd3.Parameters("@mnuvis").Value = reader.Item("mnuvis")
                                cmd3.Parameters("@btnprint").Value = reader.Item("btnprint")
                                cmd3.Parameters("@btnexport").Value = reader.Item("btnexport")
                                cmd3.Parameters("@groupseek").Value = reader.Item("groupseek")
                                cmd3.Parameters("@mnutask").Value = reader.Item("mnutask")
                                cmd3.Parameters("@btnhiderow").Value = reader.Item("btnhiderow")
                                cmd3.Parameters("@btnsaveconfiggrdonscreen").Value = reader.Item("btnsaveconfiggrdonscreen")
                                cmd3.Parameters("@cmdsave").Value = reader.Item("cmdsave")
                                cmd3.Parameters("@cmdeditrow").Value = reader.Item("cmdeditrow")
                                cmd3.Parameters("@cmddelet").Value = reader.Item("cmddelet")
                                cmd3.Parameters("@mnulevel1").Value = reader.Item("mnulevel1")
                                cmd3.Parameters("@mnulevel2").Value = reader.Item("mnulevel2")
                                cmd3.Parameters("@mnulevel3").Value = reader.Item("mnulevel3")
                                cmd3.Parameters("@mnulevel4").Value = reader.Item("mnulevel4")
                                cmd3.Parameters("@idprogram").Value = reader.Item("idprogram")
                                ' When the key already exists, the SELECT returns no row and
                                ' nothing is inserted, with no error. The key ignores branch and
                                ' program item. If sec holds user 5 twice, with branches 1 and 2,
                                ' the first row inserts '5mnusales' with branch 1. The second row
                                ' then finds that key and inserts nothing.
                                cmd3.ExecuteNonQuery()
                            Loop
                        End If
                    End While
                End If
                ' This closes the last template reader so that cnnfrom is free for the sectab
                ' query.
                reader.Close()
                ' cnn3 is closed right after its own pass. cnn4 and cnn5 stay open until both
                ' later passes have ended.
                cnn3.Close()

                '***********************************************************
                'sectab
                Dim cnn4 As SqlConnection = New SqlConnection(conectstr)
                ' Like cnn3, this opens in the connection string's starting database, so sectab
                ' rows are inserted there.
                cnn4.Open()
                Dim cmd4 As SqlCommand = cnn4.CreateCommand
                cmd4.CommandTimeout = 300

                ' Same pattern as secmnu, but for tab rights. The key is the user id joined with
                ' mnuname.
                strqry = "INSERT INTO sectab (idprogramitems,idbranch,iduser, idlang, mnuname, mnuvis) select @idprogramitems,@idbranch,@iduser, @idlang, @mnuname, @mnuvis  where CAST(@iduser AS VARCHAR(100))+@mnuname  NOT IN (SELECT CAST(iduser AS VARCHAR(100))+mnuname FROM sectab) "

                ' The parameter names match the secmnu pass, but cmd4 is a separate command and
                ' gets its own parameter set below.
                cmd4.CommandText = strqry
                ' cnn2 can hold only one open reader, so the sec reader from the secmnu pass must
                ' be closed before cmd2 runs again.
                readersec.Close()


                ' The same select runs again and returns sec from its first row, so the sectab
                ' pass sees every user again.
                readersec = cmd2.ExecuteReader
                If readersec.HasRows Then

                    ' Only six parameters are needed here, because the sectab insert has no button
                    ' or menu level columns.
                    cmd4.Parameters.Add("@idprogramitems", SqlDbType.BigInt)
                    cmd4.Parameters.Add("@idbranch", SqlDbType.BigInt)
                    cmd4.Parameters.Add("@iduser", SqlDbType.BigInt)
                    cmd4.Parameters.Add("@idlang", SqlDbType.BigInt)
                    cmd4.Parameters.Add("@mnuname", SqlDbType.VarChar)
                    cmd4.Parameters.Add("@mnuvis", SqlDbType.Bit)

                    While readersec.Read
                        ' Every pass sets this text, so cmdfrom stops running the secmnu query
                        ' from the first pass here onward.
                        cmdfrom.CommandText = "select * from sectab where iduser=1"
                        If Not IsNothing(reader) Then
                            If Not reader.IsClosed Then
                                reader.Close()
                            End If
                        End If

                        ' This query runs once per sec row. With 10 users, the same template rows
                        ' are read 10 times from the reference database.
                        reader = cmdfrom.ExecuteReader
                        If reader.HasRows Then
                            Do While reader.Read
                                cmd4.Parameters("@idprogramitems").Value = readersec.Item("idprogramitems")
                                cmd4.Parameters("@idbranch").Value = readersec.Item("idbranch")
                                cmd4.Parameters("@iduser").Value = readersec.Item("iduser")
                                cmd4.Parameters("@idlang").Value = reader.Item("idlang")
                                ' As in the secmnu pass, a NULL mnuname makes the key NULL, and
                                ' that template row is not inserted.
                                cmd4.Parameters("@mnuname").Value = reader.Item("mnuname")
                                cmd4.Parameters("@mnuvis").Value = reader.Item("mnuvis")
                                ' An existing user-and-menu key turns this into a no-op. Tab
                                ' rights a user already has keep their local mnuvis.
                                cmd4.ExecuteNonQuery()
                            Loop
                        End If
                    End While
                End If
                ' This is closed so that the secbit query can use cnnfrom next.
                reader.Close()


                '***********************************************************
                'secbit
                Dim cnn5 As SqlConnection = New SqlConnection(conectstr)
                ' cnn5 also opens in the starting database, so secbit rows are inserted there.
                cnn5.Open()
                Dim cmd5 As SqlCommand = cnn5.CreateCommand
                cmd5.CommandTimeout = 300

                ' Same pattern again, for check rights. Here the key is the user id joined with
                ' chkname, for example 5 and 'chkprint' gives '5chkprint'.
                strqry = "INSERT INTO secbit (idprogramitems,idbranch,iduser,chkbit, chkname) select @idprogramitems,@idbranch,@iduser,@chkbit,@chkname  where CAST(@iduser AS VARCHAR(100))+@chkname  NOT IN (SELECT CAST(iduser AS VARCHAR(100))+chkname FROM secbit) "

                cmd5.CommandText = strqry
                ' readersec from the sectab pass is closed only now, after cmd5 is prepared. cnn2
                ' needs it closed before cmd2 runs again on the line below.
                readersec.Close()


                readersec = cmd2.ExecuteReader
                If readersec.HasRows Then

                    ' A check right is made of five values: the user columns from sec, plus
                    ' chkname and chkbit from the template.
                    cmd5.Parameters.Add("@idprogramitems", SqlDbType.BigInt)
                    cmd5.Parameters.Add("@idbranch", SqlDbType.BigInt)
                    cmd5.Parameters.Add("@iduser", SqlDbType.BigInt)
                    cmd5.Parameters.Add("@chkname", SqlDbType.VarChar)
                    cmd5.Parameters.Add("@chkbit", SqlDbType.Bit)

                    While readersec.Read
                        cmdfrom.CommandText = "select * from secbit where iduser=1"
                        If Not IsNothing(reader) Then
                            If Not reader.IsClosed Then
                                reader.Close()
                            End If
                        End If

                        reader = cmdfrom.ExecuteReader
                        If reader.HasRows Then
                            Do While reader.Read
                                cmd5.Parameters("@idprogramitems").Value = readersec.Item("idprogramitems")
                                cmd5.Parameters("@idbranch").Value = readersec.Item("idbranch")
                                cmd5.Parameters("@iduser").Value = readersec.Item("iduser")
                                ' chkname is the half of the key taken from the template. A NULL
                                ' name is never inserted, for the same reason as in the menu
                                ' passes.
                                cmd5.Parameters("@chkname").Value = reader.Item("chkname")
                                ' chkbit comes from the template user. A new user therefore starts
                                ' with iduser 1's setting for each check.
                                cmd5.Parameters("@chkbit").Value = reader.Item("chkbit")

                                ' An existing user-and-check key inserts nothing, so a check a
                                ' user already has keeps its local chkbit.
                                cmd5.ExecuteNonQuery()
                            Loop
                        End If
                    End While
                End If
                ' This closes the last template reader. cnnfrom itself stays open until the
                ' Finally.
                reader.Close()

                ' With readersec closed, cnn2 has no open reader left. The connection itself is
                ' only closed in the Finally.
                readersec.Close()
                '***********************************************************
                cnn4.Close()
                ' Both permission connections are closed once the last pass is done. Nothing later
                ' uses cmd3, cmd4 or cmd5.
                cnn5.Close()

                ' This new connection opens in the database named in the connection string.
                ' Statements sent through cmd5ass do not follow the USE switch on cnn, while the
                ' statements still sent through cmd later on do.
                Dim cnn5ass As SqlConnection = New SqlConnection(conectstr)
                cnn5ass.Open()
                Dim cmd5ass As SqlCommand = cnn5ass.CreateCommand
                cmd5ass.CommandTimeout = 300

                '*********************************************************

                strqry = "update langmsg set arb=replace(arb,'" & ChrW(160) & "',' '),eng=replace(eng,'" & ChrW(160) & "',' ')"
                ' ChrW(160) is the Unicode no-break space, placed into the SQL text as a literal.
                ' Every langmsg row is updated in both columns. A text such as 10 kg written with
                ' that space becomes 10 kg with a plain space. A second click finds nothing left
                ' to replace but still rewrites every row.
                cmd5ass.CommandText = strqry
                cmd5ass.ExecuteNonQuery()


                ' Runs only when the box is ticked. For each idlang in langchang it replaces both
                ' texts, but only when that Arabic text does not already appear in any langmsg
                ' row. If any langmsg.arb is NULL, NOT IN matches nothing and no text changes.
                If chklangchang.Checked = True Then
                    ' For example, take a langchang row for idlang 40 whose Arabic text is not
                    ' found anywhere in langmsg. Its English and Arabic texts are copied onto row
                    ' 40. If that Arabic text already appears on any row, row 40 included, row 40
                    ' stays unchanged. A second click therefore skips every row the first click
                    ' changed.
                    strqry = "UPDATE langmsg" & vbCrLf _
                   & "SET eng = fromtable.eng,arb = fromtable.arb" & vbCrLf _
                   & "FROM" & vbCrLf _
                   & "datachang.dbo.langchang AS fromtable" & vbCrLf _
                   & "LEFT JOIN langmsg ON fromtable.idlang=langmsg.idlang " & vbCrLf _
                   & "where fromtable.arb not in (select arb from langmsg ) "
                    ' This runs on cnn5ass, so the texts change in the connection string's
                    ' starting database.
                    cmd5ass.CommandText = strqry
                    cmd5ass.ExecuteNonQuery()
                End If


                ' This insert has no IDENTITY_INSERT around it, so it only works while idkinddays
                ' is not an identity column.
                strqry = "INSERT INTO empkinddays (" & vbCrLf _
                & "       idkinddays" & vbCrLf _
                & "      ,fkinddays" & vbCrLf _
                & "      ) " & vbCrLf _
                & "	" & vbCrLf _
                & "	  SELECT" & vbCrLf _
                & "	   idkinddays" & vbCrLf _
                & "      ,fkinddays" & vbCrLf _
                & "      " & vbCrLf _
                & "	  from" & vbCrLf _
                & "	   datachang.dbo.empkinddays AS fromtable" & vbCrLf _
                & "	  where fromtable.idkinddays NOT IN (SELECT idkinddays FROM empkinddays)" & vbCrLf


                ' Rows are matched on idkinddays only. An existing local row with the same id
                ' keeps its own fkinddays.
                cmd5ass.CommandText = strqry
                cmd5ass.ExecuteNonQuery()


                ' Overwrites the display order of every column whose idcol exists in both
                ' databases. It runs on cmd, so it targets the database picked in cmbdata.
                strqry = "UPDATE grdcols" & vbCrLf _
                & "SET coldispindex = fromtable.coldispindex" & vbCrLf _
                & "FROM" & vbCrLf _
                & "datachang.dbo.grdcols AS fromtable" & vbCrLf _
                & "LEFT JOIN grdcols ON fromtable.idcol=grdcols.idcol "
                ' The coltype copy at the start ran before the first USE, in cnn's starting
                ' database, while this copy runs after it. When cmbdata names a different
                ' database, the two copies update grdcols in different databases.
                cmd.CommandText = strqry
                ' A NULL coldispindex in a reference row becomes NULL locally, just as with
                ' coltype.
                cmd.ExecuteNonQuery()


                '******************************qr bar copy invo data if checked in secbit
                Dim qrurlchk As Boolean = False
                ' qrurlchk stays False when there is no matching secbit row or when the value is
                ' NULL. In both of those cases the item copy below runs.
                seekdatarows("select top 1 chkbit from secbit where chkname='chkprint_qr_invodata_insted_url' and chkbit=1 ", 1)

                ' The result of the lookup is read from mseekrowdata, and only a value that is not
                ' Nothing is examined.
                If IsNothing(mseekrowdata) = False Then
                    ' The query keeps only rows with chkbit=1, so any value that passes these
                    ' checks is true. qrurlchk therefore becomes True exactly when such a secbit
                    ' row was found.
                    If IsDBNull(mseekrowdata(0)) = False And IsNothing(mseekrowdata(0)) = False Then
                        ' The Object value is converted to Boolean on assignment.
                        qrurlchk = mseekrowdata(0)
                    End If
                    ' Cleared after reading so that the next lookup does not see this row.
                    mseekrowdata = Nothing
                End If

                ' When the flag is set, local report item texts are kept, so items that users
                ' changed for the QR print are not overwritten by the reference texts.
                If qrurlchk = False Then

                    ' Rows are matched on both idreport and id. Only the item column is
                    ' overwritten, and the layout values are left as they are.
                    strqry = "UPDATE grdreportsdet" & vbCrLf _
                            & "SET item = fromtable.item" & vbCrLf _
                            & "FROM" & vbCrLf _
                            & "datachang.dbo.grdreportsdet AS fromtable" & vbCrLf _
                            & "LEFT JOIN grdreportsdet ON fromtable.idreport=grdreportsdet.idreport and fromtable.id=grdreportsdet.id" & vbCrLf _
                            & "  "
                    ' This runs on cmd, so it updates grdreportsdet in the database picked in
                    ' cmbdata. A NULL item in a reference row becomes NULL locally.
                    cmd.CommandText = strqry
                    cmd.ExecuteNonQuery()

                End If

                ' This matches every column named fqtow in every grid of the database picked in
                ' cmbdata. The old value is not checked, so every click writes 1 again.
                strqry = "UPDATE grdcols" & vbCrLf _
                & "SET colvisdef = 1" & vbCrLf _
                & "where colname='fqtow' "

                cmd.CommandText = strqry
                cmd.ExecuteNonQuery()


                ' Moves report 113 to grid 176 and maps each column of report 114 from its old
                ' idcol to the matching idcol in grid 176, for example 12789 becomes 13974. All
                ' old ids lie between 12789 and 12873 and all new ids between 13960 and 14025.
                ' Because the ranges do not overlap, a second run finds no old ids left and
                ' changes nothing.
                strqry = "update grdmainreports set idgrd=176 where idreportmain=113" & vbCrLf _
                        & vbCrLf _
                        & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13974" & vbCrLf _
                        & " where idreport=114 and idcol=	12789" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14018" & vbCrLf _
                        & " where idreport=114 and idcol=	12792" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13972" & vbCrLf _
                        & " where idreport=114 and idcol=	12822" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13999" & vbCrLf _
                        & " where idreport=114 and idcol=	12849" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14000" & vbCrLf _
                        & " where idreport=114 and idcol=	12850" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14001" & vbCrLf _
                        & " where idreport=114 and idcol=	12851" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13973" & vbCrLf _
                        & " where idreport=114 and idcol=	12825" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13979" & vbCrLf _
                        & " where idreport=114 and idcol=	12802" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13975" & vbCrLf _
                        & " where idreport=114 and idcol=	12808" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13976" & vbCrLf _
                        & " where idreport=114 and idcol=	12797" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13966" & vbCrLf _
                        & " where idreport=114 and idcol=	12798" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13965" & vbCrLf _
                        & " where idreport=114 and idcol=	12814" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14008" & vbCrLf _
                        & " where idreport=114 and idcol=	12841" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14022" & vbCrLf _
                        & " where idreport=114 and idcol=	12805" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13980" & vbCrLf _
                        & " where idreport=114 and idcol=	12806" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13996" & vbCrLf _
                        & " where idreport=114 and idcol=	12820" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13985" & vbCrLf _
                        & " where idreport=114 and idcol=	12828" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14007" & vbCrLf _
                        & " where idreport=114 and idcol=	12818" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13964" & vbCrLf _
                        & " where idreport=114 and idcol=	12810" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13963" & vbCrLf _
                        & " where idreport=114 and idcol=	12819" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13995" & vbCrLf _
                        & " where idreport=114 and idcol=	12799" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13962" & vbCrLf _
                        & " where idreport=114 and idcol=	12812" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13997" & vbCrLf _
                        & " where idreport=114 and idcol=	12852" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13977" & vbCrLf _
                        & " where idreport=114 and idcol=	12839" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13983" & vbCrLf _
                        & " where idreport=114 and idcol=	12830" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14002" & vbCrLf _
                        & " where idreport=114 and idcol=	12800" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13998" & vbCrLf _
                        & " where idreport=114 and idcol=	12831" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13994" & vbCrLf _
                        & " where idreport=114 and idcol=	12834" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14004" & vbCrLf _
                        & " where idreport=114 and idcol=	12847" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14005" & vbCrLf _
                        & " where idreport=114 and idcol=	12848" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13969" & vbCrLf _
                        & " where idreport=114 and idcol=	12832" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13978" & vbCrLf _
                        & " where idreport=114 and idcol=	12833" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14003" & vbCrLf _
                        & " where idreport=114 and idcol=	12829" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14006" & vbCrLf _
                        & " where idreport=114 and idcol=	12807" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14015" & vbCrLf _
                        & " where idreport=114 and idcol=	12836" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13984" & vbCrLf _
                        & " where idreport=114 and idcol=	12826" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13971" & vbCrLf _
                        & " where idreport=114 and idcol=	12824" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14025" & vbCrLf _
                        & " where idreport=114 and idcol=	12873" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14010" & vbCrLf _
                        & " where idreport=114 and idcol=	12816" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13961" & vbCrLf _
                        & " where idreport=114 and idcol=	12804" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13970" & vbCrLf _
                        & " where idreport=114 and idcol=	12821" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14017" & vbCrLf _
                        & " where idreport=114 and idcol=	12791" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14014" & vbCrLf _
                        & " where idreport=114 and idcol=	12837" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14016" & vbCrLf _
                        & " where idreport=114 and idcol=	12823" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14021" & vbCrLf _
                        & " where idreport=114 and idcol=	12842" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14023" & vbCrLf _
                        & " where idreport=114 and idcol=	12840" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14011" & vbCrLf _
                        & " where idreport=114 and idcol=	12835" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13967" & vbCrLf _
                        & " where idreport=114 and idcol=	12843" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14012" & vbCrLf _
                        & " where idreport=114 and idcol=	12838" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13986" & vbCrLf _
                        & " where idreport=114 and idcol=	12801" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14024" & vbCrLf _
                        & " where idreport=114 and idcol=	12864" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13987" & vbCrLf _
                        & " where idreport=114 and idcol=	12813" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14019" & vbCrLf _
                        & " where idreport=114 and idcol=	12794" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14020" & vbCrLf _
                        & " where idreport=114 and idcol=	12827" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13988" & vbCrLf _
                        & " where idreport=114 and idcol=	12796" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13989" & vbCrLf _
                        & " where idreport=114 and idcol=	12817" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13990" & vbCrLf _
                        & " where idreport=114 and idcol=	12809" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13991" & vbCrLf _
                        & " where idreport=114 and idcol=	12811" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13960" & vbCrLf _
                        & " where idreport=114 and idcol=	12793" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13992" & vbCrLf _
                        & " where idreport=114 and idcol=	12815" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13993" & vbCrLf _
                        & " where idreport=114 and idcol=	12803" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14013" & vbCrLf _
                        & " where idreport=114 and idcol=	12795" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	14009" & vbCrLf _
                        & " where idreport=114 and idcol=	12790" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13981" & vbCrLf _
                        & " where idreport=114 and idcol=	12845" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13968" & vbCrLf _
                        & " where idreport=114 and idcol=	12844" & vbCrLf _
                        & "UPDATE dbo.grdreportscols SET idgrd =176,idcol =	13982" & vbCrLf _
                        & " where idreport=114 and idcol=	12846" & vbCrLf


                ' All 66 column updates and the grdmainreports change run as one batch. Each
                ' update is filtered by an old idcol, and no new id falls in the old range. No row
                ' can be moved twice within the batch, whatever the statement order. Report 114
                ' columns copied from the reference earlier in this click are remapped here too.
                cmd.CommandText = strqry
                cmd.ExecuteNonQuery()

                ' Applies the same change to items 16 and 17 of reports 110, 111, 112, 114 and
                ' 115. Item 16 gets column, text id and title, and item 17 only the column name.
                ' Running it again writes the same values.
                strqry = "update grdreportsdet set colname='No_suser',idlang=2684,title='كود فاتورة داخلى' where idreport=110 and item=16" & vbCrLf _
                        & "update grdreportsdet set colname='no_suser' where idreport=110 and item=17" & vbCrLf _
                        & vbCrLf _
                        & "update grdreportsdet set colname='No_suser',idlang=2684,title='كود فاتورة داخلى' where idreport=111 and item=16" & vbCrLf _
                        & "update grdreportsdet set colname='no_suser' where idreport=111 and item=17" & vbCrLf _
                        & vbCrLf _
                        & "update grdreportsdet set colname='No_suser',idlang=2684,title='كود فاتورة داخلى' where idreport=112 and item=16" & vbCrLf _
                        & "update grdreportsdet set colname='no_suser' where idreport=112 and item=17" & vbCrLf _
                        & vbCrLf _
                        & "update grdreportsdet set colname='No_suser',idlang=2684,title='كود فاتورة داخلى' where idreport=114 and item=16" & vbCrLf _
                        & "update grdreportsdet set colname='no_suser' where idreport=114 and item=17" & vbCrLf _
                        & vbCrLf _
                        & "update grdreportsdet set colname='No_suser',idlang=2684,title='كود فاتورة داخلى' where idreport=115 and item=16" & vbCrLf _
                        & "update grdreportsdet set colname='no_suser' where idreport=115 and item=17"
                ' Ten updates run in one batch, two per report, and report 113 is not among them.
                ' A report with no item 16 or 17 is simply skipped by its update.
                cmd.CommandText = strqry
                cmd.ExecuteNonQuery()


                ' The message includes the button's caption, so the user sees which run has
                ' finished.
                MsgBox("تمت العملية " & btnrun.Text)
                ' cnn5ass is closed only after the message box returns, so it stays open while the
                ' box waits for the user.
                cnn5ass.Close()



            Catch ex As Exception
                ' Logs the full exception text under this form's name. The box shows only the
                ' message and its source. Steps that ran before the error stay committed.
                savrerr(Me.Name, ex.ToString)
                ' The message box appears before the Finally runs, so the three connections stay
                ' open until the user dismisses it.
                MsgBox(ex.Message & " " & ex.Source)

            Finally
                ' This runs after the Catch on both paths. Closing cnn ends its session, so the
                ' database switch from the USE batches does not carry over. The next click starts
                ' again in cnn's starting database.
                cnn.Close()
                ' Closing cnn2 also ends any sec reader still open on it.
                cnn2.Close()
                ' Closing cnnfrom ends any template reader still open on it, including one left
                ' open when an error stopped a permission pass.
                cnnfrom.Close()
            End Try
        End If


    End Sub
End Class

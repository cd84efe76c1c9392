' Saves one person for a given branch and program item, either inserting a new person with a row
' in each of seven linked account tables or updating an existing one. A single SqlCommand and one
' parameter collection serve every statement, so each parameter must be added before the first
' statement that names it. Control runs in order: default the name, open a connection and
' transaction, check the person code against existing records, build the parameters, then insert
' or update depending on idperson and the calling form's Name. Finally it commits and returns the
' person id; a code conflict, an insert that returns no row, or any exception yields an empty
' string.
Imports System.Data.SqlClient
Imports System.IO
Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Returns the person id as text on success and "" otherwise; txtmsg is written only when the
    ''' code is already held by someone else, and mfrm is read only for its Name. With a non-empty
    ''' idperson and a form name other than the three tested below, no statement runs, yet the
    ''' transaction still commits and the passed id is returned.
    ''' </summary>
    Public Function addeditperson(txtmsg As TextBox, mfrm As Form, idgroupperson As String, idmandob As String, codeperson As String, codepersonemp As String, codepersonpartners As String, codepersondb As String, codepersondbother As String, codepersoncr As String, codepersoncrother As String, idkindperson As String, idperson As String, person As String, Eperson As String, gov As String, city As String, adres As String, tel1 As String, tel2 As String, tel3 As String, tel4 As String, email As String, pictpath As String, moptwarn As Integer, chkhid As Boolean, chkhidpartners As Boolean, chkhiddb As Boolean, chkhiddbother As Boolean, chkhidcr As Boolean, chkhidcrother As Boolean, chkhidemp As Boolean, _
                            txtnote As String, txtprlist As Integer, txtprlist2 As Integer, txtdballow As String, _
                             cmbkind As String, cmbgrad As String, cmbjob As String, cmbdep As String, iddep As String, cmbsarf As String, idsarf As String, _
                             idshift As String, txtsalary As String, idcashstor As String, idcurrancy As String, txtprcurrancy As String, txtkstslf As String, txtdateend As String, txtnocard As String, chkdisallslf As Boolean, txtdatestart As String, cmbcardkind As String, cmbmalt As String, chkovertime As Boolean, codepersoncurrent As String, chkhidcurrent As Boolean, txtpercentprof As String, txtcontract As String, txtdatecontractstart As String, txtdatecontractend As String, pict As PictureBox, idbranch As Long, idprogramitems As Long, txttaxcard As String, txttaxnofile As String, txtinsuranceno As String, txtp_empcomation As String) As String
        ' A blank or whitespace-only name is stored as "no name", and that replaced value is also
        ' what the duplicate-code check below compares against.
        If Trim(person) = "" Then
            person = "no name"
        End If
        Using cn As New SqlConnection(conectstr)
            cn.Open()
            Dim cmd As SqlCommand = cn.CreateCommand
            ' The 300-second timeout applies to every statement below, because the same command
            ' object is reused for the check, the inserts and the updates.
            cmd.CommandTimeout = 300
            ' One transaction covers the duplicate check and every insert or update below. Only
            ' the Commit at the end makes the writes permanent. Returning before it leaves the
            ' transaction open, and disposing the connection at End Using rolls it back.
            Dim sqlTran As SqlTransaction = cn.BeginTransaction("SampleTransaction")
            ' The catch swallows every exception and returns "", so callers see no message and
            ' cannot tell a database error from a code conflict except by reading txtmsg.
            Try

                cmd.Connection = cn
                ' Enlisting the command in the transaction is required: a command on a connection
                ' with a pending local transaction throws when executed without it.
                cmd.Transaction = sqlTran

                ' Parameters accumulate on the one command and are never cleared. Statements
                ' simply ignore the ones they do not reference, which lets one collection feed the
                ' check query, the eight inserts and both kinds of update.
                cmd.Parameters.AddWithValue("@idgroupperson", idgroupperson)
                cmd.Parameters.AddWithValue("@idbranch", idbranch)
                cmd.Parameters.AddWithValue("@idprogramitems", idprogramitems)

                ' A missing PictureBox and a PictureBox without an image both store NULL. The
                ' image is saved in its own RawFormat, so the stored bytes keep the format it was
                ' loaded in. Only the insert and the full update write fpict; the restricted
                ' update leaves the stored picture unchanged.
                If Not IsNothing(pict) Then
                    If Not pict.Image Is Nothing Then
                        Dim ms As New MemoryStream
                        pict.Image.Save(ms, pict.Image.RawFormat)
                        Dim aImageData As Byte() = ms.GetBuffer

                        Dim param As SqlParameter = New SqlParameter("@fpict", SqlDbType.Image)
                        param.Value = aImageData
                        cmd.Parameters.Add(param)
                    Else
                        Dim param As SqlParameter = New SqlParameter("@fpict", SqlDbType.Image)
                        param.Value = DBNull.Value
                        cmd.Parameters.Add(param)

                    End If
                Else
                    Dim param As SqlParameter = New SqlParameter("@fpict", SqlDbType.Image)
                    param.Value = DBNull.Value
                    cmd.Parameters.Add(param)
                End If

                ' Val returns 0 for empty, non-numeric or zero text, so such codes become NULL.
                ' For example, "" and "abc" become NULL, while "12a" gives Val 12 and is passed on
                ' as the text "12a".
                If Val(codeperson) = 0 Then
                    cmd.Parameters.AddWithValue("@fcodeperson", DBNull.Value)
                Else
                    cmd.Parameters.AddWithValue("@fcodeperson", codeperson)
                End If

                cmd.Parameters.AddWithValue("@idkindperson", idkindperson)


                ' The check is limited to the same person kind, program item and branch. When
                ' codeperson is "0", the parameter above is NULL and "fcodeperson = NULL" matches
                ' no row, so the check passes without finding anything.
                If codeperson <> "" Then
                    cmd.CommandText = "select fcodeperson,fperson,idperson from person where idkindperson=@idkindperson and fcodeperson=@fcodeperson and idprogramitems=@idprogramitems and idbranch=@idbranch "
                    Dim dr As SqlDataReader = cmd.ExecuteReader
                    ' Only the first returned row is examined; if several records share the code,
                    ' the others are not compared.
                    If dr.HasRows Then
                        dr.Read()
                        ' The same code held by a record with the same name, or by the person
                        ' being edited, is accepted, so re-saving or renaming an existing person
                        ' passes. Another name stops the save, shows who holds the code, and
                        ' returns an empty text.
                        If person <> dr("fperson") And dr("idperson").ToString <> idperson Then
                            txtmsg.Text = "محجوز لـ  " & dr("fperson")
                            dr.Close()
                            Return ""
                        End If
                    End If
                    ' The reader must be closed before the command runs again, because one
                    ' connection serves every statement here.
                    dr.Close()
                End If

                ' An empty agent id is stored as NULL rather than as an empty string.
                If idmandob <> "" Then
                    cmd.Parameters.AddWithValue("@idmandob", idmandob)
                Else
                    cmd.Parameters.AddWithValue("@idmandob", DBNull.Value)
                End If

                ' The same Val rule as the person code applies to the six account codes below.
                ' Each one feeds the code column of its own linked table: emp, partners, current,
                ' db, dbother, cr and crother.
                If Val(codepersonemp) = 0 Then
                    cmd.Parameters.AddWithValue("@fcodepersonemp", DBNull.Value)
                Else
                    cmd.Parameters.AddWithValue("@fcodepersonemp", codepersonemp)
                End If

                If Val(codepersonpartners) = 0 Then
                    cmd.Parameters.AddWithValue("@fcodepersonpartners", DBNull.Value)
                Else
                    cmd.Parameters.AddWithValue("@fcodepersonpartners", codepersonpartners)
                End If
                If Val(codepersoncurrent) = 0 Then
                    cmd.Parameters.AddWithValue("@fcodepersoncurrent", DBNull.Value)
                Else
                    cmd.Parameters.AddWithValue("@fcodepersoncurrent", codepersoncurrent)
                End If
                If Val(codepersondb) = 0 Then

                    cmd.Parameters.AddWithValue("@fcodepersondb", DBNull.Value)
                Else
                    cmd.Parameters.AddWithValue("@fcodepersondb", codepersondb)
                End If
                If Val(codepersondbother) = 0 Then
                    cmd.Parameters.AddWithValue("@fcodepersondbother", DBNull.Value)
                Else
                    cmd.Parameters.AddWithValue("@fcodepersondbother", codepersondbother)

                End If
                If Val(codepersoncr) = 0 Then
                    cmd.Parameters.AddWithValue("@fcodepersoncr", DBNull.Value)
                Else
                    cmd.Parameters.AddWithValue("@fcodepersoncr", codepersoncr)
                End If
                If Val(codepersoncrother) = 0 Then
                    cmd.Parameters.AddWithValue("@fcodepersoncrother", DBNull.Value)
                Else
                    cmd.Parameters.AddWithValue("@fcodepersoncrother", codepersoncrother)

                End If
                ' The tax, insurance and commission values are passed as given, with no
                ' empty-to-NULL mapping.
                cmd.Parameters.AddWithValue("@ftaxcard", txttaxcard)
                cmd.Parameters.AddWithValue("@ftaxnofile", txttaxnofile)
                cmd.Parameters.AddWithValue("@finsuranceno", txtinsuranceno)
                cmd.Parameters.AddWithValue("@fp_empcomation", txtp_empcomation)


                cmd.Parameters.AddWithValue("@fperson", person)
                cmd.Parameters.AddWithValue("@fEperson", Eperson)
                cmd.Parameters.AddWithValue("@fgov", gov)
                cmd.Parameters.AddWithValue("@fcity", city)
                cmd.Parameters.AddWithValue("@fadres", adres)
                cmd.Parameters.AddWithValue("@ftel1", tel1)
                cmd.Parameters.AddWithValue("@ftel2", tel2)
                cmd.Parameters.AddWithValue("@ftel3", tel3)
                cmd.Parameters.AddWithValue("@ftel4", tel4)
                cmd.Parameters.AddWithValue("@femail", email)
                cmd.Parameters.AddWithValue("@fpictpath", pictpath)
                cmd.Parameters.AddWithValue("@fwarn", moptwarn)
                cmd.Parameters.AddWithValue("@fhid", chkhid)
                cmd.Parameters.AddWithValue("@fhidemp", chkhidemp)
                cmd.Parameters.AddWithValue("@fhidpartners", chkhidpartners)
                cmd.Parameters.AddWithValue("@fhidcurrent", chkhidcurrent)
                cmd.Parameters.AddWithValue("@fhiddb", chkhiddb)
                cmd.Parameters.AddWithValue("@fhiddbother", chkhiddbother)
                cmd.Parameters.AddWithValue("@fhidcr", chkhidcr)
                cmd.Parameters.AddWithValue("@fhidcrother", chkhidcrother)

                cmd.Parameters.AddWithValue("@fnote", txtnote)
                cmd.Parameters.AddWithValue("@fprlist", txtprlist)
                cmd.Parameters.AddWithValue("@fprlist2", txtprlist2)
                cmd.Parameters.AddWithValue("@fdballow", txtdballow)
                cmd.Parameters.AddWithValue("@fkind", cmbkind)
                cmd.Parameters.AddWithValue("@fgrad", cmbgrad)
                cmd.Parameters.AddWithValue("@fjob", cmbjob)
                cmd.Parameters.AddWithValue("@fdep", cmbdep)
                ' The department id is kept only when both the id and the shown department name
                ' are non-empty. For example, iddep "5" with cmbdep "" stores NULL for iddep,
                ' while fdep still stores "".
                If iddep <> "" And cmbdep <> "" Then
                    cmd.Parameters.AddWithValue("@iddep", iddep)
                Else
                    cmd.Parameters.AddWithValue("@iddep", DBNull.Value)
                End If
                cmd.Parameters.AddWithValue("@fsarf", cmbsarf)
                ' The same both-non-empty rule as the department applies here to idsarf and
                ' cmbsarf.
                If idsarf <> "" And cmbsarf <> "" Then
                    cmd.Parameters.AddWithValue("@idsarf", idsarf)
                Else
                    cmd.Parameters.AddWithValue("@idsarf", DBNull.Value)
                End If
                If idshift <> "" Then
                    cmd.Parameters.AddWithValue("@idshift", idshift)
                Else
                    cmd.Parameters.AddWithValue("@idshift", DBNull.Value)
                End If
                ' fsalary always receives the raw text. The cash store, currency and rate depend
                ' on Val of that text: "1500" passes idcashstor, idcurrancy and txtprcurrancy
                ' through, while "" or "0" stores NULL, NULL and a rate of 0.
                cmd.Parameters.AddWithValue("@fsalary", txtsalary)
                If Val(txtsalary) <> 0 Then
                    cmd.Parameters.AddWithValue("@idcashstor", idcashstor)
                    cmd.Parameters.AddWithValue("@idcurrancy", idcurrancy)
                    cmd.Parameters.AddWithValue("@fprcurrancy", txtprcurrancy)
                Else
                    cmd.Parameters.AddWithValue("@idcashstor", DBNull.Value)

                    cmd.Parameters.AddWithValue("@idcurrancy", DBNull.Value)
                    cmd.Parameters.AddWithValue("@fprcurrancy", 0)
                End If
                cmd.Parameters.AddWithValue("@fkstslf", txtkstslf)
                ' IsDate only tests whether the text parses as a date. The string itself is sent,
                ' and SQL Server converts it; empty or unparsable text becomes NULL. The start
                ' date below follows the same rule.
                If IsDate(txtdateend) Then
                    cmd.Parameters.AddWithValue("@fdateend", txtdateend)
                Else
                    cmd.Parameters.AddWithValue("@fdateend", DBNull.Value)
                End If
                cmd.Parameters.AddWithValue("@fnocard", txtnocard)
                cmd.Parameters.AddWithValue("@fdisallslf", chkdisallslf)
                If IsDate(txtdatestart) Then
                    cmd.Parameters.AddWithValue("@fdatestart", txtdatestart)
                Else
                    cmd.Parameters.AddWithValue("@fdatestart", DBNull.Value)
                End If
                cmd.Parameters.AddWithValue("@fcardkind", cmbcardkind)
                cmd.Parameters.AddWithValue("@fmalt", cmbmalt)
                cmd.Parameters.AddWithValue("@fovertime", chkovertime)

                Dim sqlperson As String
                Dim sqlpersondb As String
                Dim sqlpersonemp As String
                Dim sqlpersondbother As String
                Dim sqlpersonpartners As String
                Dim sqlpersoncr As String

                Dim idpersonreturn As String
                ' For edits, the returned id is the one passed in. For inserts, it is replaced below
                ' by the id the database assigned.
                idpersonreturn = idperson

                ' An empty idperson means a new person; any other value means an edit of that id
                ' within the same program item and branch.
                If idperson = "" Then
                    '------------------------------------------------------------------------------person
                    sqlperson = "INSERT INTO person (idperson,idprogramitems,idbranch,idgroupperson, idmandob,idkindperson, fperson, fEperson, fgov, fcity, fadres, ftel1, ftel2, ftel3, ftel4, femail, fpictpath, fwarn, fhid, fnote, fdballow,fcodeperson,fhidemp,fhiddb,fhiddbother,fhidcr,fhidcrother,fhidcurrent,fhidpartners,fpict,ftaxcard,ftaxnofile,finsuranceno) OUTPUT INSERTED.idperson values((SELECT IIF(NOT MAX(idperson) IS NULL,MAX(idperson)+1,100) FROM person where idprogramitems=@idprogramitems AND idbranch=@idbranch),@idprogramitems,@idbranch,@idgroupperson, @idmandob, @idkindperson, @fperson, @fEperson, @fgov, @fcity, @fadres, @ftel1, @ftel2, @ftel3, @ftel4, @femail, @fpictpath, @fwarn, @fhid, @fnote, @fdballow,@fcodeperson,@fhidemp,@fhiddb,@fhiddbother,@fhidcr,@fhidcrother,@fhidcurrent,@fhidpartners,@fpict,@ftaxcard,@ftaxnofile,@finsuranceno) "

                    ' The new idperson is one more than the highest idperson for this program item
                    ' and branch, or 100 when none exist. For example, a branch whose highest id
                    ' is 157 gets 158, and an empty branch gets 100. OUTPUT INSERTED returns that
                    ' value as a single row.
                    cmd.CommandText = sqlperson
                    Dim rdr As SqlDataReader
                    rdr = cmd.ExecuteReader
                    ' If the insert returns no row, the transaction is rolled back explicitly and
                    ' "" is returned, so none of the linked rows are written.
                    If rdr.HasRows Then
                        rdr.Read()

                        idpersonreturn = rdr.Item("idperson")
                        ' @idperson is added only now because its value comes from the reader.
                        ' Every linked insert below uses it, so it must exist before the reader
                        ' closes and the next statements run.
                        cmd.Parameters.AddWithValue("@idperson", rdr("idperson"))
                        rdr.Close()
                    Else
                        rdr.Close()
                        sqlTran.Rollback()
                        Return ""
                    End If

                    ' Each linked table gets one row keyed by the new idperson, with a fixed
                    ' idpersonaccount: '1' persondb, '2' personemp, '3' persondbother, '4'
                    ' personpartners, '5' personcr, '6' personcrother, '7' personcurrent.
                    ' personemp also carries every employment field prepared above.
                    sqlpersondb = "INSERT INTO persondb (idprogramitems,idbranch,idperson,idpersonaccount,fcodepersondb, fprlist, fprlist2) values(@idprogramitems,@idbranch,@idperson,'1',@fcodepersondb, @fprlist, @fprlist2)"
                    sqlpersonemp = "INSERT INTO personemp (idprogramitems,idbranch,idperson,idpersonaccount,fcodepersonemp,idcashstor, idshift, idcurrancy, fkind, fgrad, fjob,iddep, fdep, idsarf,fsarf, fsalary, fkstslf, fdisallslf, fdatestart, fdateend, fnocard, fcardkind, fmalt, fovertime,fprcurrancy,fp_empcomation) values(@idprogramitems,@idbranch,@idperson,'2',@fcodepersonemp,@idcashstor, @idshift, @idcurrancy, @fkind, @fgrad, @fjob,@iddep, @fdep, @idsarf,@fsarf, @fsalary, @fkstslf, @fdisallslf, @fdatestart, @fdateend, @fnocard, @fcardkind, @fmalt, @fovertime,@fprcurrancy,@fp_empcomation)"
                    sqlpersondbother = "INSERT INTO persondbother (idprogramitems,idbranch,idperson,idpersonaccount,fcodepersondbother) values(@idprogramitems,@idbranch,@idperson,'3',@fcodepersondbother)"
                    sqlpersonpartners = "INSERT INTO personpartners (idprogramitems,idbranch,idperson,idpersonaccount,fcodepersonpartners) values(@idprogramitems,@idbranch,@idperson,'4',@fcodepersonpartners)"
                    sqlpersoncr = "INSERT INTO personcr (idprogramitems,idbranch,idperson,idpersonaccount,fcodepersoncr) values(@idprogramitems,@idbranch,@idperson,'5',@fcodepersoncr)"
                    Dim sqlpersoncrother As String
                    sqlpersoncrother = "INSERT INTO personcrother (idprogramitems,idbranch,idperson,idpersonaccount,fcodepersoncrother) values(@idprogramitems,@idbranch,@idperson,'6',@fcodepersoncrother)"
                    Dim sqlpersoncurrent As String
                    sqlpersoncurrent = "INSERT INTO personcurrent (idprogramitems,idbranch,idperson,idpersonaccount,fcodepersoncurrent) values(@idprogramitems,@idbranch,@idperson,'7',@fcodepersoncurrent)"

                    ' The seven linked inserts run one after another inside the transaction. If
                    ' any one throws, the catch returns "" before the Commit, so none of the
                    ' person's rows are kept.
                    cmd.CommandText = sqlpersondb
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = sqlpersonemp
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = sqlpersondbother
                    cmd.ExecuteNonQuery()

                    cmd.CommandText = sqlpersonpartners
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = sqlpersoncr
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = sqlpersoncrother
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = sqlpersoncurrent
                    cmd.ExecuteNonQuery()

                Else


                    ' The edit path depends on the calling form's Name. "frmdefall" rewrites the
                    ' person row and all seven linked rows; this also replaces the picture, so an
                    ' edit without an image clears the stored one.
                    If mfrm.Name = "frmdefall" Then
                        '-------------------------------------------تعديل
                        cmd.Parameters.AddWithValue("@idperson", idperson)

                        sqlperson = "update person Set fpict=@fpict,idgroupperson=@idgroupperson, idmandob=@idmandob,idkindperson=@idkindperson,fperson=@fperson, fEperson=@fEperson, fgov=@fgov, fcity=@fcity, fadres=@fadres, ftel1=@ftel1, ftel2=@ftel2, ftel3=@ftel3, ftel4=@ftel4, femail=@femail, fpictpath=@fpictpath, fwarn=@fwarn, fhid=@fhid, fnote=@fnote, fdballow=@fdballow,fcodeperson=@fcodeperson,fhidemp=@fhidemp,fhiddb=@fhiddb,fhiddbother=@fhiddbother,fhidcr=@fhidcr,fhidcrother=@fhidcrother,fhidcurrent=@fhidcurrent,fhidpartners=@fhidpartners,ftaxcard=@ftaxcard,ftaxnofile=@ftaxnofile,finsuranceno=@finsuranceno where idperson=@idperson and idprogramitems=@idprogramitems and idbranch=@idbranch "
                        cmd.CommandText = sqlperson
                        cmd.ExecuteNonQuery()

                        ' Each linked update matches on idperson, program item and branch. A
                        ' linked row that does not exist is simply not updated and raises no
                        ' error.
                        sqlpersondb = "update persondb SET fcodepersondb=@fcodepersondb, fprlist=@fprlist, fprlist2=@fprlist2 where idperson=@idperson and idprogramitems=@idprogramitems and idbranch=@idbranch"
                        cmd.CommandText = sqlpersondb
                        cmd.ExecuteNonQuery()

                        sqlpersonemp = "update personemp SET fcodepersonemp=@fcodepersonemp,idcashstor=@idcashstor, idshift=@idshift, idcurrancy=@idcurrancy, fkind=@fkind, fgrad=@fgrad, fjob=@fjob, iddep=@iddep, fdep=@fdep, idsarf=@idsarf,fsarf=@fsarf, fsalary=@fsalary, fkstslf=@fkstslf, fdisallslf=@fdisallslf, fdatestart=@fdatestart, fdateend=@fdateend, fnocard=@fnocard, fcardkind=@fcardkind, fmalt=@fmalt, fovertime=@fovertime,fprcurrancy=@fprcurrancy,fp_empcomation=@fp_empcomation where idperson=@idperson and idprogramitems=@idprogramitems and idbranch=@idbranch"
                        cmd.CommandText = sqlpersonemp
                        cmd.ExecuteNonQuery()
                        sqlpersondbother = "update persondbother SET fcodepersondbother=@fcodepersondbother where idperson=@idperson and idprogramitems=@idprogramitems and idbranch=@idbranch"

                        cmd.CommandText = sqlpersondbother
                        cmd.ExecuteNonQuery()
                        sqlpersonpartners = "update personpartners SET fcodepersonpartners=@fcodepersonpartners where idperson=@idperson and idprogramitems=@idprogramitems and idbranch=@idbranch"

                        cmd.CommandText = sqlpersonpartners
                        cmd.ExecuteNonQuery()
                        sqlpersoncr = "update personcr SET fcodepersoncr=@fcodepersoncr where idperson=@idperson and idprogramitems=@idprogramitems and idbranch=@idbranch"
                        cmd.CommandText = sqlpersoncr
                        cmd.ExecuteNonQuery()
                        Dim sqlpersoncrother As String
                        sqlpersoncrother = "update personcrother SET fcodepersoncrother=@fcodepersoncrother where idperson=@idperson and idprogramitems=@idprogramitems and idbranch=@idbranch"
                        cmd.CommandText = sqlpersoncrother
                        cmd.ExecuteNonQuery()
                        Dim sqlpersoncurrent As String
                        sqlpersoncurrent = "update personcurrent SET fcodepersoncurrent=@fcodepersoncurrent where idperson=@idperson and idprogramitems=@idprogramitems and idbranch=@idbranch"
                        cmd.CommandText = sqlpersoncurrent
                        cmd.ExecuteNonQuery()
                    ElseIf mfrm.Name = "frminputgard" Or mfrm.Name = "frmrest" Then
                        ' These two form names get a narrower update. Only group, agent, code,
                        ' kind, name, governorate, city, address and the first two phones change
                        ' on person, and only fprlist changes on persondb. All other columns, the
                        ' picture and the other linked tables keep their stored values.
                        cmd.Parameters.AddWithValue("@idperson", idperson)
                        '-------------------------------------------- update لمدير الامن
                        sqlperson = "update person SET idgroupperson=@idgroupperson, idmandob=@idmandob, fcodeperson=@fcodeperson, idkindperson=@idkindperson, fperson=@fperson, fgov=@fgov, fcity=@fcity, fadres=@fadres, ftel1=@ftel1, ftel2=@ftel2 where idperson=@idperson and idprogramitems=@idprogramitems and idbranch=@idbranch"

                        cmd.CommandText = sqlperson
                        cmd.ExecuteNonQuery()
                        sqlpersondb = "Update persondb SET  fprlist=@fprlist where idperson=@idperson and idprogramitems=@idprogramitems and idbranch=@idbranch"
                        cmd.CommandText = sqlpersondb
                        cmd.ExecuteNonQuery()

                    End If
                End If
                ' Commit makes every statement run above permanent together. It is reached only
                ' when no statement has thrown and no early return was taken.
                sqlTran.Commit()

                ' For an insert this is the id produced by OUTPUT INSERTED; for an edit it is the
                ' id passed in.
                Return idpersonreturn

            Catch ex As Exception
                ' The transaction is not committed on this path, so the writes made so far are
                ' discarded when the connection is disposed.
                Return ""
            End Try
        End Using

    End Function
End Class

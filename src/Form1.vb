' A Windows form that prepares a SQL Server connection on load. It reads an instance name and
' password from a file named "instant" in the current directory, falling back to built-in
' defaults. It takes a database name from the first "al*.mdf" file there, calls chkattachserver
' and fills the program-items combo. Typing in the server box hides the action buttons until the
' server is confirmed again. The fields hold SQL text, per-unit values and connection/command
' pairs.
Imports System.Data.SqlClient

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Giduser As String = ""

    ''' <summary>
    ''' Each lookup query returns the display text first and the id second, and limits rows to
    ''' fvis=1; the branch query also needs deleted=0.
    ''' </summary>
    Dim gmysqlstor As String = "select fstor,idstor from stor where fvis=1 "
    Dim gmysqlcurrancy As String = "select fcurrancy,currancy.idcurrancy,fprcurrancy,fcurrancyfrac,fcurrancysymbol
from currancy 
left join currancymain on currancymain.idcurrancymain=currancy.idcurrancymain
where currancy.fvis=1 "
    Dim gmysqlbranch As String = "select fbranch,branch.idbranch from branch 
left join branchmain on branchmain.idbranch=branch.idbranch
where branch.deleted=0 and branch.fvis=1 "
    Dim gmysqlkindperson As String = "Select fkindperson, idkindperson from kindperson "
    Dim gmysqlgroupperson As String = "select fgroupperson,idgroupperson from groupperson "
    Dim Gservice As Boolean = False
    Dim Gchkrased As Boolean
    Dim Gser As Boolean
    Dim Gexpdate As Boolean
    Dim Gnumdim As Integer = 0
    Dim Gnum As Double
    Dim Gdep, Gwid, Ghig As Double
    Dim Gdarb As Double
    Dim Gpr_rpolicy As Integer = 0
    Dim Gratpr_r1 As Double
    Dim Gratpr_r2 As Double
    Dim Gratpr_r3 As Double
    Dim Gratpr_r4 As Double
    Dim Gratpr_r5 As Double
    Dim Grat_gomhor As Double
    Dim Grat_mandob As Double
    Dim Gtaxp As Double
    Dim Gpr_spolicy As Integer = 0
    Dim Gqu_tow As Boolean
    Dim Galarm_w As Boolean
    Dim Galarm_s As Boolean

    Dim Gftxtalarm_s As String

    Dim Gpdis_w As Double
    Dim Gefect_w As String
    Dim Gpotherdis_w As Double
    Dim Gpdis_s1 As Double
    Dim Gpdis_s2 As Double
    Dim Gpdis_s3 As Double
    Dim Gpdis_s4 As Double
    Dim Gpdis_s5 As Double
    Dim Gpotherdis_s As Double
    Dim Gfmodel As String = ""
    Dim Gfnote As String = ""
    Dim Gfqunit1_max As Double
    Dim Gfqunit1_min As Double
    Dim Gefect_s As String
    Dim Gshowpr_sd_s As Boolean
    Dim Gshowpdis_s As Boolean
    Dim Gshowpotherdis_s As Boolean
    Dim Gshowpr_sd_w As Boolean
    Dim Gshowpdis_w As Boolean
    Dim Gshowpotherdis_w As Boolean
    Dim Gshowtaxp As Boolean
    Dim Gidpersonnew As String = ""
    Dim Gidpersonnew2 As String = ""
    Dim Gidpersonnew3 As String = ""


    ''' <summary>
    ''' Three groups of six Double fields, one group per suffix un1, un2 and un3, all starting at 0.
    ''' </summary>
    Dim mpr_r1un1 As Double = 0
    Dim mpr_r2un1 As Double = 0
    Dim mpr_r3un1 As Double = 0
    Dim mpr_r4un1 As Double = 0
    Dim mpr_r5un1 As Double = 0
    Dim mpr_marketun1 As Double = 0

    Dim mpr_r1un2 As Double = 0
    Dim mpr_r2un2 As Double = 0
    Dim mpr_r3un2 As Double = 0
    Dim mpr_r4un2 As Double = 0
    Dim mpr_r5un2 As Double = 0
    Dim mpr_marketun2 As Double = 0

    Dim mpr_r1un3 As Double = 0
    Dim mpr_r2un3 As Double = 0
    Dim mpr_r3un3 As Double = 0
    Dim mpr_r4un3 As Double = 0
    Dim mpr_r5un3 As Double = 0
    Dim mpr_marketun3 As Double = 0
    Dim conectstrfrom As String = ""
    Dim conectstr As String = ""
    ''' <summary>
    ''' Taken once, lowercased, when the form object is built, so later changes to the working
    ''' directory do not move the "instant" or mdf lookups.
    ''' </summary>
    Dim Gcurdir As String = LCase(CurDir())
    Private mseekrowdata() As String
    Private reader As SqlDataReader
    Dim Gserverinstant As String = "SQLAPPSRV"
    Public Gserverinstantpass As String = "<db-password>"

    Dim Connseekdatarows As SqlConnection
    Dim cmdseekdatarows As SqlCommand

    Dim Connsavenew As SqlConnection
    Dim cmdsavenew As SqlCommand

    Dim Conngetid As SqlConnection
    Dim cmdgetid As SqlCommand

    Dim Conninsertintomain As SqlConnection
    Dim cmdinsertintomain As SqlCommand
    Dim Conninsertintomain2 As SqlConnection
    Dim cmdinsertintomain2 As SqlCommand


    Dim Connupdatemaindet As SqlConnection
    Dim cmdupdatemaindet As SqlCommand
    Dim ConnGetcodes As SqlConnection
    Dim cmdGetcodes As SqlCommand
    Dim Connsavecodes As SqlConnection
    Dim cmdsavecodes As SqlCommand
    ''' <summary>
    ''' Copies rows from datachang.dbo.mainitems into mainitem by matching code to
    ''' extracode.fcodeunit and itemname to fname across the maindet, mainfarz, mainsize, maincolor
    ''' and main chain. A row is inserted only when both lookups matched, with fixed values for
    ''' unit, flags and prices. The batch then sets every maindet.fcombin to 0 and then to 2 for
    ''' each iddet that now appears in mainitem.
    ''' </summary>
    Dim mmm As Object = "insert into mainitem (idprogramitems ,idbranch        ,iddet          ,idunit,idstor      ,iddetitem         ,idunititem,fquntity  ,fpr_s     ,iduser  ,dateentry,autodate,fbkgun1,fbkgun2,fbkgun3,fvtax,fpvtax,fpotherdis,fpdis,fpr_sd,fpr_c,fqtow,fbouns,fbkg,fdet)
                    select          @idprogramitems ,@idbranch       ,extracode.iddet,1     ,@idstor     ,xmaindet.iddetitem,1         ,mfrom.qu_s,mfrom.pr_s,@iduser ,GETDATE(),GETDATE(),1     ,1      ,1      ,0    ,0     ,0         ,0    ,0     ,0    ,0    ,0     ,0   ,''     from 
    datachang.dbo.mainitems mfrom 
    left join extracode on extracode.fcodeunit=mfrom.code
    
    left join (select fname,iddet as iddetitem from maindet
                left join mainfarz on mainfarz.idfarz=maindet.idfarz
    			left join mainsize on mainsize.idsize=mainfarz.idsize
    			left join maincolor on maincolor.idcolor=mainsize.idcolor
    			left join main on main.idname=maincolor.idname
    		)xmaindet on xmaindet.fname=mfrom.itemname
    		
    		where not iddet is null and not iddetitem is null
    
update maindet set fcombin=0
UPDATE maindet
   SET maindet.fcombin = 2
  FROM maindet P
  JOIN (select iddet from mainitem group by iddet)xmainitem   ON     xmainitem.iddet = p.iddet "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Defaults are restored first, so a missing or empty "instant" file leaves them in place.
        Gserverinstant = "SQLAPPSRV"
        Gserverinstantpass = "<db-password>"


        If System.IO.File.Exists(Gcurdir & "\instant") Then
            Dim lines As String()
            lines = System.IO.File.ReadAllLines(Gcurdir & "\instant")
            ' Line one gives the instance name, and a blank line falls back to the default; for
            ' example "SRV1" followed by a blank line gives instance SRV1 with the default
            ' password.
            If Not (lines.Count() < 1) Then
                Gserverinstant = lines(0)
                If Trim(Gserverinstant) = "" Then Gserverinstant = "SQLAPPSRV"
            End If
            ' The password is read only when the file has exactly two lines; with three or more
            ' lines the default password stays.
            If lines.Count() = 2 Then
                Gserverinstantpass = lines(1)
                If Trim(Gserverinstantpass) = "" Then Gserverinstantpass = "<db-password>"
            End If


        End If
        Dim lines2 As String()
        If System.IO.File.Exists(Gcurdir & "\dataprog") Then
            lines2 = System.IO.File.ReadAllLines(Gcurdir & "\dataprog")
        End If

        CenterToScreen()
        ' When started from a UNC path such as \\host\share, the form stops here, so no mdf scan,
        ' chkattachserver call or combo fill happens.
        If Mid(Application.StartupPath, 1, 2) = "\\" Then
            Exit Sub
        End If
        Dim mdffiles() As String = System.IO.Directory.GetFiles(Gcurdir, "al*.mdf")
        Dim mdbname As String = ""
        ' Only the first match is used because of Exit For. For "c:\data\al2020.mdf", Mid drops
        ' the first character and leaves ":\data\al2020.mdf". Removing ".mdf" then gives
        ' ":\data\al2020", and stripping backslashes, dots, colons and spaces gives "dataal2020".
        For Each line In mdffiles
            txtfile.Text = line
            mdbname = Mid(line, 2)
            mdbname = Replace(LCase(mdbname), ".mdf", "")
            mdbname = mdbname.Replace("\", "").Replace(".", "").Replace(":", "").Replace(" ", "")

            cmbdata.Text = mdbname
            Exit For
        Next
        chkattachserver()
        ' Visible program items, with the name first and the id second, go to Combofill2 for the
        ' search combo.
        Dim strsql As String = "select fprogramitems,programitems.idprogramitems  from programitems 
where  programitems.fvis=1 "
        Combofill2(strsql, cmbprogramitemsseek, 0, 2)


    End Sub

    Private Sub txtserver_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtserver.TextChanged

    End Sub
    ''' <summary>
    ''' Any keypress hides run and create, so they cannot be used with an edited server name until
    ''' btnserverok is clicked again.
    ''' </summary>
    Private Sub txtserver_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtserver.KeyPress
        btnserverok.Visible = False
        btnrun.Visible = False
        btncreate.Visible = False
    End Sub


    ''' <summary>
    ''' Also reveals btncert and btnment, which the server-box keypress does not hide.
    ''' </summary>
    Private Sub btnserverok_Click(sender As System.Object, e As System.EventArgs) Handles btnserverok.Click
        btnrun.Visible = True
        btncreate.Visible = True
        btncert.Visible = True
        btnment.Visible = True
    End Sub

    ''' <summary>
    ''' Runs the same check that Form1_Load performs, so it can be repeated on demand.
    ''' </summary>
    Private Sub btnchkserver_Click(sender As System.Object, e As System.EventArgs) Handles btnchkserver.Click
        chkattachserver()
    End Sub


End Class

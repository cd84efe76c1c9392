Partial Class Form1
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.txtserver = New System.Windows.Forms.TextBox()
        Me.cmbdata = New System.Windows.Forms.ComboBox()
        Me.txtfile = New System.Windows.Forms.TextBox()
        Me.btnchkserver = New System.Windows.Forms.Button()
        Me.btnserverok = New System.Windows.Forms.Button()
        Me.cmbdatafrom = New System.Windows.Forms.ComboBox()
        Me.txtfilefrom = New System.Windows.Forms.TextBox()
        Me.lbldata = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblserver = New System.Windows.Forms.Label()
        Me.lblfile = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnrun = New System.Windows.Forms.Button()
        Me.btncreate = New System.Windows.Forms.Button()
        Me.btnimportfromexcel = New System.Windows.Forms.Button()
        Me.idprogramitemsseek = New System.Windows.Forms.Label()
        Me.lblprogramitemsseek = New System.Windows.Forms.Label()
        Me.cmbprogramitemsseek = New System.Windows.Forms.ComboBox()
        Me.txtmsg = New System.Windows.Forms.TextBox()
        Me.lblbranchseek = New System.Windows.Forms.Label()
        Me.cmbbranchseek = New System.Windows.Forms.ComboBox()
        Me.idbranchseek = New System.Windows.Forms.Label()
        Me.btngard = New System.Windows.Forms.Button()
        Me.btndbcr = New System.Windows.Forms.Button()
        Me.Btnperson = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbstorseek = New System.Windows.Forms.ComboBox()
        Me.lblstorseek = New System.Windows.Forms.Label()
        Me.idstorseek = New System.Windows.Forms.Label()
        Me.lblcurrancyseek = New System.Windows.Forms.Label()
        Me.Cmbcurrancyseek = New System.Windows.Forms.ComboBox()
        Me.idcurrancyseek = New System.Windows.Forms.Label()
        Me.txtalah = New System.Windows.Forms.TextBox()
        Me.btnspical = New System.Windows.Forms.Button()
        Me.btnupdatemaindetbranch = New System.Windows.Forms.Button()
        Me.btnupprocmohsen = New System.Windows.Forms.Button()
        Me.btngrdcols = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.lblshowstor = New System.Windows.Forms.Label()
        Me.chkenteriddet = New System.Windows.Forms.CheckBox()
        Me.chkenterexdate = New System.Windows.Forms.CheckBox()
        Me.btncert = New System.Windows.Forms.Button()
        Me.btnchek = New System.Windows.Forms.Button()
        Me.optdbcr1 = New System.Windows.Forms.RadioButton()
        Me.optdbcr2 = New System.Windows.Forms.RadioButton()
        Me.optamana2 = New System.Windows.Forms.RadioButton()
        Me.optamana1 = New System.Windows.Forms.RadioButton()
        Me.btndbdueamana = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.optfirstked1 = New System.Windows.Forms.RadioButton()
        Me.optfirstked0 = New System.Windows.Forms.RadioButton()
        Me.btnmainitemtomanfforms = New System.Windows.Forms.Button()
        Me.lblnumupdatedversion = New System.Windows.Forms.Label()
        Me.chkautoupdate = New System.Windows.Forms.CheckBox()
        Me.btnment = New System.Windows.Forms.Button()
        Me.chklangchang = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtserver
        '
        Me.txtserver.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtserver.Font = New System.Drawing.Font("Times New Roman", 12.75!, System.Drawing.FontStyle.Bold)
        Me.txtserver.Location = New System.Drawing.Point(281, 12)
        Me.txtserver.Name = "txtserver"
        Me.txtserver.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtserver.Size = New System.Drawing.Size(223, 20)
        Me.txtserver.TabIndex = 964
        Me.txtserver.Text = "."
        '
        'cmbdata
        '
        Me.cmbdata.Enabled = False
        Me.cmbdata.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbdata.Font = New System.Drawing.Font("Times New Roman", 12.75!, System.Drawing.FontStyle.Bold)
        Me.cmbdata.FormattingEnabled = True
        Me.cmbdata.Location = New System.Drawing.Point(150, 67)
        Me.cmbdata.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbdata.Name = "cmbdata"
        Me.cmbdata.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbdata.Size = New System.Drawing.Size(355, 27)
        Me.cmbdata.TabIndex = 966
        Me.cmbdata.TabStop = False
        Me.cmbdata.Text = "melrario"
        '
        'txtfile
        '
        Me.txtfile.BackColor = System.Drawing.SystemColors.Control
        Me.txtfile.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtfile.Enabled = False
        Me.txtfile.Font = New System.Drawing.Font("Times New Roman", 12.75!, System.Drawing.FontStyle.Bold)
        Me.txtfile.Location = New System.Drawing.Point(150, 39)
        Me.txtfile.Name = "txtfile"
        Me.txtfile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtfile.Size = New System.Drawing.Size(354, 20)
        Me.txtfile.TabIndex = 965
        Me.txtfile.Text = "melrario.mdf"
        '
        'btnchkserver
        '
        Me.btnchkserver.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnchkserver.BackColor = System.Drawing.Color.Transparent
        Me.btnchkserver.BackgroundImage = CType(resources.GetObject("btnchkserver.BackgroundImage"), System.Drawing.Image)
        Me.btnchkserver.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnchkserver.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.btnchkserver.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.btnchkserver.Location = New System.Drawing.Point(191, 7)
        Me.btnchkserver.Name = "btnchkserver"
        Me.btnchkserver.Size = New System.Drawing.Size(35, 29)
        Me.btnchkserver.TabIndex = 967
        Me.btnchkserver.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnchkserver.UseVisualStyleBackColor = False
        '
        'btnserverok
        '
        Me.btnserverok.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnserverok.BackColor = System.Drawing.Color.Transparent
        Me.btnserverok.BackgroundImage = CType(resources.GetObject("btnserverok.BackgroundImage"), System.Drawing.Image)
        Me.btnserverok.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnserverok.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.btnserverok.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.btnserverok.Location = New System.Drawing.Point(232, 8)
        Me.btnserverok.Name = "btnserverok"
        Me.btnserverok.Size = New System.Drawing.Size(32, 28)
        Me.btnserverok.TabIndex = 968
        Me.btnserverok.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnserverok.UseVisualStyleBackColor = False
        Me.btnserverok.Visible = False
        '
        'cmbdatafrom
        '
        Me.cmbdatafrom.Enabled = False
        Me.cmbdatafrom.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbdatafrom.Font = New System.Drawing.Font("Times New Roman", 12.75!, System.Drawing.FontStyle.Bold)
        Me.cmbdatafrom.FormattingEnabled = True
        Me.cmbdatafrom.Location = New System.Drawing.Point(150, 125)
        Me.cmbdatafrom.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbdatafrom.Name = "cmbdatafrom"
        Me.cmbdatafrom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbdatafrom.Size = New System.Drawing.Size(355, 27)
        Me.cmbdatafrom.TabIndex = 971
        Me.cmbdatafrom.TabStop = False
        Me.cmbdatafrom.Text = "melrariofrom"
        Me.cmbdatafrom.Visible = False
        '
        'txtfilefrom
        '
        Me.txtfilefrom.BackColor = System.Drawing.SystemColors.Control
        Me.txtfilefrom.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtfilefrom.Enabled = False
        Me.txtfilefrom.Font = New System.Drawing.Font("Times New Roman", 12.75!, System.Drawing.FontStyle.Bold)
        Me.txtfilefrom.Location = New System.Drawing.Point(150, 97)
        Me.txtfilefrom.Name = "txtfilefrom"
        Me.txtfilefrom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtfilefrom.Size = New System.Drawing.Size(354, 20)
        Me.txtfilefrom.TabIndex = 970
        Me.txtfilefrom.Text = "melrariofrom.mdf"
        Me.txtfilefrom.Visible = False
        '
        'lbldata
        '
        Me.lbldata.BackColor = System.Drawing.Color.Transparent
        Me.lbldata.Font = New System.Drawing.Font("Times New Roman", 12.75!, System.Drawing.FontStyle.Bold)
        Me.lbldata.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.lbldata.Location = New System.Drawing.Point(508, 67)
        Me.lbldata.Name = "lbldata"
        Me.lbldata.Size = New System.Drawing.Size(104, 27)
        Me.lbldata.TabIndex = 972
        Me.lbldata.Text = "قاعدة البيانات"
        Me.lbldata.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Times New Roman", 12.75!, System.Drawing.FontStyle.Bold)
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.Label1.Location = New System.Drawing.Point(508, 125)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 27)
        Me.Label1.TabIndex = 973
        Me.Label1.Text = "قاعدة البيانات"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label1.Visible = False
        '
        'lblserver
        '
        Me.lblserver.BackColor = System.Drawing.Color.Transparent
        Me.lblserver.Font = New System.Drawing.Font("Times New Roman", 12.75!, System.Drawing.FontStyle.Bold)
        Me.lblserver.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.lblserver.Location = New System.Drawing.Point(508, 12)
        Me.lblserver.Name = "lblserver"
        Me.lblserver.Size = New System.Drawing.Size(104, 20)
        Me.lblserver.TabIndex = 974
        Me.lblserver.Text = "السيرفر"
        Me.lblserver.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblfile
        '
        Me.lblfile.BackColor = System.Drawing.Color.Transparent
        Me.lblfile.Font = New System.Drawing.Font("Times New Roman", 12.75!, System.Drawing.FontStyle.Bold)
        Me.lblfile.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.lblfile.Location = New System.Drawing.Point(507, 40)
        Me.lblfile.Name = "lblfile"
        Me.lblfile.Size = New System.Drawing.Size(104, 20)
        Me.lblfile.TabIndex = 975
        Me.lblfile.Text = "الملف"
        Me.lblfile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Times New Roman", 12.75!, System.Drawing.FontStyle.Bold)
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.Label3.Location = New System.Drawing.Point(506, 102)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(104, 20)
        Me.Label3.TabIndex = 977
        Me.Label3.Text = "الملف"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label3.Visible = False
        '
        'btnrun
        '
        Me.btnrun.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnrun.Location = New System.Drawing.Point(41, 163)
        Me.btnrun.Name = "btnrun"
        Me.btnrun.Size = New System.Drawing.Size(216, 34)
        Me.btnrun.TabIndex = 978
        Me.btnrun.Text = "تحديث بيانات السجلات"
        Me.btnrun.UseVisualStyleBackColor = True
        Me.btnrun.Visible = False
        '
        'btncreate
        '
        Me.btncreate.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btncreate.Location = New System.Drawing.Point(281, 163)
        Me.btncreate.Name = "btncreate"
        Me.btncreate.Size = New System.Drawing.Size(216, 34)
        Me.btncreate.TabIndex = 979
        Me.btncreate.Text = "تعديل الهيكل"
        Me.btncreate.UseVisualStyleBackColor = True
        Me.btncreate.Visible = False
        '
        'btnimportfromexcel
        '
        Me.btnimportfromexcel.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnimportfromexcel.Location = New System.Drawing.Point(387, 361)
        Me.btnimportfromexcel.Name = "btnimportfromexcel"
        Me.btnimportfromexcel.Size = New System.Drawing.Size(200, 34)
        Me.btnimportfromexcel.TabIndex = 980
        Me.btnimportfromexcel.Text = "تسجيل الاصناف"
        Me.btnimportfromexcel.UseVisualStyleBackColor = True
        Me.btnimportfromexcel.Visible = False
        '
        'idprogramitemsseek
        '
        Me.idprogramitemsseek.BackColor = System.Drawing.SystemColors.Control
        Me.idprogramitemsseek.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.idprogramitemsseek.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.idprogramitemsseek.Location = New System.Drawing.Point(45, 299)
        Me.idprogramitemsseek.Name = "idprogramitemsseek"
        Me.idprogramitemsseek.Size = New System.Drawing.Size(66, 26)
        Me.idprogramitemsseek.TabIndex = 981
        Me.idprogramitemsseek.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblprogramitemsseek
        '
        Me.lblprogramitemsseek.BackColor = System.Drawing.Color.Transparent
        Me.lblprogramitemsseek.Font = New System.Drawing.Font("Times New Roman", 12.75!, System.Drawing.FontStyle.Bold)
        Me.lblprogramitemsseek.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblprogramitemsseek.Location = New System.Drawing.Point(509, 287)
        Me.lblprogramitemsseek.Name = "lblprogramitemsseek"
        Me.lblprogramitemsseek.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblprogramitemsseek.Size = New System.Drawing.Size(104, 27)
        Me.lblprogramitemsseek.TabIndex = 1026
        Me.lblprogramitemsseek.Text = "النشاط"
        Me.lblprogramitemsseek.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbprogramitemsseek
        '
        Me.cmbprogramitemsseek.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbprogramitemsseek.Font = New System.Drawing.Font("Times New Roman", 12.75!, System.Drawing.FontStyle.Bold)
        Me.cmbprogramitemsseek.FormattingEnabled = True
        Me.cmbprogramitemsseek.Location = New System.Drawing.Point(116, 290)
        Me.cmbprogramitemsseek.Name = "cmbprogramitemsseek"
        Me.cmbprogramitemsseek.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmbprogramitemsseek.Size = New System.Drawing.Size(387, 27)
        Me.cmbprogramitemsseek.TabIndex = 1025
        Me.cmbprogramitemsseek.TabStop = False
        '
        'txtmsg
        '
        Me.txtmsg.AllowDrop = True
        Me.txtmsg.BackColor = System.Drawing.SystemColors.Control
        Me.txtmsg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtmsg.Font = New System.Drawing.Font("Times New Roman", 12.75!, System.Drawing.FontStyle.Bold)
        Me.txtmsg.ForeColor = System.Drawing.Color.Red
        Me.txtmsg.Location = New System.Drawing.Point(12, 217)
        Me.txtmsg.Name = "txtmsg"
        Me.txtmsg.Size = New System.Drawing.Size(637, 27)
        Me.txtmsg.TabIndex = 1027
        Me.txtmsg.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtmsg.Visible = False
        '
        'lblbranchseek
        '
        Me.lblbranchseek.BackColor = System.Drawing.Color.Transparent
        Me.lblbranchseek.Font = New System.Drawing.Font("Times New Roman", 12.75!, System.Drawing.FontStyle.Bold)
        Me.lblbranchseek.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblbranchseek.Location = New System.Drawing.Point(509, 323)
        Me.lblbranchseek.Name = "lblbranchseek"
        Me.lblbranchseek.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblbranchseek.Size = New System.Drawing.Size(100, 30)
        Me.lblbranchseek.TabIndex = 1049
        Me.lblbranchseek.Text = "الفرع"
        Me.lblbranchseek.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbbranchseek
        '
        Me.cmbbranchseek.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbbranchseek.Font = New System.Drawing.Font("Times New Roman", 12.75!, System.Drawing.FontStyle.Bold)
        Me.cmbbranchseek.FormattingEnabled = True
        Me.cmbbranchseek.Location = New System.Drawing.Point(116, 326)
        Me.cmbbranchseek.Name = "cmbbranchseek"
        Me.cmbbranchseek.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmbbranchseek.Size = New System.Drawing.Size(387, 27)
        Me.cmbbranchseek.TabIndex = 1048
        Me.cmbbranchseek.TabStop = False
        '
        'idbranchseek
        '
        Me.idbranchseek.BackColor = System.Drawing.SystemColors.Control
        Me.idbranchseek.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.idbranchseek.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.idbranchseek.Location = New System.Drawing.Point(45, 334)
        Me.idbranchseek.Name = "idbranchseek"
        Me.idbranchseek.Size = New System.Drawing.Size(66, 27)
        Me.idbranchseek.TabIndex = 1050
        Me.idbranchseek.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btngard
        '
        Me.btngard.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btngard.Location = New System.Drawing.Point(347, 492)
        Me.btngard.Name = "btngard"
        Me.btngard.Size = New System.Drawing.Size(274, 34)
        Me.btngard.TabIndex = 1051
        Me.btngard.Text = "تسجيل ارصدة بضاعة اول المدة"
        Me.btngard.UseVisualStyleBackColor = True
        Me.btngard.Visible = False
        '
        'btndbcr
        '
        Me.btndbcr.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btndbcr.Location = New System.Drawing.Point(22, 492)
        Me.btndbcr.Name = "btndbcr"
        Me.btndbcr.Size = New System.Drawing.Size(274, 34)
        Me.btndbcr.TabIndex = 1053
        Me.btndbcr.Text = "تسجيل ارصدة الاشخاص اول المدة"
        Me.btndbcr.UseVisualStyleBackColor = True
        Me.btndbcr.Visible = False
        '
        'Btnperson
        '
        Me.Btnperson.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btnperson.Location = New System.Drawing.Point(57, 361)
        Me.Btnperson.Name = "Btnperson"
        Me.Btnperson.Size = New System.Drawing.Size(200, 34)
        Me.Btnperson.TabIndex = 1052
        Me.Btnperson.Text = "تسجيل الاشخاض"
        Me.Btnperson.UseVisualStyleBackColor = True
        Me.Btnperson.Visible = False
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label2.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(201, 217)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label2.Size = New System.Drawing.Size(272, 27)
        Me.Label2.TabIndex = 1054
        Me.Label2.Text = "استيراد بيانات من ملف اكسل"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label4.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label4.Location = New System.Drawing.Point(201, 131)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label4.Size = New System.Drawing.Size(272, 27)
        Me.Label4.TabIndex = 1055
        Me.Label4.Text = "تعديل قاعدة البيانات"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbstorseek
        '
        Me.cmbstorseek.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbstorseek.Font = New System.Drawing.Font("Times New Roman", 12.75!, System.Drawing.FontStyle.Bold)
        Me.cmbstorseek.FormattingEnabled = True
        Me.cmbstorseek.Location = New System.Drawing.Point(384, 535)
        Me.cmbstorseek.Name = "cmbstorseek"
        Me.cmbstorseek.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmbstorseek.Size = New System.Drawing.Size(203, 27)
        Me.cmbstorseek.TabIndex = 1057
        Me.cmbstorseek.TabStop = False
        '
        'lblstorseek
        '
        Me.lblstorseek.BackColor = System.Drawing.Color.Transparent
        Me.lblstorseek.Font = New System.Drawing.Font("Times New Roman", 12.75!, System.Drawing.FontStyle.Bold)
        Me.lblstorseek.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.lblstorseek.Location = New System.Drawing.Point(587, 528)
        Me.lblstorseek.Name = "lblstorseek"
        Me.lblstorseek.Size = New System.Drawing.Size(62, 28)
        Me.lblstorseek.TabIndex = 1056
        Me.lblstorseek.Text = "المخزن"
        Me.lblstorseek.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'idstorseek
        '
        Me.idstorseek.BackColor = System.Drawing.SystemColors.Control
        Me.idstorseek.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.idstorseek.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.idstorseek.Location = New System.Drawing.Point(330, 535)
        Me.idstorseek.Name = "idstorseek"
        Me.idstorseek.Size = New System.Drawing.Size(54, 28)
        Me.idstorseek.TabIndex = 1058
        Me.idstorseek.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblcurrancyseek
        '
        Me.lblcurrancyseek.BackColor = System.Drawing.Color.Transparent
        Me.lblcurrancyseek.Font = New System.Drawing.Font("Times New Roman", 12.75!, System.Drawing.FontStyle.Bold)
        Me.lblcurrancyseek.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblcurrancyseek.Location = New System.Drawing.Point(260, 535)
        Me.lblcurrancyseek.Name = "lblcurrancyseek"
        Me.lblcurrancyseek.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblcurrancyseek.Size = New System.Drawing.Size(51, 26)
        Me.lblcurrancyseek.TabIndex = 1059
        Me.lblcurrancyseek.Text = "العملة"
        Me.lblcurrancyseek.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Cmbcurrancyseek
        '
        Me.Cmbcurrancyseek.Font = New System.Drawing.Font("Times New Roman", 12.75!, System.Drawing.FontStyle.Bold)
        Me.Cmbcurrancyseek.Location = New System.Drawing.Point(68, 535)
        Me.Cmbcurrancyseek.Name = "Cmbcurrancyseek"
        Me.Cmbcurrancyseek.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Cmbcurrancyseek.Size = New System.Drawing.Size(186, 27)
        Me.Cmbcurrancyseek.TabIndex = 1060
        '
        'idcurrancyseek
        '
        Me.idcurrancyseek.BackColor = System.Drawing.SystemColors.Control
        Me.idcurrancyseek.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.idcurrancyseek.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.idcurrancyseek.Location = New System.Drawing.Point(12, 537)
        Me.idcurrancyseek.Name = "idcurrancyseek"
        Me.idcurrancyseek.Size = New System.Drawing.Size(50, 26)
        Me.idcurrancyseek.TabIndex = 1061
        Me.idcurrancyseek.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtalah
        '
        Me.txtalah.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtalah.Font = New System.Drawing.Font("Times New Roman", 12.75!, System.Drawing.FontStyle.Bold)
        Me.txtalah.Location = New System.Drawing.Point(5, 3)
        Me.txtalah.Name = "txtalah"
        Me.txtalah.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtalah.Size = New System.Drawing.Size(116, 27)
        Me.txtalah.TabIndex = 1062
        Me.txtalah.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtalah.UseSystemPasswordChar = True
        Me.txtalah.Visible = False
        '
        'btnspical
        '
        Me.btnspical.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnspical.Location = New System.Drawing.Point(591, 217)
        Me.btnspical.Name = "btnspical"
        Me.btnspical.Size = New System.Drawing.Size(58, 27)
        Me.btnspical.TabIndex = 1063
        Me.btnspical.Text = "خطير"
        Me.btnspical.UseVisualStyleBackColor = True
        Me.btnspical.Visible = False
        '
        'btnupdatemaindetbranch
        '
        Me.btnupdatemaindetbranch.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnupdatemaindetbranch.Location = New System.Drawing.Point(14, 251)
        Me.btnupdatemaindetbranch.Name = "btnupdatemaindetbranch"
        Me.btnupdatemaindetbranch.Size = New System.Drawing.Size(244, 27)
        Me.btnupdatemaindetbranch.TabIndex = 1064
        Me.btnupdatemaindetbranch.Text = "تسجيل الاصناف فى جدول حد الطلب والاقصى"
        Me.btnupdatemaindetbranch.UseVisualStyleBackColor = True
        Me.btnupdatemaindetbranch.Visible = False
        '
        'btnupprocmohsen
        '
        Me.btnupprocmohsen.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnupprocmohsen.Location = New System.Drawing.Point(347, 217)
        Me.btnupprocmohsen.Name = "btnupprocmohsen"
        Me.btnupprocmohsen.Size = New System.Drawing.Size(240, 27)
        Me.btnupprocmohsen.TabIndex = 1065
        Me.btnupprocmohsen.Text = "تسريع حساب متوسط الشراء"
        Me.btnupprocmohsen.UseVisualStyleBackColor = True
        Me.btnupprocmohsen.Visible = False
        '
        'btngrdcols
        '
        Me.btngrdcols.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btngrdcols.Location = New System.Drawing.Point(260, 218)
        Me.btngrdcols.Name = "btngrdcols"
        Me.btngrdcols.Size = New System.Drawing.Size(84, 27)
        Me.btngrdcols.TabIndex = 1066
        Me.btngrdcols.Text = "grdcols"
        Me.btngrdcols.UseVisualStyleBackColor = True
        Me.btngrdcols.Visible = False
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(297, 365)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(58, 27)
        Me.Button1.TabIndex = 1067
        Me.Button1.UseVisualStyleBackColor = True
        '
        'lblshowstor
        '
        Me.lblshowstor.BackColor = System.Drawing.SystemColors.Control
        Me.lblshowstor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblshowstor.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblshowstor.Location = New System.Drawing.Point(330, 528)
        Me.lblshowstor.Name = "lblshowstor"
        Me.lblshowstor.Size = New System.Drawing.Size(306, 48)
        Me.lblshowstor.TabIndex = 1068
        Me.lblshowstor.Text = "انقر هنا  لادخال كل البضاعة فى مخزن واحد او سيتم تسجيل كل بضاعة بمخزنها فى الاك" &
    "سيل وتعريف المخزن تلقائى"
        Me.lblshowstor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkenteriddet
        '
        Me.chkenteriddet.AutoSize = True
        Me.chkenteriddet.Location = New System.Drawing.Point(526, 248)
        Me.chkenteriddet.Name = "chkenteriddet"
        Me.chkenteriddet.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkenteriddet.Size = New System.Drawing.Size(125, 17)
        Me.chkenteriddet.TabIndex = 1069
        Me.chkenteriddet.Text = "كود الصنف من المدينة"
        Me.chkenteriddet.UseVisualStyleBackColor = True
        '
        'chkenterexdate
        '
        Me.chkenterexdate.AutoSize = True
        Me.chkenterexdate.Location = New System.Drawing.Point(472, 266)
        Me.chkenterexdate.Name = "chkenterexdate"
        Me.chkenterexdate.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkenterexdate.Size = New System.Drawing.Size(179, 17)
        Me.chkenterexdate.TabIndex = 1070
        Me.chkenterexdate.Text = "تسجيل تاريخ الصلاحية من المدينة"
        Me.chkenterexdate.UseVisualStyleBackColor = True
        '
        'btncert
        '
        Me.btncert.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btncert.Location = New System.Drawing.Point(514, 163)
        Me.btncert.Name = "btncert"
        Me.btncert.Size = New System.Drawing.Size(68, 34)
        Me.btncert.TabIndex = 1071
        Me.btncert.Text = "Cert"
        Me.btncert.UseVisualStyleBackColor = True
        Me.btncert.Visible = False
        '
        'btnchek
        '
        Me.btnchek.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnchek.Location = New System.Drawing.Point(428, 442)
        Me.btnchek.Name = "btnchek"
        Me.btnchek.Size = New System.Drawing.Size(193, 38)
        Me.btnchek.TabIndex = 1072
        Me.btnchek.Text = "تسجيل اوراق تجارية"
        Me.btnchek.UseVisualStyleBackColor = True
        Me.btnchek.Visible = False
        '
        'optdbcr1
        '
        Me.optdbcr1.AutoSize = True
        Me.optdbcr1.Checked = True
        Me.optdbcr1.Location = New System.Drawing.Point(347, 444)
        Me.optdbcr1.Name = "optdbcr1"
        Me.optdbcr1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.optdbcr1.Size = New System.Drawing.Size(75, 17)
        Me.optdbcr1.TabIndex = 1073
        Me.optdbcr1.TabStop = True
        Me.optdbcr1.Text = "اوراق قبض"
        Me.optdbcr1.UseVisualStyleBackColor = True
        '
        'optdbcr2
        '
        Me.optdbcr2.AutoSize = True
        Me.optdbcr2.Location = New System.Drawing.Point(347, 464)
        Me.optdbcr2.Name = "optdbcr2"
        Me.optdbcr2.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.optdbcr2.Size = New System.Drawing.Size(69, 17)
        Me.optdbcr2.TabIndex = 1074
        Me.optdbcr2.Text = "اوراق دفع"
        Me.optdbcr2.UseVisualStyleBackColor = True
        '
        'optamana2
        '
        Me.optamana2.AutoSize = True
        Me.optamana2.Location = New System.Drawing.Point(18, 31)
        Me.optamana2.Name = "optamana2"
        Me.optamana2.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.optamana2.Size = New System.Drawing.Size(51, 17)
        Me.optamana2.TabIndex = 1077
        Me.optamana2.Text = "صادرة"
        Me.optamana2.UseVisualStyleBackColor = True
        '
        'optamana1
        '
        Me.optamana1.AutoSize = True
        Me.optamana1.Checked = True
        Me.optamana1.Location = New System.Drawing.Point(18, 11)
        Me.optamana1.Name = "optamana1"
        Me.optamana1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.optamana1.Size = New System.Drawing.Size(47, 17)
        Me.optamana1.TabIndex = 1076
        Me.optamana1.TabStop = True
        Me.optamana1.Text = "واردة"
        Me.optamana1.UseVisualStyleBackColor = True
        '
        'btndbdueamana
        '
        Me.btndbdueamana.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btndbdueamana.Location = New System.Drawing.Point(103, 442)
        Me.btndbdueamana.Name = "btndbdueamana"
        Me.btndbdueamana.Size = New System.Drawing.Size(193, 38)
        Me.btndbdueamana.TabIndex = 1075
        Me.btndbdueamana.Text = "تسجيل ايصالات امانة"
        Me.btndbdueamana.UseVisualStyleBackColor = True
        Me.btndbdueamana.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optamana1)
        Me.GroupBox1.Controls.Add(Me.optamana2)
        Me.GroupBox1.Location = New System.Drawing.Point(7, 433)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(86, 52)
        Me.GroupBox1.TabIndex = 1078
        Me.GroupBox1.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.optfirstked1)
        Me.GroupBox2.Controls.Add(Me.optfirstked0)
        Me.GroupBox2.Location = New System.Drawing.Point(7, 386)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(622, 52)
        Me.GroupBox2.TabIndex = 1080
        Me.GroupBox2.TabStop = False
        '
        'optfirstked1
        '
        Me.optfirstked1.Checked = True
        Me.optfirstked1.Location = New System.Drawing.Point(7, 11)
        Me.optfirstked1.Name = "optfirstked1"
        Me.optfirstked1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.optfirstked1.Size = New System.Drawing.Size(594, 17)
        Me.optfirstked1.TabIndex = 1076
        Me.optfirstked1.TabStop = True
        Me.optfirstked1.Text = "تسجل الاوراق التجارية فى قائمة القيد الافتتاحى أول المدة  (اذا  تم استيراد ارصدة" &
    " الاشخاص بالاجمالى شاملة الورق)"
        Me.optfirstked1.UseVisualStyleBackColor = True
        '
        'optfirstked0
        '
        Me.optfirstked0.Location = New System.Drawing.Point(2, 31)
        Me.optfirstked0.Name = "optfirstked0"
        Me.optfirstked0.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.optfirstked0.Size = New System.Drawing.Size(599, 17)
        Me.optfirstked0.TabIndex = 1077
        Me.optfirstked0.Text = "تسجل الاوراق التجارية بدون قائمة القيد الافتتاحى أول المدة  (اذا  تم استيراد ارص" &
    "دة الاشخاص بالصافى بعد خصم الورق)"
        Me.optfirstked0.UseVisualStyleBackColor = True
        '
        'btnmainitemtomanfforms
        '
        Me.btnmainitemtomanfforms.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnmainitemtomanfforms.Location = New System.Drawing.Point(264, 252)
        Me.btnmainitemtomanfforms.Name = "btnmainitemtomanfforms"
        Me.btnmainitemtomanfforms.Size = New System.Drawing.Size(192, 27)
        Me.btnmainitemtomanfforms.TabIndex = 1081
        Me.btnmainitemtomanfforms.Text = "تحويل بنود التجميع الى نماذج تصنيع"
        Me.btnmainitemtomanfforms.UseVisualStyleBackColor = True
        Me.btnmainitemtomanfforms.Visible = False
        '
        'lblnumupdatedversion
        '
        Me.lblnumupdatedversion.BackColor = System.Drawing.SystemColors.Control
        Me.lblnumupdatedversion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblnumupdatedversion.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblnumupdatedversion.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblnumupdatedversion.Location = New System.Drawing.Point(34, 58)
        Me.lblnumupdatedversion.Name = "lblnumupdatedversion"
        Me.lblnumupdatedversion.Size = New System.Drawing.Size(66, 26)
        Me.lblnumupdatedversion.TabIndex = 1082
        Me.lblnumupdatedversion.Text = "915"
        Me.lblnumupdatedversion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkautoupdate
        '
        Me.chkautoupdate.AutoSize = True
        Me.chkautoupdate.Checked = True
        Me.chkautoupdate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkautoupdate.Location = New System.Drawing.Point(6, 36)
        Me.chkautoupdate.Name = "chkautoupdate"
        Me.chkautoupdate.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkautoupdate.Size = New System.Drawing.Size(138, 17)
        Me.chkautoupdate.TabIndex = 1083
        Me.chkautoupdate.Text = "تحديث الهيكل والسجلات"
        Me.chkautoupdate.UseVisualStyleBackColor = True
        '
        'btnment
        '
        Me.btnment.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnment.Location = New System.Drawing.Point(12, 107)
        Me.btnment.Name = "btnment"
        Me.btnment.Size = New System.Drawing.Size(122, 34)
        Me.btnment.TabIndex = 1084
        Me.btnment.Text = "حذف التعارض"
        Me.btnment.UseVisualStyleBackColor = True
        Me.btnment.Visible = False
        '
        'chklangchang
        '
        Me.chklangchang.AutoSize = True
        Me.chklangchang.Location = New System.Drawing.Point(520, 195)
        Me.chklangchang.Name = "chklangchang"
        Me.chklangchang.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chklangchang.Size = New System.Drawing.Size(75, 17)
        Me.chklangchang.TabIndex = 1085
        Me.chklangchang.Text = "langchang"
        Me.chklangchang.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(658, 582)
        Me.Controls.Add(Me.chklangchang)
        Me.Controls.Add(Me.btnment)
        Me.Controls.Add(Me.chkautoupdate)
        Me.Controls.Add(Me.lblnumupdatedversion)
        Me.Controls.Add(Me.btnmainitemtomanfforms)
        Me.Controls.Add(Me.btndbdueamana)
        Me.Controls.Add(Me.optdbcr2)
        Me.Controls.Add(Me.optdbcr1)
        Me.Controls.Add(Me.btnchek)
        Me.Controls.Add(Me.btncert)
        Me.Controls.Add(Me.chkenterexdate)
        Me.Controls.Add(Me.chkenteriddet)
        Me.Controls.Add(Me.lblshowstor)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.btngrdcols)
        Me.Controls.Add(Me.btnupprocmohsen)
        Me.Controls.Add(Me.btnupdatemaindetbranch)
        Me.Controls.Add(Me.btnspical)
        Me.Controls.Add(Me.txtalah)
        Me.Controls.Add(Me.idcurrancyseek)
        Me.Controls.Add(Me.lblcurrancyseek)
        Me.Controls.Add(Me.Cmbcurrancyseek)
        Me.Controls.Add(Me.idstorseek)
        Me.Controls.Add(Me.cmbstorseek)
        Me.Controls.Add(Me.lblstorseek)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btndbcr)
        Me.Controls.Add(Me.Btnperson)
        Me.Controls.Add(Me.btngard)
        Me.Controls.Add(Me.lblbranchseek)
        Me.Controls.Add(Me.cmbbranchseek)
        Me.Controls.Add(Me.idbranchseek)
        Me.Controls.Add(Me.txtmsg)
        Me.Controls.Add(Me.lblprogramitemsseek)
        Me.Controls.Add(Me.cmbprogramitemsseek)
        Me.Controls.Add(Me.idprogramitemsseek)
        Me.Controls.Add(Me.btnimportfromexcel)
        Me.Controls.Add(Me.btncreate)
        Me.Controls.Add(Me.btnrun)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblserver)
        Me.Controls.Add(Me.lblfile)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lbldata)
        Me.Controls.Add(Me.cmbdatafrom)
        Me.Controls.Add(Me.txtfilefrom)
        Me.Controls.Add(Me.btnchkserver)
        Me.Controls.Add(Me.btnserverok)
        Me.Controls.Add(Me.txtserver)
        Me.Controls.Add(Me.cmbdata)
        Me.Controls.Add(Me.txtfile)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "Form1"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Text = "Form1"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class

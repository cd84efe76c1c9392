Partial Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtserver As System.Windows.Forms.TextBox
    Friend WithEvents cmbdata As System.Windows.Forms.ComboBox
    Friend WithEvents txtfile As System.Windows.Forms.TextBox
    Friend WithEvents btnchkserver As System.Windows.Forms.Button
    Friend WithEvents btnserverok As System.Windows.Forms.Button
    Friend WithEvents cmbdatafrom As System.Windows.Forms.ComboBox
    Friend WithEvents txtfilefrom As System.Windows.Forms.TextBox
    Friend WithEvents lbldata As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblserver As System.Windows.Forms.Label
    Friend WithEvents lblfile As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnrun As System.Windows.Forms.Button
    Friend WithEvents btncreate As System.Windows.Forms.Button
    Friend WithEvents btnimportfromexcel As System.Windows.Forms.Button
    Friend WithEvents idprogramitemsseek As System.Windows.Forms.Label
    Friend WithEvents lblprogramitemsseek As System.Windows.Forms.Label
    Friend WithEvents cmbprogramitemsseek As System.Windows.Forms.ComboBox
    Friend WithEvents txtmsg As System.Windows.Forms.TextBox
    Friend WithEvents lblbranchseek As System.Windows.Forms.Label
    Friend WithEvents cmbbranchseek As System.Windows.Forms.ComboBox
    Friend WithEvents idbranchseek As System.Windows.Forms.Label
    Friend WithEvents btngard As System.Windows.Forms.Button
    Friend WithEvents btndbcr As System.Windows.Forms.Button
    Friend WithEvents Btnperson As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbstorseek As System.Windows.Forms.ComboBox
    Friend WithEvents lblstorseek As System.Windows.Forms.Label
    Friend WithEvents idstorseek As System.Windows.Forms.Label
    Friend WithEvents lblcurrancyseek As System.Windows.Forms.Label
    Friend WithEvents Cmbcurrancyseek As System.Windows.Forms.ComboBox
    Friend WithEvents idcurrancyseek As System.Windows.Forms.Label
    Friend WithEvents txtalah As System.Windows.Forms.TextBox
    Friend WithEvents btnspical As System.Windows.Forms.Button
    Friend WithEvents btnupdatemaindetbranch As System.Windows.Forms.Button
    Friend WithEvents btnupprocmohsen As System.Windows.Forms.Button
    Friend WithEvents btngrdcols As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lblshowstor As System.Windows.Forms.Label
    Friend WithEvents chkenteriddet As System.Windows.Forms.CheckBox
    Friend WithEvents chkenterexdate As System.Windows.Forms.CheckBox
    Friend WithEvents btncert As System.Windows.Forms.Button
    Friend WithEvents btnchek As System.Windows.Forms.Button
    Friend WithEvents optdbcr1 As System.Windows.Forms.RadioButton
    Friend WithEvents optdbcr2 As System.Windows.Forms.RadioButton
    Friend WithEvents optamana2 As System.Windows.Forms.RadioButton
    Friend WithEvents optamana1 As System.Windows.Forms.RadioButton
    Friend WithEvents btndbdueamana As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents optfirstked1 As System.Windows.Forms.RadioButton
    Friend WithEvents optfirstked0 As System.Windows.Forms.RadioButton
    Friend WithEvents btnmainitemtomanfforms As System.Windows.Forms.Button
    Friend WithEvents lblnumupdatedversion As System.Windows.Forms.Label
    Friend WithEvents chkautoupdate As System.Windows.Forms.CheckBox
    Friend WithEvents btnment As System.Windows.Forms.Button
    Friend WithEvents chklangchang As System.Windows.Forms.CheckBox

    Public Enum enum_dbcr As Integer
        autono = 0
        famount = 1
        fperson = 2
        fdate = 3
        fnote = 4
    End Enum
End Class

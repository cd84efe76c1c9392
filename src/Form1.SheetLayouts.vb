' Defines enumerations on the form that give names to zero-based integer positions in several
' record layouts, so code can refer to a field by name instead of by number. Some enums set each
' value explicitly; others leave Visual Basic to number each member one above the member before
' it, so inserting or reordering a member there shifts every later value.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    Enum enum_defsanf
        ''' <summary>
        ''' fcount is 82, the same value as codeun3. It therefore equals the highest position, not
        ''' the number of positions (83, from 0 to 82); Visual Basic allows the duplicate value.
        ''' </summary>
        fcount = 82

        code = 0
        code2 = 1
        name = 2
        color = 3
        farz = 4
        kind = 5
        un1 = 6
        un2 = 7
        qu2 = 8
        vis = 9
        pr_run1 = 10
        pr_r2un1 = 11
        pr_r3un1 = 12
        pr_run2 = 13
        pr_r2un2 = 14
        pr_r3un2 = 15
        p = 16
        p2 = 17
        p3 = 18
        company = 19
        REMm = 20
        firstunit = 21
        taxprcent = 22
        da_expopt = 23
        salebycode = 24
        qu_max = 25
        qu_min = 26
        pict = 27
        alarm = 28
        txtalarm = 29
        company2 = 30
        company3 = 31
        stor = 32
        vaw = 33
        prcentw = 34
        efectw = 35
        vas = 36
        prcents = 37
        efects = 38
        codecomp = 39
        nomodel = 40
        media = 41
        marg = 42
        qu_s2 = 43
        chk = 44
        pr_r4un1 = 45
        pr_r4un2 = 46
        pr_r5un1 = 47
        pr_r5un2 = 48
        pr_r6un1 = 49
        pr_r6un2 = 50
        pr_r7un1 = 51
        pr_r7un2 = 52
        pr_r8un1 = 53
        pr_r8un2 = 54
        pr_r9un1 = 55
        pr_r9un2 = 56
        pr_r10un1 = 57
        pr_r10un2 = 58
        pr_s = 59
        pr_s2 = 60
        ser = 61
        codeun2 = 62
        storadd = 63
        shortcode = 64
        d2w = 65
        d2s = 66
        aimname = 67
        evaluepolicy = 68
        pr_sa = 69
        prminut = 70
        engname = 71
        place = 72
        pr_r2 = 73
        pr_r3 = 74
        pr_rforqu_s = 75
        Prnparcode = 76
        exported = 77
        size = 78
        un3 = 79
        qu3 = 80
        pr_run3 = 81
        codeun3 = 82


    End Enum

    ''' <summary>
    ''' No member has an explicit value, so no is 0 and fnote is 14.
    ''' </summary>
    Enum enum_grdchek
        no
        fkindcb
        fnocb
        idno_s
        fno_bank
        fdate
        famountdue
        famountsdad
        famountnet
        fdatedue
        fperson
        fdraw
        fterm
        fdateinbank
        fnote
    End Enum


    ''' <summary>
    ''' Numbered implicitly from 0, which makes fnote 10. fnocb is 1 here but 2 in enum_grdchek, so
    ''' the two layouts do not line up.
    ''' </summary>
    Enum enum_grddbcrdue
        no
        fnocb
        idno_s
        fdate
        famountdue
        famountsdad
        famountnet
        fdatedue
        fperson
        fterm
        fnote
    End Enum
    Enum enum_gard
        ''' <summary>
        ''' This member is listed first but does not start the numbering, because stor restarts it
        ''' at 0.
        ''' </summary>
        fcount = 39
        stor = 0
        ''' <summary>
        ''' Gets 1 because an implicit value follows the member directly above it, which is stor,
        ''' not fcount. Counting on this way makes size 39, equal to fcount.
        ''' </summary>
        name
        color
        farz
        kind
        unit
        qu_s
        pr_s
        da_exp
        da_expcode
        qu_s2
        pr_c
        da_st
        da_stt
        too
        no_i
        no_s
        pr_sd
        d
        pr_sa
        a
        det
        bonus
        mandob
        marg
        autono
        da_s
        serfrom
        serto
        duration ' colum 29 cant export !!!  should be used for new colum add( for client & stor )
        duration2
        aimname
        d2
        closed
        Prn
        sorttime
        qu2
        kindtel
        exported
        size
    End Enum


    ''' <summary>
    ''' Numbered implicitly, from fperson at 0 to finsuranceno at 17.
    ''' </summary>
    Enum enum_person
        fperson 'person name
        fgov
        fcity
        fadres
        ftel1
        ftel2
        ftel3
        ftel4
        femail
        fgroupperson
        fkindperson
        fcodeperson
        fmandob
        fnote
        fpr_rlist
        ftaxcard
        ftaxnofile
        finsuranceno
    End Enum

    ''' <summary>
    ''' Values are set explicitly, so reordering the members keeps their numbers.
    ''' </summary>
    Public Enum enum_dbcr As Integer
        autono = 0
        famount = 1
        fperson = 2
        fdate = 3
        fnote = 4
    End Enum
End Class

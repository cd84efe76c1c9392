''' <summary>btnimportfromexcel: items from a sheet laid out as enum_defsanf.</summary>
Public Class ItemImportTests
    ''' <summary>
    ''' Walks each maindet row up its chain: farz, size, color, main, then kind. Left joins keep an
    ''' item whose chain breaks, and the result holds one row per item in iddet order.
    ''' </summary>
    Private Const Items As String = "select fkind, fname, fcolor, fsize, ffarz, maindet.iddet from maindet left join mainfarz on mainfarz.idfarz=maindet.idfarz left join mainsize on mainsize.idsize=mainfarz.idsize left join maincolor on maincolor.idcolor=mainsize.idcolor left join main on main.idname=maincolor.idname left join kind on kind.idkind=main.idkind order by maindet.iddet"

    <Fact>
    Public Sub Btnimportfromexcel_stores_items_units_prices_settings_and_codes_that_btngard_then_finds()
        Using srv As New SqlServerStandIn("<db-password>"), d = FormDriver.Maintained("items")
            d.Import(d.Form.btnimportfromexcel, "items.xlsx")
            Assert.Equal({"تمت العملية بنجاح"}, d.Messages)
            ' Items with no color, size or farz read '*' in those columns. The ids 1 to 3 follow
            ' the sheet order.
            Assert.Equal({"ادوات|دفتر|*|*|*|1", "ملابس|قميص|ازرق|XL|*|2", "ادوات|حقيبة|*|*|*|3"}, d.Table(Items))
            ' Item 1 has three units with factors fbkg 1, 12 and 10. Only its first unit carries
            ' fpr_r2 and fpr_market.
            Assert.Equal({"1|1|قطعة|1|5|4.5|6", "1|2|دستة|12|55|0|0", "1|3|كرتونة|10|500|0|0", "2|1|قطعة|1|100|0|0", "3|1|قطعة|1|80|0|0"},
                         d.Table("select iddet, idunit, funit, fbkg, fpr_r1, fpr_r2, fpr_market from mainunits order by iddet, idunit"))
            Assert.Equal({"M-1|14|ملاحظة|True|قارب على النفاد|شركة الورق"}, d.Table("select fmodel, ftaxp, maindet.fnote, falarm_s, ftxtalarm_s, fperson from maindet left join person on person.idperson=maindet.idcompany1 where iddet=1"))
            ' Ordered by code: item 1 has a code for each of its three units, plus one more for
            ' its first unit.
            Assert.Equal({"1|1|1001", "2|1|1002", "1|1|2001", "1|2|3001", "1|3|4001"}, d.Table("select iddet, idunit, fcodeunit from extracode order by fcodeunit"))
            ' With lblshowstor hidden, every counted row goes to the form's store.
            d.Raise(d.Form.lblshowstor, "OnClick")
            d.Import(d.Form.btngard, "gard_items.xlsx")
            ' The count sheet found the items just imported. Unit 2 of item 1 carries fbkgun2 12,
            ' the fbkg its unit row was given.
            Assert.Equal({"1|2|2|12", "2|1|4|1"}, d.Table("select iddet, idunit, fquntity, fbkgun2 from gard order by iddet"))
        End Using
    End Sub

    <Fact>
    Public Sub Btnimportfromexcel_adds_nothing_twice_and_refuses_other_headers()
        Using srv As New SqlServerStandIn("<db-password>"), d = FormDriver.Maintained("itemsagain")
            d.Import(d.Form.btnimportfromexcel, "items.xls")
            ' The item code taken as the id from the second import on.
            d.Form.chkenteriddet.Checked = True
            d.Import(d.Form.btnimportfromexcel, "items.xls")
            ' Import clears Messages before each click, so this holds only what the second import
            ' showed.
            Assert.Equal({"تمت العملية بنجاح"}, d.Messages)
            ' The counts of kind, main, maincolor, mainsize, mainfarz, maindet, mainunits,
            ' extracode and person match one import: the second added nothing.
            Assert.Equal({"2|3|3|3|3|3|5|5|1"}, d.Table("select (select count(*) from kind), (select count(*) from main), (select count(*) from maincolor), (select count(*) from mainsize), (select count(*) from mainfarz), (select count(*) from maindet), (select count(*) from mainunits), (select count(*) from extracode), (select count(*) from person)"))
            d.Import(d.Form.btnimportfromexcel, "persons.xlsx")
            ' The persons sheet's headers do not match the item layout, so it is refused.
            Assert.Equal({"اعمدة جدول الاكسل غير مطابقة مع النماذج القياسى"}, d.Messages)
        End Using
    End Sub
End Class

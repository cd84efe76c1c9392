''' <summary>Btnperson: persons from a sheet laid out as enum_person.</summary>
Public Class PersonImportTests
    <Fact>
    Public Sub Btnperson_adds_each_named_person_with_its_fields_group_kind_and_accounts()
        Using srv As New SqlServerStandIn("<db-password>"), d = FormDriver.Maintained("persons")
            ' The sheet's two persons keep their own idperson values, 100 and 101.
            d.Import(d.Form.Btnperson, "persons.xlsx")
            Assert.Equal({"تمت العملية بنجاح"}, d.Messages)
            ' The second person's idmandob is 100, the first person's id. Empty cells come out
            ' empty rather than as text.
            Assert.Equal({"100|خالد عمر|القاهرة|مدينة نصر|شارع 1|0100-1|0101-2|k@example.com|501|عميل مميز|TC1|TF1|IN1|عام|عميل|",
                          "101|مكتب الامل|الجيزة|الدقى|شارع 2|0200-3|||502|||||موزعين|وكيل|100"},
                         d.Table("select idperson, fperson, fgov, fcity, fadres, ftel1, ftel2, femail, fcodeperson, fnote, ftaxcard, ftaxnofile, finsuranceno, fgroupperson, fkindperson, idmandob from person p left join groupperson g on g.idgroupperson=p.idgroupperson left join kindperson k on k.idkindperson=p.idkindperson order by idperson"))
            ' fprlist takes the sheet value for person 100 and 0 for person 101.
            Assert.Equal({"100|2", "101|0"}, d.Table("select idperson, fprlist from persondb order by idperson"))
            ' Each person gets one row in each of the seven account tables.
            Assert.Equal({"100|7", "101|7"}, d.Table("select idperson, count(*) from (select idperson from persondb union all select idperson from personemp union all select idperson from persondbother union all select idperson from personpartners union all select idperson from personcr union all select idperson from personcrother union all select idperson from personcurrent) x group by idperson order by idperson"))
        End Using
    End Sub

    <Fact>
    Public Sub Btnperson_adds_nothing_twice_and_refuses_other_headers()
        Using srv As New SqlServerStandIn("<db-password>"), d = FormDriver.Maintained("personsagain")
            d.Import(d.Form.Btnperson, "persons.xls")
            ' The same sheet imported twice. Only the second import's message is kept, because
            ' Import clears Messages.
            d.Import(d.Form.Btnperson, "persons.xls")
            Assert.Equal({"تمت العملية بنجاح"}, d.Messages)
            ' One person, group and kind set each, so the repeat added no duplicates.
            Assert.Equal({"2|2|3"}, d.Table("select (select count(*) from person), (select count(*) from groupperson), (select count(*) from kindperson)"))
            d.Import(d.Form.Btnperson, "wrongheaders.xlsx")
            ' A sheet with other headers is refused with the mismatch message.
            Assert.Equal({"اعمدة جدول الاكسل غير مطابقة مع النماذج القياسى"}, d.Messages)
        End Using
    End Sub
End Class

Imports Xunit

Public Class ExcelClassTests

    <Fact>
    Public Sub QuantitiesHaveTwoImpliedDecimalsAndALeadingFMeansMinus()
        Assert.Equal("12.00", ExcelClass.CreateQty("1200"))
        Assert.Equal("05.00", ExcelClass.CreateQty("0500"))
        Assert.Equal("-123.45", ExcelClass.CreateQty("f12345"))
        Assert.Equal("-.05", ExcelClass.CreateQty("F5"))
        Assert.Equal("-500", ExcelClass.CreateAmt("F500"))
        Assert.Equal("15000", ExcelClass.CreateAmt("15000"))
    End Sub

End Class

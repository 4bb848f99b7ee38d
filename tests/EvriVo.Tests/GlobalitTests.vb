' The rules of globalit.vb that the jobs rest on.
Public Class GlobalitTests

    <Fact>
    Sub YleisVal_OnlyTheLastSeparatorIsTheDecimalPointAndSpacesGo()
        ' The comma, last separator, is the decimal point and the dot before it is dropped; the
        ' next line reverses the roles for the same value.
        Assert.Equal(1234.56, fe_yleisVal("1.234,56"))
        Assert.Equal(1234.56, fe_yleisVal("1,234.56"))
        ' The space inside the number is removed before parsing.
        Assert.Equal(1234.5, fe_yleisVal("1 234,5"))
        ' An empty string reads as zero.
        Assert.Equal(0.0, fe_yleisVal(""))
    End Sub

    <Fact>
    Sub TaginArvo_ValueBetweenTheTagsWhateverTheirCase()
        Assert.Equal("FI12345678", fe_taginArvo("<SellerOrganisationTaxCode>FI12345678</SellerOrganisationTaxCode>", "SellerOrganisationTaxCode"))
        ' Tags match whatever their case, and leading spaces do not matter.
        Assert.Equal("1001", fe_taginArvo("  <INVOICENUMBER>1001</invoicenumber>", "InvoiceNumber"))
        ' A tag that is not found gives an empty string.
        Assert.Equal("", fe_taginArvo("<InvoiceDate>20270101</InvoiceDate>", "InvoiceNumber"))
    End Sub

    <Fact>
    Sub PaljasHakemisto_FolderBeforeTheLastBackslash()
        Assert.Equal("c:\a", fe_PaljasHakemisto("c:\a\b.txt"))
        ' Without a backslash there is no folder, so the result is empty.
        Assert.Equal("", fe_PaljasHakemisto("b.txt"))
    End Sub

    <Fact>
    Sub Numerot_OnlyDigitsAreKeptAndAccepted()
        Assert.Equal("12345678", fe_pelkinNumeroin("FI1234-5678 "))
        Assert.True(fe_vainNumeroita("12345678"))
        ' An empty string is not accepted as digits.
        Assert.False(fe_vainNumeroita(""))
        Assert.False(fe_vainNumeroita("1234a678"))
    End Sub

    <Fact>
    Sub BytesToHex_TwoLowerCaseDigitsAByte()
        ' Ten becomes "0a", with a leading zero.
        Assert.Equal("0aff00", Bytes_To_Hex({10, 255, 0}))
    End Sub
End Class

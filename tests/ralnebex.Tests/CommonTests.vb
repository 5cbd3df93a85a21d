' The helpers of common.vb that both programs compile: amounts, strings, line wrapping and dates.
<TestFixture>
Public Class CommonTests

    <Test>
    Public Sub AmountsRoundUpAnyFractionAndReadFullWidthDigits()
        ' Any fraction rounds up, so 1081.08 becomes 1082.
        Assert.That(Cmn_RoundControl(1081.08, FractionalPart.Upvaluation), [Is].EqualTo(1082))
        ' A product that comes out whole, 1000 × 1.1, must stay 1100 and not rise to 1101.
        Assert.That(Cmn_RoundControl(1000 * 1.1, FractionalPart.Upvaluation), [Is].EqualTo(1100))
        ' 8% of 1001 gives 1081.08, which rounds up to 1082.
        Assert.That(Cmn_TaxIncluded(1001, 8, FractionalPart.Upvaluation), [Is].EqualTo(1082D))
        ' The full-width minus, comma and digits are read, and the yen sign is ignored.
        Assert.That(Com_GetKingaku("－１，２３４円"), [Is].EqualTo(-1234))
    End Sub

    <Test>
    Public Sub SpacesAreCutAndByteCutsStayWithinTheLimit()
        Dim buf As String = Nothing
        ' Inner spaces go as well as outer ones.
        Com_CutSpace(buf, " a b c ")
        Assert.That(buf, [Is].EqualTo("abc"))
        Dim wide As Integer = Com_strlenB("あ")
        ' "aあ" needs one byte more than the width of "あ", so the cut keeps only "a".
        Assert.That(Com_LeftB("aあ", wide), [Is].EqualTo("a"))
    End Sub

    <Test>
    Public Sub KinsokuKeepsAFullStopOnTheFullRowBeforeIt()
        Dim buf(4) As String
        ' The full stop stays at the end of the full row "abc" and does not open the next row.
        Assert.That(Cmn_GetLineStrings("abc。de", buf, 3, 5, True), [Is].EqualTo(2))
        Assert.That({buf(0), buf(1)}, [Is].EqualTo({"abc。", "de"}))
        ' When the full stop ends the text, no empty second row is counted.
        Assert.That(Cmn_GetLineStrings("abc。", buf, 3, 5, True), [Is].EqualTo(1))
        Assert.That(buf(0), [Is].EqualTo("abc。"))
    End Sub

    <Test>
    Public Sub DatesGetTheCurrentEraAndImpossibleOnesAreRejected()
        Dim st As ST_DATE
        st.year = 2026 : st.month = 12 : st.day = 15
        Assert.That(Cmn_GetWarekiData(st))
        ' 2026 is Reiwa year 8, that is 2026 − 2018.
        Assert.That({st.gengo, st.gen, CStr(st.nen)}, [Is].EqualTo({"令和", "R", "8"}))
        Assert.That(Cmn_GetYMDHMSFromString("2024/13/45", st), [Is].False)
    End Sub
End Class

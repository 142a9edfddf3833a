Imports NutriScaleAtHand.KR

Public Class FoodItemTests
    ''' <summary>
    ''' Each call builds a new item with a different value in each field, so a field that a copy
    ''' drops or swaps shows up as a wrong number.
    ''' </summary>
    Private Function Apple() As FoodItem
        Dim item As New FoodItem
        item.Desc = "Apple" : item.Port = "1 Oz" : item.Cal = 15 : item.Fat = 0.5F : item.Cho = 1
        item.Sod = 2 : item.Crb = 4 : item.Fib = 0.75F : item.Pro = 3 : item.Sug = 5 : item.Sat = 6
        item.Mono = 7 : item.Poly = 8 : item.Refu = 9 : item.Record = 10 : item.Weight = 11
        Return item
    End Function

    <Fact>
    Sub CopyToAndCopyFromCarryEveryField()
        Dim copied As New FoodItem, back As New FoodItem
        ' The values pass through both CopyTo and CopyFrom. Refu, Record and Weight are checked on
        ' their own because ProcString does not print them.
        Apple().CopyTo(copied)
        back.CopyFrom(copied)
        Assert.Equal(Apple().ProcString, back.ProcString)
        Assert.Equal(9.0F, back.Refu)
        Assert.Equal(10L, back.Record)
        Assert.Equal(11L, back.Weight)
    End Sub

    <Fact>
    Sub ProcStringHasOneLineForEachValue()
        ' StringSplitOptions.None keeps the trailing empty element, which shows that the last line
        ' also ends with vbCrLf. Fat and Fib use ToString so the expected text follows the current
        ' culture's decimal separator.
        Dim lines = Apple().ProcString.Split(New String() {vbCrLf}, StringSplitOptions.None)
        Assert.Equal(New String() {"Apple", "1 Oz", "Cal=15", "Fat=" & 0.5F.ToString(), "Cho=1", "Sod=2", "Crb=4",
                                   "Fib=" & 0.75F.ToString(), "Pro=3", "Sug=5", "Sat=6", "Mon=7", "Pol=8", ""}, lines)
    End Sub
End Class

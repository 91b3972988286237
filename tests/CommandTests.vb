<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tests change shared static state, the ACADVER variable and Console input, which is why
''' parallel runs are switched off.
''' </summary>
Public Class CommandTests
    <Fact>
    Public Sub ValidCadVersion_ReadsLeadingNumberAgainstBound()
        Application.SetSystemVariable("ACADVER", "25.0 x")
        Assert.True(md_Commands.ValidCadVersion(25))
        Application.SetSystemVariable("ACADVER", "25.1")
        Assert.False(md_Commands.ValidCadVersion(25))
        Application.SetSystemVariable("ACADVER", "V.25")
        Assert.False(md_Commands.ValidCadVersion(25))
        ' Puts back the starting value so that other tests read ACADVER as before.
        Application.SetSystemVariable("ACADVER", "24.1")
    End Sub
    <Fact>
    Public Sub LispTrimWindow_StopsAtLicenceCheck()
        Call New StartUp_Class_1().Initialize()
        Dim input As New IO.StringReader("0,0" & vbLf & "9,9" & vbLf)
        Console.SetIn(input)
        Assert.Equal(LispDataType.Nil, CType(md_Commands.lispTrimWindow(), TypedValue).TypeCode)
        ' Nothing was read, so the call returned before prompting for any point.
        Assert.Equal("0,0", input.ReadLine())
    End Sub
End Class

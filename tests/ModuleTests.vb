''' <summary>
''' Tests Module1 helpers that run without an instrument: in-place byte reversal and the simulated
''' record-header table. Setting sim to True makes GetRecordHeaders fill the shared column arrays
''' from simulated headers instead of serial queries.
''' </summary>
Public Class ModuleTests
    <Fact>
    Public Sub ReverseBytesReversesInPlace()
        Dim even As Byte() = {1, 2, 3, 4}
        ' Assert.Same shows that the array passed in is returned rather than a copy.
        Assert.Same(even, Module1.ReverseBytes(even))
        Assert.Equal(New Byte() {4, 3, 2, 1}, even)
        ' With an odd length the middle byte must stay where it is.
        Dim odd As Byte() = {1, 2, 3, 4, 5}
        Module1.ReverseBytes(odd)
        Assert.Equal(New Byte() {5, 4, 3, 2, 1}, odd)
    End Sub

    <Fact>
    Public Sub SimulatedRecordHeadersSetTheColumns()
        Module1.sim = True
        ' The returned count of 26 has to agree with getnumdatacolumns, the 216-byte shapefile
        ' record length, and the per-column sort types, tooltips and DBF names read below.
        Assert.Equal(26, Module1.GetRecordHeaders())
        Assert.Equal(26, Module1.getnumdatacolumns())
        Assert.Equal(216, Module1.shapefile_record_length)
        Assert.Equal(GetType(Integer), Module1.columnsorttype(0))
        Assert.Equal(GetType(DateTime), Module1.columnsorttype(1))
        Assert.Equal("Location on Road, Side", Module1.columntooltip(9))
        Assert.Equal("LOR", Module1.dbf_field_name(7))
        Assert.Equal("Lane_Num", Module1.dbf_field_name(8))
        Assert.Equal("User_Com", Module1.dbf_field_name(25))
    End Sub
End Class
